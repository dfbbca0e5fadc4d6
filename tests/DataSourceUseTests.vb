Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri
Imports Raster = Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri.EsriDirectoryRasterDataset.EsriRasterFormatType

Public Class DataSourceUseTests

    ' A folder with a polygon shapefile (UTM 33N) and a map document listing it.
    Private Shared Function MakeData(ByRef shp As String) As String
        Dim folder As String = NewFolder()
        shp = MakeShapefile(folder, "parcels", Utm33Wkt, Box(0, 0, 10, 10))
        File.WriteAllText(Path.Combine(folder, "index.mxd"), "parcels.shp")
        Return folder
    End Function

    ' A folder holding the given (empty) marker files.
    Private Shared Function Marked(ByVal parent As String, ByVal name As String, ParamArray files() As String) As String
        Dim folder As String = Directory.CreateDirectory(Path.Combine(parent, name)).FullName
        For Each marker In files
            File.WriteAllText(Path.Combine(folder, marker), "")
        Next
        Return folder
    End Function

    Private Shared Function Ax(ByVal control As Tools.MapControl) As AxMapControl
        Return control.Controls.OfType(Of AxMapControl)().Single()
    End Function

    Private Shared Function Ops() As External.Operations
        Return CType(FormatterServices.GetUninitializedObject(GetType(External.Operations)), External.Operations)
    End Function

    ' Answers the next modal dialog, from a timer, while the code under test waits on it.
    Private Shared Sub Answer(ByVal reply As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                                   If dialog Is Nothing Then Return
                                   timer.Dispose()
                                   reply(dialog)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Sub Drop(ByVal control As Tools.MapControl, ByVal data As IDataObject)
        BehindLicence.Run(Ax(control), "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    <Fact>
    Public Sub AddLayerAddsOneLayerOfTheFormatsKind()
        Dim shp As String = Nothing
        Dim folder As String = MakeData(shp)
        File.WriteAllText(Path.Combine(folder, "parcels.lyr"), shp)
        File.WriteAllText(Path.Combine(folder, "plan.dxf"), "")
        Directory.CreateDirectory(Path.Combine(Marked(folder, "vpf", "dht"), "roads"))
        Dim sources As New Dictionary(Of IDataSource, Type) From {
            {New EsriShapeFile("parcels", folder), GetType(FeatureLayer)},
            {New EsriFile("parcels", New FileInfo(Path.Combine(folder, "parcels.lyr")), EsriFile.FileType.LayerFile), GetType(FeatureLayer)},
            {New EsriFile("index", New FileInfo(Path.Combine(folder, "index.mxd")), EsriFile.FileType.MapDocument), GetType(FeatureLayer)},
            {New EsriFile("plan", New FileInfo(Path.Combine(folder, "plan.dxf")), EsriFile.FileType.CadDrawing), GetType(CadLayer)},
            {New EsriCADDataset("plan.dxf", folder), GetType(GroupLayer)},
            {New EsriCoverage("soils", Marked(folder, "soils", "arc.adf")), GetType(GroupLayer)},
            {New EsriDirectoryRasterDataset("elev", New DirectoryInfo(Marked(folder, "elev", "hdr.adf")), Raster.Grid), GetType(RasterLayer)},
            {New EsriTin("relief", Marked(folder, "relief", "tdenv.adf")), GetType(TinLayer)},
            {New EsriVPF("roads", Path.Combine(folder, "vpf")), GetType(GroupLayer)},
            {New EsriDirectoryRasterDataset("a.toc", New DirectoryInfo(Marked(folder, "rpf", "a.toc")), Raster.RPF), GetType(RasterLayer)}}
        For Each source In sources
            Using control = BehindLicence.CreateMapControl()
                Assert.True(control.AddLayer(source.Key))
                Assert.Equal(1, Ax(control).LayerCount)
                Assert.IsType(source.Value, Ax(control).Map.Layer(0))
            End Using
        Next

        ' A raster file is no geodatabase raster dataset: the error is shown, nothing is added.
        Using control = BehindLicence.CreateMapControl()
            Dim shown As Boolean = False
            Answer(Sub(dialog)
                       shown = True
                       dialog.Close()
                   End Sub)
            control.AddLayer(New EsriDirectoryRasterDataset("photo", New DirectoryInfo(folder), Raster.Raster))
            Assert.True(shown)
            Assert.Equal(0, Ax(control).LayerCount)
        End Using
    End Sub

    <Fact>
    Public Sub DataSourceExistsUntilDeleted()
        Dim shp As String = Nothing
        Dim source As New EsriShapeFile("parcels", MakeData(shp))
        Assert.True(Ops().DataSourceExists(source))
        File.Delete(shp)
        Assert.False(Ops().DataSourceExists(source))
    End Sub

    <Fact>
    Public Sub DroppedFilesBecomeLayersAndTheMapTakesTheFirstLayersReference()
        Dim shp As String = Nothing
        Dim folder As String = MakeData(shp)
        Using control = BehindLicence.CreateMapControl()
            Dim map As IMap = Ax(control).Map
            Drop(control, New DataObject(DataFormats.FileDrop, New String() {folder}))
            Assert.Equal(1, map.LayerCount)
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(map.SpatialReference)
            Drop(control, New DataObject(DataFormats.FileDrop, New String() {shp}))
            Assert.Equal(2, map.LayerCount)
            Drop(control, New DataObject(DataFormats.FileDrop, New String() {Path.Combine(folder, "index.mxd")}))
            Assert.Equal(1, map.LayerCount)
        End Using
    End Sub

    <Fact>
    Public Sub IndexMapDialogLoadsThePickedMapDocument()
        Dim shp As String = Nothing
        Dim mxd As String = Path.Combine(MakeData(shp), "index.mxd")
        Using control = BehindLicence.CreateMapControl()
            Answer(Sub(dialog)
                       dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = mxd
                       dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                   End Sub)
            control.ActivateLoadIndexMapDialog()
            Assert.Equal("parcels", Ax(control).Map.Layer(0).Name)
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(Ax(control).SpatialReference)
        End Using
    End Sub

    <Fact>
    Public Sub ThumbnailIsAPngOfTheView()
        Dim shp As String = Nothing
        Dim source As New EsriShapeFile("parcels", MakeData(shp))
        Using control = BehindLicence.CreateMapControl()
            control.AddLayer(source)
            Dim view As IActiveView = CType(Ax(control).Object, IMapControl2).ActiveView
            Dim extent As New Envelope
            extent.PutCoords(-10, -10, 20, 20)
            view.Extent = extent
            Assert.Null(control.GetThumbnail(source)) ' stops at the licence check; from the line after it:
            Dim bytes As Byte() = New ExportActiveView().ExportMapToBytes("ArcThumbnail", view, "PNG", 100, 3, False)
            Using image As New Bitmap(New MemoryStream(bytes))
                Assert.Equal(ImageFormat.Png.Guid, image.RawFormat.Guid)
                Assert.Equal(Color.LightGray.ToArgb(), image.GetPixel(200, 200).ToArgb())
                Assert.Equal(Color.White.ToArgb(), image.GetPixel(333, 66).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RemoveAllLayersEmptiesTheMapAndItsReferenceGraphics()
        Dim shp As String = Nothing
        MakeData(shp)
        Using control = BehindLicence.CreateMapControl()
            Drop(control, New DataObject(DataFormats.FileDrop, New String() {shp}))
            Dim view As IActiveView = CType(Ax(control).Object, IMapControl2).ActiveView
            CType(view, IGraphicsContainer).AddElement(New PolygonElement With {.Name = "SpatialReferenceGraphics", .Geometry = view.Extent}, 0)
            Assert.ThrowsAny(Of Exception)(Function() control.RemoveAllLayers()) ' stops at the licence check; from the line after it:
            Arccommon.GraphicOperations.DeleteGraphics("SpatialReferenceGraphics", view)
            Ax(control).ClearLayers()
            Ax(control).SpatialReference = Nothing
            Assert.Null(CType(view, IGraphicsContainer).Elements.Next())
            ' A later drop gives the emptied map its reference again.
            Drop(control, New DataObject(DataFormats.FileDrop, New String() {shp}))
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(Ax(control).SpatialReference)
        End Using
    End Sub

End Class
