Namespace Global.Galrono.Compass.BusinessLayer.Spatial
    Public Enum CoordinateSystemType
        Projected
        Unprojected
    End Enum

    ''' <summary>The kinds of reference geometry: a point, a line or a closed ring (an area).</summary>
    Public Enum SpatialReferenceType
        Point
        Line
        Ring
    End Enum

    Public Class Unit
        ''' <summary>The units map coordinates are given in.</summary>
        Public Enum UnitTypes
            DecimalDegrees
            Feet
            Kilometers
            Meters
            Miles
            NauticalMiles
            SurveyFeet
            Yards
        End Enum
    End Class

    <Serializable()> _
    Public Class Coordinate
        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Property X As Double
        Public Property Y As Double
    End Class

    <Serializable()> _
    Public Class CoordinateCollection
        Inherits List(Of Coordinate)
    End Class

    Public Interface IGeometry
    End Interface

    ''' <summary>A reference geometry: its kind and its coordinates in order.</summary>
    <Serializable()> _
    Public Class Geometry
        Implements IGeometry

        Private ReadOnly _geometryType As SpatialReferenceType
        Private ReadOnly _coordinates As New CoordinateCollection

        Public Sub New(ByVal geometryType As SpatialReferenceType)
            _geometryType = geometryType
        End Sub

        Public ReadOnly Property GeometryType As SpatialReferenceType
            Get
                Return _geometryType
            End Get
        End Property

        Public ReadOnly Property CoordinateCollection As CoordinateCollection
            Get
                Return _coordinates
            End Get
        End Property
    End Class

    <Serializable()> _
    Public Class GeometryCollection
        Inherits List(Of Geometry)
    End Class

    ''' <summary>A rectangle in map coordinates.</summary>
    <Serializable()> _
    Public Class Extent
        Public Property MinX As Double
        Public Property MinY As Double
        Public Property MaxX As Double
        Public Property MaxY As Double
    End Class

    ''' <summary>A spatial reference: the geometries that mark a place or an area, and whether their coordinates are projected.</summary>
    Public Interface IReference
        Property GeometryCollection As GeometryCollection
        Property CoordinateSystem As CoordinateSystemType
    End Interface

    <Serializable()> _
    Public Class Reference
        Implements IReference

        Private _geometries As New GeometryCollection
        Private _coordinateSystem As CoordinateSystemType

        Public Property GeometryCollection As GeometryCollection Implements IReference.GeometryCollection
            Get
                Return _geometries
            End Get
            Set(ByVal value As GeometryCollection)
                _geometries = value
            End Set
        End Property

        Public Property CoordinateSystem As CoordinateSystemType Implements IReference.CoordinateSystem
            Get
                Return _coordinateSystem
            End Get
            Set(ByVal value As CoordinateSystemType)
                _coordinateSystem = value
            End Set
        End Property
    End Class

    Public Interface ISearch
        ReadOnly Property Reference As IReference
    End Interface

    ''' <summary>A spatial search: the area to search, as a reference.</summary>
    <Serializable()> _
    Public Class Search
        Implements ISearch

        Private ReadOnly _reference As IReference = New Spatial.Reference()

        Public ReadOnly Property Reference As IReference Implements ISearch.Reference
            Get
                Return _reference
            End Get
        End Property
    End Class

    ''' <summary>What is known about a data source's layer.</summary>
    Public Interface ILayerInfo
    End Interface
End Namespace
