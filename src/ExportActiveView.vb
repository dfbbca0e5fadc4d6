' Renders a map view to image bytes with System.Drawing by walking the map's layers and graphics
' and drawing their geometries as plain outlines and fills. ExportMapToBytes works out the extent
' and pixel size, then hands the canvas and extent to a ViewDrawing. ViewDrawing turns each
' feature and graphic into pixels through one linear map-to-pixel conversion.
Imports System.Drawing.Imaging
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Exports a map view to an image.
''' </summary>
Public Class ExportActiveView

    ''' <summary>
    ''' Draws the view into an image of the given type and returns its bytes. The image is written
    ''' as name.type in the temporary folder, read back and removed. It is four inches wide at the
    ''' resolution (dots per inch); its height follows the extent drawn: the visible extent, or the
    ''' extent of the graphics when clipToGraphicsExtent is set and there are graphics. The layers
    ''' are drawn from the bottom up, then the graphics. The plain drawing has nothing to resample,
    ''' so resampleRatio is not used.
    ''' </summary>
    Public Function ExportMapToBytes(ByVal name As String, ByVal activeView As IActiveView, ByVal imageType As String, ByVal resolution As Integer, ByVal resampleRatio As Integer, ByVal clipToGraphicsExtent As Boolean) As Byte()
        Dim map As IMap = activeView.FocusMap
        Dim drawn As New List(Of IGeometry)
        Dim elements As IGraphicsContainer = CType(map, IGraphicsContainer)
        ' Reset puts the container's enumerator back at its first element; without it Next could
        ' resume where an earlier walk stopped and miss graphics.
        elements.Reset()
        Dim element As IElement = elements.Next()
        Do While element IsNot Nothing
            If element.Geometry IsNot Nothing Then drawn.Add(element.Geometry)
            element = elements.Next()
        Loop

        Dim extent As IEnvelope = activeView.Extent
        If clipToGraphicsExtent AndAlso drawn.Count > 0 Then
            ' A new Envelope starts empty, so the first Union takes that graphic's envelope whole
            ' and later ones only grow it.
            extent = New Envelope
            For Each shape As IGeometry In drawn
                extent.Union(shape.Envelope)
            Next
        End If
        ' A single point graphic, or an empty view, gives an extent with no width or height, which
        ' would divide by zero later, so the map's full extent is used instead.
        If extent.IsEmpty OrElse extent.Width = 0 OrElse extent.Height = 0 Then extent = activeView.FullExtent

        ' For example, at 96 dots per inch the image is 384 pixels wide, and an extent 1000 units
        ' wide and 500 high makes it 192 pixels tall. Very flat extents still get one row. If even
        ' the full extent is degenerate, the image stays square and blank white.
        Dim width As Integer = 4 * resolution
        Dim height As Integer = width
        If Not extent.IsEmpty AndAlso extent.Width > 0 AndAlso extent.Height > 0 Then
            height = Math.Max(1, CInt(width * extent.Height / extent.Width))
        End If

        ' Name and type alone decide the path, so an existing temporary file of that name is
        ' overwritten.
        Dim fileName As String = Path.Combine(Path.GetTempPath(), name & "." & imageType.ToLowerInvariant())
        Using image As New Bitmap(width, height)
            Using canvas As Graphics = Graphics.FromImage(image)
                canvas.Clear(Color.White)
                If Not extent.IsEmpty AndAlso extent.Width > 0 AndAlso extent.Height > 0 Then
                    Dim drawing As New ViewDrawing(canvas, extent, width, height)
                    ' Layer 0 is drawn last, so the layer first in the map's list ends up on top
                    ' of the image.
                    For index As Integer = map.LayerCount - 1 To 0 Step -1
                        drawing.DrawLayer(map.Layer(index), map.SpatialReference)
                    Next
                    For Each shape As IGeometry In drawn
                        drawing.DrawShape(shape, Pens.Red, Brushes.Transparent)
                    Next
                End If
            End Using
            ' SetResolution only records the dots per inch in the file; the pixel size was already
            ' fixed by width and height.
            image.SetResolution(resolution, resolution)
            ' ImageFormatOf runs before Save, so an unsupported type throws before any file is
            ' written.
            image.Save(fileName, ImageFormatOf(imageType))
        End Using
        Try
            Return File.ReadAllBytes(fileName)
        Finally
            File.Delete(fileName)
        End Try
    End Function

    Private Shared Function ImageFormatOf(ByVal imageType As String) As ImageFormat
        Select Case imageType.ToUpperInvariant()
            Case "JPG", "JPEG"
                Return ImageFormat.Jpeg
            Case "BMP"
                Return ImageFormat.Bmp
            Case "GIF"
                Return ImageFormat.Gif
            Case "PNG"
                Return ImageFormat.Png
        End Select
        Throw New NotSupportedException("No export to " & imageType)
    End Function

    ''' <summary>
    ''' Draws shapes in map units onto an image of the extent.
    ''' </summary>
    Private Class ViewDrawing
        Private ReadOnly Canvas As Graphics
        Private ReadOnly Extent As IEnvelope
        Private ReadOnly Width As Integer
        Private ReadOnly Height As Integer

        Public Sub New(ByVal canvas As Graphics, ByVal extent As IEnvelope, ByVal width As Integer, ByVal height As Integer)
            Me.Canvas = canvas
            Me.Extent = extent
            Me.Width = width
            Me.Height = height
        End Sub

        ''' <summary>
        ''' The features of a visible feature layer (or of a group's layers), in the map's system.
        ''' </summary>
        Public Sub DrawLayer(ByVal layer As ILayer, ByVal reference As ISpatialReference)
            If Not layer.Visible Then Return
            If TypeOf layer Is ICompositeLayer Then
                Dim group As ICompositeLayer = CType(layer, ICompositeLayer)
                For index As Integer = group.Count - 1 To 0 Step -1
                    DrawLayer(group.Layer(index), reference)
                Next
            ElseIf TypeOf layer Is IFeatureLayer Then
                ' A Nothing filter returns every feature of the layer; False for recycling gives
                ' each feature its own object.
                Dim cursor As IFeatureCursor = CType(layer, IFeatureLayer).Search(Nothing, False)
                Dim feature As IFeature = cursor.NextFeature()
                Do While feature IsNot Nothing
                    Dim shape As IGeometry = feature.Shape
                    If shape IsNot Nothing AndAlso Not shape.IsEmpty Then
                        ' Features are projected into the map's system so they line up with the
                        ' extent; with no map reference they are drawn in their stored
                        ' coordinates.
                        If reference IsNot Nothing Then shape.Project(reference)
                        DrawShape(shape, Pens.Black, Brushes.LightGray)
                    End If
                    feature = cursor.NextFeature()
                Loop
            End If
        End Sub

        Public Sub DrawShape(ByVal shape As IGeometry, ByVal outline As Pen, ByVal fill As Brush)
            ' A point becomes a four-pixel black dot centred on it, whatever pen and brush were
            ' passed.
            If TypeOf shape Is IPoint Then
                Dim p As PointF = ToPixel(CType(shape, IPoint).X, CType(shape, IPoint).Y)
                Canvas.FillEllipse(Brushes.Black, p.X - 2, p.Y - 2, 4, 4)
            ElseIf TypeOf shape Is IEnvelope Then
                Dim box As IEnvelope = CType(shape, IEnvelope)
                ' Pixel rows grow downward, so the rectangle's top-left corner comes from the
                ' minimum x and the maximum y.
                Dim corner As PointF = ToPixel(box.XMin, box.YMax)
                Canvas.DrawRectangle(outline, corner.X, corner.Y, CSng(box.Width / Extent.Width * Width), CSng(box.Height / Extent.Height * Height))
            ElseIf TypeOf shape Is IPointCollection Then
                Dim collection As IPointCollection = CType(shape, IPointCollection)
                Dim points As New List(Of PointF)
                For index As Integer = 0 To collection.PointCount - 1
                    points.Add(ToPixel(collection.Point(index).X, collection.Point(index).Y))
                Next
                If points.Count < 2 Then Return
                ' Polygons of three or more points are filled, then outlined. Other point
                ' collections, and two-point polygons, are drawn as connected open lines.
                If TypeOf shape Is IPolygon AndAlso points.Count > 2 Then
                    Canvas.FillPolygon(fill, points.ToArray())
                    Canvas.DrawPolygon(outline, points.ToArray())
                Else
                    Canvas.DrawLines(outline, points.ToArray())
                End If
            End If
        End Sub

        Private Function ToPixel(ByVal x As Double, ByVal y As Double) As PointF
            ' For example, with an extent from x 0 to 1000 and y 0 to 500 on a 384 by 192 image,
            ' the point (500, 250) maps to pixel (192, 96). Y is flipped because map y grows
            ' upward.
            Return New PointF(CSng((x - Extent.XMin) / Extent.Width * Width), CSng((Extent.YMax - y) / Extent.Height * Height))
        End Function
    End Class

End Class
