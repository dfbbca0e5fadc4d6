' Drives the navigation tools through raised mouse and key events, some tests in both native and
' non-native mode, and checks the resulting extent number by number. NewMap ends with the
' zoom-extents tool, so every test starts from the full view. Click and Drag produce the event
' sequence each mode needs: the non-native tools take two clicks where the native ones take a
' press and a release.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI

''' <summary>
''' Zoom in, zoom out, full extent and pan, driven as a user does: the map is 400 by 300 pixels and
''' its two layers span (0, 0)-(400, 300), so at full extent a pixel is one map unit.
''' </summary>
Public Class NavigationTests

    Private Function NewMap(ByRef ax As AxMapControl) As Tools.MapControl
        Dim control = BehindLicence.CreateMapControl()
        control.Size = New Drawing.Size(400, 300)
        ax = control.Controls.OfType(Of AxMapControl)().Single()
        Dim folder As String = TestData.NewFolder()
        ax.AddLayer(New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(TestData.MakeShapefile(folder, "areas", Nothing, TestData.Box(0, 0, 100, 50)))})
        ax.AddLayer(New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(TestData.MakeShapefile(folder, "roads", Nothing, TestData.Line(200, 100, 400, 300)))})
        ' Zooming to full extent here gives each test the starting view (0, 0)-(400, 300).
        control.ActivateZoomExtentsTool()
        Return control
    End Function

    Private Sub Mouse(ax As AxMapControl, action As String, x As Integer, y As Integer)
        ' The action names the handler, e.g. "Down" raises OnMouseDown.
        BehindLicence.Run(ax, "OnMouse" & action, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ' A click: press and release, or in the two-click variant two clicks at the point.
    Private Sub Click(ax As AxMapControl, native As Boolean, x As Integer, y As Integer)
        For i As Integer = 1 To If(native, 1, 2)
            Mouse(ax, "Down", x, y)
            Mouse(ax, "Up", x, y)
        Next
    End Sub

    ' A box: press, move, release; or click, move, click.
    Private Sub Drag(ax As AxMapControl, native As Boolean, x0 As Integer, y0 As Integer, x1 As Integer, y1 As Integer)
        Mouse(ax, "Down", x0, y0)
        If Not native Then Mouse(ax, "Up", x0, y0)
        Mouse(ax, "Move", x1, y1)
        If Not native Then Mouse(ax, "Down", x1, y1)
        Mouse(ax, "Up", x1, y1)
    End Sub

    Private Sub AssertExtent(ax As AxMapControl, xMin As Double, yMin As Double, xMax As Double, yMax As Double)
        Dim e = ax.Extent
        Assert.Equal(New Double() {xMin, yMin, xMax, yMax}, New Double() {e.XMin, e.YMin, e.XMax, e.YMax})
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub ZoomInClickHalvesTheViewAndDragZoomsToTheBox(native As Boolean)
        Dim ax As AxMapControl = Nothing
        Using control = NewMap(ax)
            control.UseNativeInterface = native
            control.ActivateZoomInTool()
            ' The control shows the active tool's own cursor.
            Assert.Equal(CType(ax.CurrentTool, ITool).Cursor, ax.Cursor.Handle.ToInt32())
            Click(ax, native, 100, 100)
            ' Pixel (100, 100) is map (100, 200); halving the 400 by 300 view about it gives (0,
            ' 125)-(200, 275).
            AssertExtent(ax, 0, 125, 200, 275)
            Drag(ax, native, 0, 0, 100, 75)
            ' A pixel is now half a unit, so the box (0, 0)-(100, 75) is map x 0 to 50 and y 275
            ' down to 237.5.
            AssertExtent(ax, 0, 237.5, 50, 275)
        End Using
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub ZoomOutClickDoublesTheViewAndDragFitsTheViewIntoTheBox(native As Boolean)
        Dim ax As AxMapControl = Nothing
        Using control = NewMap(ax)
            control.UseNativeInterface = native
            control.ActivateZoomOutTool()
            Click(ax, native, 200, 150)
            ' The centre pixel is map (200, 150); doubling the view about it gives 800 by 600.
            AssertExtent(ax, -200, -150, 600, 450)
            ' The box (0, 0)-(400, 300) is the middle half of the view: the view lands there.
            Drag(ax, native, 100, 75, 300, 225)
            ' Fitting the 800-unit-wide view into the 400-unit box scales by two, giving 1600 by
            ' 1200 about the same centre.
            AssertExtent(ax, -600, -450, 1000, 750)
        End Using
    End Sub

    <Fact>
    Public Sub FullExtentShowsBothLayers()
        Dim ax As AxMapControl = Nothing
        Using control = NewMap(ax)
            control.UseNativeInterface = True
            control.ActivateZoomInTool()
            Click(ax, True, 10, 10)
            ' After the zoom-in click has changed the view, full extent returns to the span of
            ' both layers.
            control.ActivateZoomExtentsTool()
            AssertExtent(ax, 0, 0, 400, 300)
        End Using
    End Sub

    <Fact>
    Public Sub PanMovesTheViewWithTheDrag()
        Dim ax As AxMapControl = Nothing
        Using control = NewMap(ax)
            control.ActivatePanTool()
            Mouse(ax, "Down", 100, 100)
            Mouse(ax, "Move", 150, 120)
            ' Moving 50 pixels right and 20 down shifts the view 50 units left and 20 up while the
            ' button is held.
            AssertExtent(ax, -50, 20, 350, 320)
            Mouse(ax, "Up", 200, 150)
            ' The release point counts too: 100 pixels right and 50 down from the press.
            AssertExtent(ax, -100, 50, 300, 350)
            Mouse(ax, "Move", 0, 0)
            ' Moving after the release no longer pans.
            AssertExtent(ax, -100, 50, 300, 350)
        End Using
    End Sub

    <Fact>
    Public Sub EscapeDuringADragCancelsTheZoom()
        Dim ax As AxMapControl = Nothing
        Using control = NewMap(ax)
            control.ActivateZoomInTool()
            Mouse(ax, "Down", 0, 0)
            Mouse(ax, "Move", 100, 75)
            BehindLicence.Run(ax, "OnKeyDown", New KeyEventArgs(Keys.Escape))
            Mouse(ax, "Up", 100, 75)
            ' After Escape, the release leaves the full view unchanged.
            AssertExtent(ax, 0, 0, 400, 300)
        End Using
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub ABoxOfNoSizeZoomsOutAsAClick(native As Boolean)
        Dim ax As AxMapControl = Nothing
        Using control = NewMap(ax)
            control.UseNativeInterface = native
            control.ActivateZoomOutTool()
            Drag(ax, native, 200, 150, 200, 150)
            ' A zero-size box at the centre gives the same doubled view as a click there.
            AssertExtent(ax, -200, -150, 600, 450)
        End Using
    End Sub

End Class
