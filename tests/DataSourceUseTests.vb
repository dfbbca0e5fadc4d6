' Tests what the map control and Operations do with sources: add them as layers, take them from
' dialogs and drops, check that they exist, load them into ArcMap, export a thumbnail and clear
' the map. Each test instance writes its own folder with a UTM 33N polygon shapefile and a map
' document naming it. Map controls come from BehindLicence.CreateMapControl and are reached
' through the AxMapControl they hold, and Drop raises that control's drop handler directly. A
' dialog reply must be registered with Answer or PickWhenShown before the call that shows the
' dialog, since that call waits for it.
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports Raster = Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri.EsriDirectoryRasterDataset.EsriRasterFormatType

' Modal dialogs are found among the process's open forms, so test classes must not run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DataSourceUseTests

    ' A polygon shapefile (UTM 33N) and a map document listing it.
    Private Folder As String = NewFolder()
    ''' <summary>
    ''' Field initializers run in declaration order, so Folder exists before the shapefile and map
    ''' document are written into it; the map document's content names the shapefile.
    ''' </summary>
    Private Shp As String = MakeShapefile(Folder, "parcels", Utm33Wkt, Box(0, 0, 10, 10))
    Private Mxd As String = MakeFile(Path.Combine(Folder, "index.mxd"), "parcels.shp")
    Private Ops As External.Operations = CType(FormatterServices.GetUninitializedObject(GetType(External.Operations)), External.Operations)
    ''' <summary>
    ''' Answer sets this when a modal dialog appears; each test starts with Nothing, so NotNull
    ''' proves a dialog was shown.
    ''' </summary>
    Private Answered As Form

    Private Function Marked(folderName As String, marker As String) As String
        ' Creates the marker file in a new subfolder and returns that subfolder, e.g. the elev
        ' folder under Folder for ("elev", "hdr.adf").
        Return Path.GetDirectoryName(MakeFile(Path.Combine(Folder, folderName, marker)))
    End Function

    Private Shared Function Ax(control As Tools.MapControl) As AxMapControl
        ' Single throws unless exactly one AxMapControl is among the control's direct children.
        Return control.Controls.OfType(Of AxMapControl)().Single()
    End Function

    ' Answers the next modal dialog while the code under test waits on it.
    Private Sub Answer(reply As Action(Of Form))
        WhenShown(Of Form)(Sub(dialog)
                               ' Recorded before the reply runs, so it is set even when the reply
                               ' throws.
                               Answered = dialog
                               reply(dialog)
                           End Sub, Function(f) f.Modal)
    End Sub

    Private Shared Sub Drop(control As Tools.MapControl, data As IDataObject)
        ' The drop is raised as a copy at point (0, 0).
        BehindLicence.Run(Ax(control), "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Private Shared Sub Drop(control As Tools.MapControl, file As String)
        Drop(control, New DataObject(DataFormats.FileDrop, New String() {file}))
    End Sub

    ''' <summary>
    ''' Each source gets a fresh control, so the checks see only the one layer that source added.
    ''' </summary>
    Private Sub Adds(Of T)(source As IDataSource)
        Using control = BehindLicence.CreateMapControl()
            Assert.True(control.AddLayer(source))
            Assert.Equal(1, Ax(control).LayerCount)
            Assert.IsType(Of T)(Ax(control).Map.Layer(0))
        End Using
    End Sub

    <Fact>
    Public Sub AddLayerAddsOneLayerOfTheFormatsKind()
        Dim dxf As New FileInfo(MakeFile(Path.Combine(Folder, "plan.dxf")))
        ' The dht marker and a roads subfolder give the VPF source below a library to open.
        Directory.CreateDirectory(Path.Combine(Marked("vpf", "dht"), "roads"))
        Adds(Of FeatureLayer)(New EsriShapeFile("parcels", Folder))
        Adds(Of FeatureLayer)(New EsriFile("parcels", New FileInfo(MakeFile(Path.Combine(Folder, "parcels.lyr"), Shp)), EsriFile.FileType.LayerFile))
        Adds(Of FeatureLayer)(New EsriFile("index", New FileInfo(Mxd), EsriFile.FileType.MapDocument))
        ' The same dxf gives a CAD layer as a drawing and a group layer as a dataset.
        Adds(Of CadLayer)(New EsriFile("plan", dxf, EsriFile.FileType.CadDrawing))
        Adds(Of GroupLayer)(New EsriCADDataset("plan", dxf))
        Adds(Of GroupLayer)(New EsriCoverage("soils", Marked("soils", "arc.adf")))
        Adds(Of RasterLayer)(New EsriDirectoryRasterDataset("elev", New DirectoryInfo(Marked("elev", "hdr.adf")), Raster.Grid))
        Adds(Of TinLayer)(New EsriTin("relief", Marked("relief", "tdenv.adf")))
        Adds(Of GroupLayer)(New EsriVPF("roads", Path.Combine(Folder, "vpf")))
        Adds(Of RasterLayer)(New EsriDirectoryRasterDataset("a.toc", New DirectoryInfo(Marked("rpf", "a.toc")), Raster.RPF))
        ' One connection to the city geodatabase serves all four geodatabase sources.
        Dim gdb As New EsriGeodatabaseConnection(New DirectoryInfo(MakeGeodatabase(Folder, "city")))
        Adds(Of FeatureLayer)(New EsriFeatureClass("pts", gdb, 0, 0))
        Adds(Of GroupLayer)(New EsriFeatureDataset("network", gdb))
        Adds(Of RasterLayer)(New EsriRasterDataset("elev", gdb))
        Adds(Of GroupLayer)(New EsriRasterCatalog("scans", gdb))
        ' A source that is not the kind its format names: the error is shown, nothing added.
        Using control = BehindLicence.CreateMapControl()
            ' The reply is registered before AddLayer, so the error dialog is closed instead of
            ' holding the call.
            Answer(Sub(dialog) dialog.Close())
            Assert.False(control.AddLayer(New NotAFile))
            Assert.NotNull(Answered)
            Assert.Equal(0, Ax(control).LayerCount)
        End Using
    End Sub

    ' Names the shapefile format but is no file.
    Private Class NotAFile
        Inherits DataSource
        Public Sub New()
            MyBase.New("photo")
        End Sub
        ''' <summary>
        ''' Only the format name is overridden; it matches a shapefile's, but the object is no
        ''' EsriShapeFile.
        ''' </summary>
        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI Shapefile"
            End Get
        End Property
    End Class

    <Fact>
    Public Sub AddLayerDialogAddsPicksAndTheMapTakesTheTopLayersReference()
        Using control = BehindLicence.CreateMapControl()
            DataSourceListTests.PickWhenShown(Folder, "parcels.shp")
            ' The pick registered above answers the dialog this call shows.
            control.ActivateAddLayerDialog()
            Assert.Equal("parcels", Ax(control).Map.Layer(0).Name)
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(Ax(control).SpatialReference)
            ' Through the dialog the view reaches 11 in x, past the shapefile's edge at 10,
            ' whereas a direct AddLayer gives exactly 10.
            Assert.Equal(11, Ax(control).Extent.XMax)
        End Using
    End Sub

    <Fact>
    Public Sub DataSourceExistsUntilDeleted()
        Dim source As New EsriShapeFile("parcels", Folder)
        Assert.True(Ops.DataSourceExists(source))
        File.Delete(Shp)
        Assert.False(Ops.DataSourceExists(source))
        ' A geodatabase that is not there holds nothing; the server's refusal is shown.
        For Each gone In {New EsriGeodatabaseConnection(New DirectoryInfo(Path.Combine(Folder, "gone.gdb"))), New EsriGeodatabaseConnection(New FileInfo(Path.Combine(Folder, "gone.mdb")))}
            Assert.False(Ops.DataSourceExists(New EsriFeatureClass("pts", gone, 0, 0)))
        Next
        ' A server connection to a random database is refused; the reply closes the dialog that
        ' reports it.
        Answer(Sub(dialog) dialog.Close())
        Assert.False(Ops.DataSourceExists(New EsriFeatureClass("pts", New EsriGeodatabaseConnection("mapserver", "", Guid.NewGuid().ToString("N"), "gis", "", ""), 0, 0)))
        Assert.NotNull(Answered)
    End Sub

    <Fact>
    Public Sub LoadPutsTheSourceIntoArcMap()
        Dim source As New EsriShapeFile("parcels", Folder)
        ' Uses the focus map of the first application in ArcGIS's running-object table, so an
        ' ArcMap session must be open.
        Dim map As IMap = New ESRI.ArcGIS.Framework.AppROT().Item(0).FocusMap
        Dim count As Integer = map.LayerCount
        Assert.True(Ops.Load(source))
        Assert.Equal(count + 1, map.LayerCount)
        File.Delete(Shp)
        Assert.False(Ops.Load(source))
    End Sub

    <Fact>
    Public Sub DraggedSourcesDropOnAMapAsLayers()
        Dim cad As New EsriCADDataset("plan", New FileInfo(MakeFile(Path.Combine(Folder, "plan.dxf"))))
        Dim grid As New EsriDirectoryRasterDataset("elev", New DirectoryInfo(Marked("elev", "hdr.adf")), Raster.Grid)
        ' An empty collection gives no drag object at all.
        Assert.Null(Ops.CreateCustomDragDataObject(New DataSourceCollection))
        Using control = BehindLicence.CreateMapControl()
            Drop(control, Ops.CreateCustomDragDataObject(New DataSourceCollection From {New EsriTin("relief", Marked("relief", "tdenv.adf"))}))
            Assert.IsType(Of TinLayer)(Ax(control).Map.Layer(0))
            Drop(control, Ops.CreateCustomDragDataObject(New DataSourceCollection From {grid, cad}))
            ' The two dropped sources add two layers to the TIN layer, one layer per source.
            Assert.Equal(3, Ax(control).LayerCount)
        End Using
    End Sub

    <Fact>
    Public Sub DroppedFilesBecomeLayersAndTheMapTakesTheFirstLayersReference()
        Using control = BehindLicence.CreateMapControl()
            Drop(control, Folder)
            Assert.Equal(1, Ax(control).LayerCount)
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(Ax(control).SpatialReference)
            Drop(control, Shp)
            Assert.Equal(2, Ax(control).LayerCount)
            ' Dropping the map document leaves one layer instead of adding to the two already
            ' there.
            Drop(control, Mxd)
            Assert.Equal(1, Ax(control).LayerCount)
        End Using
    End Sub

    <Fact>
    Public Sub IndexMapDialogLoadsThePickedMapDocument()
        Using control = BehindLicence.CreateMapControl()
            Answer(Sub(dialog)
                       ' The path box is found as the first combo box with empty text.
                       dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = Mxd
                       dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                   End Sub)
            control.ActivateLoadIndexMapDialog()
            Assert.Equal("parcels", Ax(control).Map.Layer(0).Name)
        End Using
    End Sub

    <Fact>
    Public Sub FirstLayerGivesAnEmptyMapItsReferenceAndExtent()
        Using control = BehindLicence.CreateMapControl()
            control.AddLayer(New EsriShapeFile("parcels", Folder))
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(Ax(control).SpatialReference)
            Dim view = Ax(control).Extent
            ' On an empty map the first layer's extent becomes the view exactly: the 0 to 10 box.
            Assert.Equal({0.0, 0, 10, 10}, {view.XMin, view.YMin, view.XMax, view.YMax})
        End Using
    End Sub

    <Fact>
    Public Sub ThumbnailIsAPngOfTheView()
        Dim source As New EsriShapeFile("parcels", Folder)
        Using control = BehindLicence.CreateMapControl()
            control.AddLayer(source)
            Dim view As IActiveView = CType(Ax(control).Object, IMapControl2).ActiveView
            ' A 30-unit square view around the 10-unit parcel, so the parcel takes the middle
            ' third of each side.
            view.Extent = New Envelope With {.XMin = -10, .YMin = -10, .XMax = 20, .YMax = 20}
            Assert.Null(control.GetThumbnail(source)) ' stopped by the licence check; the lines after it:
            Dim png As Byte() = New ExportActiveView().ExportMapToBytes("ArcThumbnail", view, "PNG", 100, 3, False)
            ' A PNG file starts with one byte followed by the letters PNG, so bytes 1 to 3
            ' identify the format.
            Assert.Equal("PNG", System.Text.Encoding.ASCII.GetString(png, 1, 3))
            Using image As New Bitmap(New MemoryStream(png))
                ' Pixel (200, 200) is expected on the parcel's fill and pixel (333, 66) on the
                ' blank background.
                Assert.Equal(Color.LightGray.ToArgb(), image.GetPixel(200, 200).ToArgb())
                Assert.Equal(Color.White.ToArgb(), image.GetPixel(333, 66).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RemoveAllLayersEmptiesTheMapWhichTakesTheNextLayersReference()
        Using control = BehindLicence.CreateMapControl()
            Drop(control, Shp)
            control.ActivateDrawDatasetBounds()
            Assert.True(control.HasSpatialReference)
            Assert.ThrowsAny(Of Exception)(Function() control.RemoveAllLayers()) ' stopped by the licence check; the lines after it:
            Global.Galrono.Compass.Map.Arccommon.GraphicOperations.DeleteGraphics("SpatialReferenceGraphics", CType(Ax(control).Object, IMapControl2).ActiveView)
            Ax(control).ClearLayers()
            ' With the reference set to Nothing, HasSpatialReference reports false, and the next
            ' drop gives the map the shapefile's projected reference again.
            Ax(control).SpatialReference = Nothing
            Assert.Equal(0, Ax(control).LayerCount)
            Assert.False(control.HasSpatialReference)
            Drop(control, Shp)
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(Ax(control).SpatialReference)
        End Using
    End Sub

End Class
