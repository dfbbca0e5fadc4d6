' Tests the information tool in both variants. A click on the map opens a form that lists, for
' each layer, the features under the click and then the picked feature's attributes, and the tool
' flashes the hit area through the shared SelectSites.FlashShape event. MakeMap builds a 100 by
' 100 pixel control with two layers. Click installs a handler for the form before raising the
' mouse press and returns what the form showed, and FlashHandlers reads the event's private
' handler field to see which tools are subscribed. Because the event is shared, the test removes
' its own handler in Finally.
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Galrono.Compass.Map.ArcEngine.Tools.Attribute

Public Class IdentifyTests

    ' A polygon layer "parcels" (0,0)-(10,10) and a point layer "sites" at (5,5), on a 100 x 100
    ' pixel view of (0,0)-(20,20): pixel (25,75) is map (5,5), pixel (75,25) is empty map.
    Private Shared Function MakeMap() As Tools.MapControl
        Dim folder As String = TestData.NewFolder()
        Dim control = BehindLicence.CreateMapControl()
        control.Size = New Drawing.Size(100, 100)
        Dim ax = control.Controls.OfType(Of AxMapControl)().Single()
        ax.AddLayer(New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(TestData.MakeShapefile(folder, "parcels", TestData.Wgs84Wkt, TestData.Box(0, 0, 10, 10)))})
        ' Each AddLayer puts its layer on top, so sites is layer 0 and parcels layer 1, the order
        ' the form lists them in.
        ax.AddLayer(New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(TestData.MakeShapefile(folder, "sites", TestData.Wgs84Wkt, TestData.Dot(5, 5)))})
        Dim extent As New Envelope
        extent.PutCoords(0, 0, 20, 20)
        ' 20 map units over 100 pixels gives five pixels per unit, with pixel y counted down from
        ' the top: pixel (25, 75) is map (5, 20 - 15).
        ax.Extent = extent
        Return control
    End Function

    ' Clicks the map with its current tool; from the information form the click opens, returns
    ' "layer:feature,..." for each tree node and, after picking the first feature, "field=value"
    ' for each listed attribute; then closes the form.
    Private Shared Function Click(ByVal control As Tools.MapControl, ByVal x As Integer, ByVal y As Integer) As List(Of String)
        Dim shown As New List(Of String)
        WhenShown(Of FormInformationTool)(Sub(form)
                                       Dim sites = CType(BehindLicence.GetField(form, "trvSites"), TreeView)
                                       For Each node As TreeNode In sites.Nodes
                                           shown.Add(node.Text & ":" & String.Join(",", node.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text)))
                                       Next
                                       ' Picking the first feature of the first layer fills the
                                       ' attribute list; with no layers listed, the list is read
                                       ' as it stands.
                                       If sites.Nodes.Count > 0 Then sites.SelectedNode = sites.Nodes(0).Nodes(0)
                                       For Each item As ListViewItem In CType(BehindLicence.GetField(form, "lvwAttributes"), ListView).Items
                                           ' SubItems(1) is the value column next to the field
                                           ' name.
                                           shown.Add(item.Text & "=" & item.SubItems(1).Text)
                                       Next
                                       form.Close()
                                   End Sub)
        ' The handler installed above runs when this press opens the form, so shown is filled by
        ' the time Run returns.
        BehindLicence.Run(control.Controls.OfType(Of AxMapControl)().Single(), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Return shown
    End Function

    Private Shared Function FlashHandlers() As [Delegate]()
        ' A VB event keeps its handlers in a private field named after it with an Event suffix;
        ' for a Shared event that field is static, hence Nothing as the target.
        Dim handlers = CType(GetType(SelectSites).GetField("FlashShapeEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), [Delegate])
        If handlers Is Nothing Then Return New [Delegate]() {}
        Return handlers.GetInvocationList()
    End Function

    <Fact>
    Public Sub InformationToolShowsTheFeaturesUnderTheClick()
        Using control = MakeMap()
            Dim ax = control.Controls.OfType(Of AxMapControl)().Single()
            Dim flashed As New List(Of IGeometry)
            Dim flash As SelectSites.FlashShapeEventHandler = Sub(shape) flashed.Add(shape)
            AddHandler SelectSites.FlashShape, flash
            Try
                ' The non-native pass runs first, so the check after the loop can see its tool
                ' leave the event.
                For Each native As Boolean In {False, True}
                    control.UseNativeInterface = native
                    control.ActivateInformationTool()
                    If native Then
                        Assert.IsType(Of Global.Galrono.Compass.Map.ArcMap.Tools.Identify)(ax.CurrentTool)
                    Else
                        Assert.Equal("Galrono.Compass.Map.ArcEngine.Tools.IdentifyTool", ax.CurrentTool.GetType().FullName)
                    End If
                    ' The tool's FlashShape handler passes the flash on to the map.
                    Assert.Contains(FlashHandlers(), Function(d) d.Target Is ax.CurrentTool)
                    flashed.Clear()

                    ' Layers are listed top first, and only the first feature's single attribute
                    ' follows.
                    Assert.Equal({"sites:name0", "parcels:name0", "NAME=name0"}, Click(control, 25, 75))
                    ' The hit box flashes once for each layer with a hit.
                    Assert.Equal(2, flashed.Count)
                    Dim box = Assert.IsAssignableFrom(Of IEnvelope)(flashed(0))
                    ' The flashed box reaches one map unit past the click point (5, 5) in x and
                    ' one below it in y.
                    Assert.Equal(6.0, box.XMax, 6)
                    Assert.Equal(4.0, box.YMin, 6)
                    Assert.Equal(0, ax.Map.SelectionCount)
                Next
            Finally
                RemoveHandler SelectSites.FlashShape, flash
            End Try
            ' The identify tool was deactivated when the native one replaced it.
            Assert.False(FlashHandlers().Any(Function(d) d.Target.GetType().Name = "IdentifyTool"))
        End Using
    End Sub

    <Fact>
    Public Sub EmptyClickShowsNothingAndAHitInAHiddenLayerShowsTheLayer()
        Using control = MakeMap()
            Dim ax = control.Controls.OfType(Of AxMapControl)().Single()
            control.UseNativeInterface = False
            control.ActivateInformationTool()
            ' Pixel (75, 25) is map (15, 15), outside both layers, so the form shows nothing.
            Assert.Empty(Click(control, 75, 25))

            Dim parcels As ILayer = ax.Map.Layer(1)
            parcels.Visible = False
            Assert.Contains("parcels:name0", Click(control, 25, 75))
            ' The hit in the hidden layer also makes that layer visible again.
            Assert.True(parcels.Visible)
        End Using
    End Sub

End Class
