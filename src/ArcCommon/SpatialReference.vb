Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace Global.Galrono.Compass.Map.Arccommon.SpatialReference
    ''' <summary>
    ''' Finds the reference graphics of a map by their tag.
    ''' </summary>
    Public Class Elements

        ''' <summary>The kind of graphics looked for.</summary>
        Public Enum Graphics
            All = 0
            Point = 1
            Line = 2
            Polygon = 3
        End Enum

        Public Function SpatialReferences(ByVal tag As String, ByVal map As IMap, ByVal type As Graphics, ByVal selected As Boolean) As IElementCollection
            Throw New NotImplementedException("issue 5")
        End Function
    End Class

    ''' <summary>
    ''' Builds the graphic element that draws a reference geometry, named with the tag: a marker
    ''' for a point, a line for a polyline, a polygon filled with the colour for an area or an
    ''' envelope. Nothing for an empty or other geometry.
    ''' </summary>
    Public Class GeometryToGraphicElement

        Public Function GetGraphicElement(ByVal geometry As IGeometry, ByVal tag As String, ByVal colour As IRgbColor) As IGraphicElement
            If geometry Is Nothing OrElse geometry.IsEmpty Then Return Nothing

            Dim element As IElement
            If TypeOf geometry Is IPoint Then
                element = CType(New MarkerElement, IElement)
            ElseIf TypeOf geometry Is IPolyline Then
                element = CType(New LineElement, IElement)
            ElseIf TypeOf geometry Is IPolygon OrElse TypeOf geometry Is IEnvelope Then
                Dim polygonElement As IPolygonElement = New PolygonElement
                Dim fillSymbol As ISimpleFillSymbol = New SimpleFillSymbolClass
                fillSymbol.Color = colour
                CType(polygonElement, IFillShapeElement).Symbol = fillSymbol
                element = CType(polygonElement, IElement)
            Else
                Return Nothing
            End If

            element.Geometry = geometry
            CType(element, IElementProperties).Name = tag
            Return CType(element, IGraphicElement)
        End Function
    End Class

    ''' <summary>
    ''' Converts ArcObjects geometries (an envelope, or the geometries of graphic elements) to
    ''' Compass geometries.
    ''' </summary>
    Public Class AOGeometriesToSpatialReference

        Public Sub New(ByVal envelope As IEnvelope, ByVal transformation As Transformation)
            Throw New NotImplementedException("issue 5")
        End Sub

        Public Sub New(ByVal elements As IElementCollection, ByVal spatialReference As ISpatialReference, ByVal transformation As Transformation, ByVal inWGS84 As Boolean)
            Throw New NotImplementedException("issue 5")
        End Sub

        Public Sub New(ByVal elements As IElementCollection)
            Throw New NotImplementedException("issue 5")
        End Sub

        Public ReadOnly Property ComapssGeometries() As Global.Galrono.Compass.BusinessLayer.Spatial.GeometryCollection
            Get
                Throw New NotImplementedException("issue 5")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The reference geometries held for a map.
    ''' </summary>
    Public Class ArcMapSpatialReferences
        Inherits System.Collections.ObjectModel.Collection(Of IGeometry)
    End Class

    ''' <summary>
    ''' Draws Compass reference geometries on a map as tagged graphics.
    ''' </summary>
    Public NotInheritable Class DisplaySpatialReference

        Private Sub New()
        End Sub

        Public Shared Sub Display(ByVal reference As Global.Galrono.Compass.BusinessLayer.Spatial.IReference, ByVal mapControl As IMapControl2, ByVal tag As String, ByVal inWGS84 As Boolean)
            Throw New NotImplementedException("issue 5")
        End Sub

        ''' <summary>The envelope to redraw after Display: the geometry of what was drawn.</summary>
        Public Shared ReadOnly Property RefreshGeometry() As IGeometry
            Get
                Throw New NotImplementedException("issue 5")
            End Get
        End Property
    End Class
End Namespace
