Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports CompassSpatial = Galrono.Compass.BusinessLayer.Spatial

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

        ''' <summary>
        ''' The graphics of the map tagged with the tag (see GraphicOperations.IsTagged) whose
        ''' geometry is of the kind asked for. The graphics drawn here are never selected on the
        ''' map, so selected leaves the choice as it is.
        ''' </summary>
        Public Function SpatialReferences(ByVal tag As String, ByVal map As IMap, ByVal type As Graphics, ByVal selected As Boolean) As IElementCollection
            Dim found As IElementCollection = New ElementCollectionClass
            Dim elements As IGraphicsContainer = CType(map, IGraphicsContainer)
            elements.Reset()
            Dim element As IElement = elements.Next()
            Do While element IsNot Nothing
                If GraphicOperations.IsTagged(element, tag) AndAlso IsKind(element.Geometry, type) Then found.Add(element)
                element = elements.Next()
            Loop
            Return found
        End Function

        Private Shared Function IsKind(ByVal geometry As IGeometry, ByVal type As Graphics) As Boolean
            Select Case type
                Case Graphics.Point
                    Return TypeOf geometry Is IPoint
                Case Graphics.Line
                    Return TypeOf geometry Is IPolyline
                Case Graphics.Polygon
                    Return TypeOf geometry Is IPolygon OrElse TypeOf geometry Is IEnvelope
            End Select
            Return geometry IsNot Nothing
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

        Private ReadOnly Geometries As New CompassSpatial.GeometryCollection

        ''' <summary>The envelope as a ring of its four corners, in WGS 84 or as it is in the spatial reference.</summary>
        Public Sub New(ByVal envelope As IEnvelope, ByVal transformation As Transformation, Optional ByVal inWGS84 As Boolean = True)
            Add(envelope, transformation.SpatialReference, inWGS84)
        End Sub

        ''' <summary>The elements' geometries, in WGS 84 or as they are in the spatial reference.</summary>
        Public Sub New(ByVal elements As IElementCollection, ByVal spatialReference As ISpatialReference, ByVal transformation As Transformation, ByVal inWGS84 As Boolean)
            For index As Integer = 0 To elements.Count - 1
                Dim element As IElement = Nothing
                elements.QueryItem(index, element, Nothing)
                Add(element.Geometry, spatialReference, inWGS84)
            Next
        End Sub

        ''' <summary>The elements' geometries in WGS 84, each from its own spatial reference.</summary>
        Public Sub New(ByVal elements As IElementCollection)
            For index As Integer = 0 To elements.Count - 1
                Dim element As IElement = Nothing
                elements.QueryItem(index, element, Nothing)
                If element.Geometry IsNot Nothing Then Add(element.Geometry, element.Geometry.SpatialReference, True)
            Next
        End Sub

        Public ReadOnly Property CompassGeometries() As Global.Galrono.Compass.BusinessLayer.Spatial.GeometryCollection
            Get
                Return Geometries
            End Get
        End Property

        ''' <summary>
        ''' Adds a point as a point, a polyline as a line, a polygon or an envelope as a ring
        ''' (without repeating its first vertex at the end); other or empty geometries are left out.
        ''' </summary>
        Private Sub Add(ByVal geometry As IGeometry, ByVal source As ISpatialReference, ByVal inWGS84 As Boolean)
            If geometry Is Nothing OrElse geometry.IsEmpty Then Return

            Dim kind As CompassSpatial.SpatialReferenceType = CompassSpatial.SpatialReferenceType.Ring
            Dim vertices As New List(Of IPoint)
            If TypeOf geometry Is IPoint Then
                kind = CompassSpatial.SpatialReferenceType.Point
                vertices.Add(CType(geometry, IPoint))
            ElseIf TypeOf geometry Is IEnvelope Then
                Dim envelope As IEnvelope = CType(geometry, IEnvelope)
                vertices.AddRange({envelope.LowerLeft, envelope.LowerRight, envelope.UpperRight, envelope.UpperLeft})
            ElseIf TypeOf geometry Is IPointCollection AndAlso (TypeOf geometry Is IPolyline OrElse TypeOf geometry Is IPolygon) Then
                Dim points As IPointCollection = CType(geometry, IPointCollection)
                For index As Integer = 0 To points.PointCount - 1
                    vertices.Add(points.Point(index))
                Next
                If TypeOf geometry Is IPolyline Then
                    kind = CompassSpatial.SpatialReferenceType.Line
                ElseIf vertices.Count > 1 AndAlso vertices(0).X = vertices(vertices.Count - 1).X AndAlso vertices(0).Y = vertices(vertices.Count - 1).Y Then
                    vertices.RemoveAt(vertices.Count - 1)
                End If
            Else
                Return
            End If

            Dim wgs84 As ISpatialReference = Conversion.Extents.Wgs84()
            Dim result As New CompassSpatial.Geometry(kind)
            For Each vertex As IPoint In vertices
                Dim copy As IPoint = New ESRI.ArcGIS.Geometry.Point
                copy.PutCoords(vertex.X, vertex.Y)
                If inWGS84 Then
                    copy.SpatialReference = source
                    copy.Project(wgs84)
                End If
                result.CoordinateCollection.Add(New CompassSpatial.Coordinate(copy.X, copy.Y))
            Next
            Geometries.Add(result)
        End Sub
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

        Private Shared Drawn As IGeometry

        ''' <summary>
        ''' Draws each geometry of the reference in red, tagged, in the map's spatial reference:
        ''' the coordinates are WGS 84 when inWGS84, else the map's own.
        ''' </summary>
        Public Shared Sub Display(ByVal reference As Global.Galrono.Compass.BusinessLayer.Spatial.IReference, ByVal mapControl As IMapControl2, ByVal tag As String, ByVal inWGS84 As Boolean)
            Dim colour As IRgbColor = New RgbColor With {.Red = 255}
            Dim bounds As IEnvelope = New Envelope
            For Each geometry As CompassSpatial.Geometry In reference.GeometryCollection
                Dim shape As IGeometry = ToShape(geometry)
                If shape Is Nothing Then Continue For
                If inWGS84 Then
                    shape.SpatialReference = Conversion.Extents.Wgs84()
                    shape.Project(mapControl.SpatialReference)
                Else
                    shape.SpatialReference = mapControl.SpatialReference
                End If
                Global.Galrono.Compass.Map.ArcEngine.AxControlMapMethods.CreateSpatialReferences(shape, mapControl, tag, colour)
                bounds.Union(shape.Envelope)
            Next
            Drawn = If(bounds.IsEmpty, Nothing, bounds)
        End Sub

        ''' <summary>The envelope to redraw after Display: the geometry of what was drawn.</summary>
        Public Shared ReadOnly Property RefreshGeometry() As IGeometry
            Get
                Return Drawn
            End Get
        End Property

        ''' <summary>A point, a polyline or a closed polygon; Nothing when there are no coordinates.</summary>
        Friend Shared Function ToShape(ByVal geometry As CompassSpatial.Geometry) As IGeometry
            If geometry.CoordinateCollection.Count = 0 Then Return Nothing
            If geometry.GeometryType = CompassSpatial.SpatialReferenceType.Point Then
                Dim point As IPoint = New ESRI.ArcGIS.Geometry.Point
                point.PutCoords(geometry.CoordinateCollection(0).X, geometry.CoordinateCollection(0).Y)
                Return point
            End If

            Dim shape As IGeometry
            If geometry.GeometryType = CompassSpatial.SpatialReferenceType.Ring Then shape = New Polygon Else shape = New Polyline
            For Each coordinate As CompassSpatial.Coordinate In geometry.CoordinateCollection
                Dim vertex As IPoint = New ESRI.ArcGIS.Geometry.Point
                vertex.PutCoords(coordinate.X, coordinate.Y)
                CType(shape, IPointCollection).AddPoint(vertex)
            Next
            If TypeOf shape Is IPolygon Then CType(shape, IPolygon).SimplifyPreserveFromTo()
            Return shape
        End Function
    End Class
End Namespace
