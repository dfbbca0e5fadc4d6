' Exercises selection on a map of point, line, polygon and raster layers built by MakeLayers. One
' test drives the selection tool with synthetic mouse events. Another drives the modal layer
' manager dialog from a callback registered with WhenShown, and a third checks the order in which
' added layers end up. Selected reads a feature layer's selected IDs, and the shapefiles carry no
' .prj, since MakeLayer passes Nothing as the WKT.
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Public Class SelectionTests

    ' Point, line, polygon and raster layers.
    Private Shared Function MakeLayers() As ILayer()
        Dim folder As String = TestData.NewFolder()
        Dim raster As String = Path.Combine(folder, "relief.png")
        ' Call lets a method of a New expression stand as a statement; the 4 by 4 PNG gives the
        ' raster layer a file.
        Call New Bitmap(4, 4).Save(raster, Imaging.ImageFormat.Png)
        ' Index 0 is wells (a point at 20,20), 1 roads (lines at y 20 and y 90), 2 fields (boxes
        ' 10..30 and 60..80), 3 the raster; the tests refer to them by these indexes.
        Return New ILayer() {
            MakeLayer(folder, "wells", TestData.Dot(20, 20)),
            MakeLayer(folder, "roads", TestData.Line(0, 20, 100, 20), TestData.Line(0, 90, 100, 90)),
            MakeLayer(folder, "fields", TestData.Box(10, 10, 30, 30), TestData.Box(60, 60, 80, 80)),
            New RasterLayer(raster, "PNG")}
    End Function

    Private Shared Function MakeLayer(folder As String, name As String, ParamArray shapes() As NetTopologySuite.Geometries.Geometry) As ILayer
        Return New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(TestData.MakeShapefile(folder, name, Nothing, shapes))}
    End Function

    Private Shared Sub Mouse(map As AxMapControl, name As String, x As Integer, y As Integer)
        BehindLicence.Run(map, name, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Private Shared Function Selected(layer As ILayer) As Integer()
        ' The cast throws for the raster layer, so only feature layers are passed.
        Return CType(layer, FeatureLayer).Selection.IDs.ToArray()
    End Function

    <Fact>
    Public Sub SelectionToolSelectsWhatTheBoxMeetsInSelectableLayers()
        Using control = BehindLicence.CreateMapControl()
            control.Size = New Size(100, 100)
            Dim ax = control.Controls.OfType(Of AxMapControl)().Single()
            Dim layers = MakeLayers()
            CType(layers(0), IFeatureLayer).Selectable = False
            For Each layer In layers
                ax.AddLayer(layer)
            Next
            ' A 100 by 100 control on extent 0..100 makes one pixel one map unit, with y flipped:
            ' pixel (x, y) is map (x, 100 - y).
            ax.Extent = New Envelope With {.XMin = 0, .YMin = 0, .XMax = 100, .YMax = 100}
            control.ActivateSelectionTool()

            ' A click in a field, then a box from map (5, 5) to (35, 35) replacing it.
            Mouse(ax, "OnMouseDown", 70, 30)
            Mouse(ax, "OnMouseUp", 70, 30)
            ' Pixel (70, 30) is map (70, 70), inside field 1 (60..80).
            Assert.Equal({1}, Selected(layers(2)))
            Mouse(ax, "OnMouseDown", 5, 95)
            Mouse(ax, "OnMouseMove", 35, 65)
            Mouse(ax, "OnMouseUp", 35, 65)
            ' Field 0 and road 0 fall in the box; road 1 at y 90 and field 1 do not, and the well
            ' at (20, 20) is left out because its layer is not selectable.
            Assert.Equal({0}, Selected(layers(2)))
            Assert.Equal({0}, Selected(layers(1)))
            Assert.Empty(Selected(layers(0)))
            ' One road plus one field.
            Assert.Equal(2, ax.Map.SelectionCount)
            For Each layer As IFeatureSelection In {layers(1), layers(2)}
                Assert.True(layer.SetSelectionSymbol)
                ' Both layers are expected to carry their own selection symbol, with a red
                ' component of 255.
                Assert.Equal(255, CType(CType(layer.SelectionSymbol, IFillSymbol).Color, IRgbColor).Red)
            Next

            ' A click on empty map selects nothing.
            Mouse(ax, "OnMouseDown", 50, 50)
            Mouse(ax, "OnMouseUp", 50, 50)
            ' Map (50, 50) misses both fields and both roads, and the earlier selection is cleared
            ' as well.
            Assert.Equal(0, ax.Map.SelectionCount)
        End Using
    End Sub

    ' A group layer.
    Private Class Group
        Implements IGroupLayer, ICompositeLayer
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible
        ''' <summary>
        ''' Must be set before Count or Layer is read, or they throw NullReferenceException; both
        ''' only expose this array.
        ''' </summary>
        Public Members As ILayer()
        Public ReadOnly Property Count As Integer Implements ICompositeLayer.Count
            Get
                Return Members.Length
            End Get
        End Property
        Public ReadOnly Property Layer(index As Integer) As ILayer Implements ICompositeLayer.Layer
            Get
                Return Members(index)
            End Get
        End Property
    End Class

    <Fact>
    Public Sub LayerManagerChecksSelectableLayersAndAppliesChecks()
        Using control = BehindLicence.CreateMapControl()
            Dim ax = control.Controls.OfType(Of AxMapControl)().Single()
            Dim layers = MakeLayers()
            CType(layers(1), IFeatureLayer).Selectable = False
            ax.AddLayer(layers(3))
            ax.AddLayer(layers(2))
            ax.AddLayer(layers(1))
            ' Added in the order raster, fields, roads, then a group holding wells; roads starts
            ' unselectable.
            ax.AddLayer(New Group With {.Name = "group", .Members = {layers(0)}})

            ' The modal dialog is read and driven from a timer while ActivateLayerManagerDialog waits.
            Dim seen As New List(Of String)
            WhenShown(Of LayerManagement)(Sub(view)
                                       Dim nodes = view.Treeview.Nodes
                                       ' Expected: three top nodes with the raster not listed,
                                       ' wells under group, and initial checks True, False, True
                                       ' for wells, roads and fields, with Apply disabled.
                                       Dim leaves = {nodes(0).Nodes(0), nodes(1), nodes(2)}
                                       Dim apply = CType(view.AcceptButton, Button)
                                       seen.Add(nodes.Count & " " & String.Join(",", nodes(0).Text, leaves(0).Text, leaves(1).Text, leaves(2).Text))
                                       seen.Add(String.Join(",", leaves.Select(Function(n) n.Checked)) & " " & apply.Enabled)
                                       For Each [select] In {False, True}
                                           ' Menu item 0 checks all leaves and item 1 clears them;
                                           ' the loop clears first, then checks.
                                           view.SelectionMenu.Items(If([select], 0, 1)).PerformClick()
                                           ' Before Apply the checks change and Apply is enabled,
                                           ' while roads keeps its old Selectable value.
                                           seen.Add(leaves.All(Function(n) n.Checked = [select]) & " " & apply.Enabled & " " & CType(layers(1), IFeatureLayer).Selectable)
                                           apply.PerformClick()
                                           ' After Apply, Apply is disabled and all three feature
                                           ' layers match the checks.
                                           seen.Add(apply.Enabled & " " & layers.Take(3).All(Function(l) CType(l, IFeatureLayer).Selectable = [select]))
                                       Next
                                       ' Cancel closes the dialog so ActivateLayerManagerDialog
                                       ' returns and the test can read seen.
                                       CType(view.CancelButton, Button).PerformClick()
                                   End Sub)
            control.ActivateLayerManagerDialog()
            Assert.Equal({"3 group,wells,roads,fields", "True,False,True False", "True True False", "False True", "True True False", "False True"}, seen)
        End Using
    End Sub

    <Fact>
    Public Sub AddedLayersLieRastersPolygonsLinesPointsFromTheBottom()
        Using control = BehindLicence.CreateMapControl()
            Dim ax = control.Controls.OfType(Of AxMapControl)().Single()
            For Each layer In MakeLayers()
                ax.AddLayer(layer)
            Next
            ' Layer 0 is expected to be the point layer and the raster last, named after its file.
            Assert.Equal({"wells", "roads", "fields", "relief.png"}, Enumerable.Range(0, 4).Select(Function(i) ax.Map.Layer(i).Name))
        End Using
    End Sub

End Class
