' Stand-in for ArcObjects (ArcGIS Engine) coordinate systems: geographic and projected systems read
' from WKT (a shapefile's .prj) and projected between through ProjNET. It is not the engine.
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace ESRI.ArcGIS.Geometry

    Public Class LinearUnitClass
        Implements ILinearUnit
        Public Property FactoryCode As Integer Implements IUnit.FactoryCode
    End Class

    Public Class AngularUnitClass
        Implements IAngularUnit
        Public Property FactoryCode As Integer Implements IUnit.FactoryCode
    End Class

    ' Common part of the geographic and projected systems: the ProjNET system behind them.
    Public MustInherit Class CoordinateSystemClass
        Implements ISpatialReference

        Protected Sub New(definition As CoordinateSystem)
            Me.Definition = definition
        End Sub

        Public ReadOnly Property Definition As CoordinateSystem

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return Definition.Name
            End Get
        End Property
    End Class

    Public Class GeographicCoordinateSystemClass
        Inherits CoordinateSystemClass
        Implements IGeographicCoordinateSystem

        Public Sub New(definition As GeographicCoordinateSystem)
            MyBase.New(definition)
        End Sub

        Public ReadOnly Property CoordinateUnit As IAngularUnit Implements IGeographicCoordinateSystem.CoordinateUnit
            Get
                Return New AngularUnitClass With {.FactoryCode = esriSRUnitType.esriSRUnit_Degree}
            End Get
        End Property
    End Class

    Public Class ProjectedCoordinateSystemClass
        Inherits CoordinateSystemClass
        Implements IProjectedCoordinateSystem

        Public Sub New(definition As ProjectedCoordinateSystem)
            MyBase.New(definition)
        End Sub

        ' The EPSG code of the linear unit, found from its length in metres.
        Public ReadOnly Property CoordinateUnit As ILinearUnit Implements IProjectedCoordinateSystem.CoordinateUnit
            Get
                Dim metres As Double = CType(Definition, ProjectedCoordinateSystem).LinearUnit.MetersPerUnit
                Dim code As esriSRUnitType = esriSRUnitType.esriSRUnit_Meter
                For Each candidate In New Dictionary(Of esriSRUnitType, Double) From {
                        {esriSRUnitType.esriSRUnit_Meter, 1}, {esriSRUnitType.esriSRUnit_Foot, 0.3048},
                        {esriSRUnitType.esriSRUnit_SurveyFoot, 1200 / 3937}, {esriSRUnitType.esriSRUnit_NauticalMile, 1852},
                        {esriSRUnitType.esriSRUnit_SurveyMile, 1609.347219}, {esriSRUnitType.esriSRUnit_Kilometer, 1000},
                        {esriSRUnitType.esriSRUnit_ClarkeYard, 0.9143917962}}
                    If Math.Abs(candidate.Value - metres) < 0.000001 * metres Then code = candidate.Key
                Next
                Return New LinearUnitClass With {.FactoryCode = code}
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Makes coordinate systems and projects coordinates between them.
    ''' </summary>
    Public Module SpatialReferences

        ''' <summary>
        ''' The system a WKT text describes; an unknown system for an empty text.
        ''' </summary>
        Public Function FromWkt(wkt As String) As ISpatialReference
            If String.IsNullOrWhiteSpace(wkt) Then Return New UnknownCoordinateSystemClass
            Dim definition As CoordinateSystem = New CoordinateSystemFactory().CreateFromWkt(wkt)
            If TypeOf definition Is ProjectedCoordinateSystem Then Return New ProjectedCoordinateSystemClass(CType(definition, ProjectedCoordinateSystem))
            If TypeOf definition Is GeographicCoordinateSystem Then Return New GeographicCoordinateSystemClass(CType(definition, GeographicCoordinateSystem))
            Return New UnknownCoordinateSystemClass
        End Function

        ''' <summary>
        ''' The system of a shapefile (or other data file): its .prj beside it, else unknown.
        ''' </summary>
        Public Function FromPrj(dataFile As String) As ISpatialReference
            Dim prj As String = IO.Path.ChangeExtension(dataFile, ".prj")
            If Not IO.File.Exists(prj) Then Return New UnknownCoordinateSystemClass
            Return FromWkt(IO.File.ReadAllText(prj))
        End Function

        ''' <summary>
        ''' Projects a coordinate; unchanged when either system is unknown or both are the same.
        ''' </summary>
        Public Function Project(x As Double, y As Double, source As ISpatialReference, target As ISpatialReference) As Double()
            Dim fromSystem = TryCast(source, CoordinateSystemClass)
            Dim toSystem = TryCast(target, CoordinateSystemClass)
            If fromSystem Is Nothing OrElse toSystem Is Nothing OrElse fromSystem.Definition.EqualParams(toSystem.Definition) Then Return {x, y}
            Dim transform = New CoordinateTransformationFactory().CreateFromCoordinateSystems(fromSystem.Definition, toSystem.Definition)
            Return transform.MathTransform.Transform(New Double() {x, y})
        End Function

    End Module

End Namespace
