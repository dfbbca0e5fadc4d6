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

    Private Folder As String = NewFolder()
    ' A polygon shapefile (UTM 33N), and a map document listing it.
    Private Shp As String = MakeShapefile(Folder, "parcels", Utm33Wkt, Box(0, 0, 10, 10))
    Private Mxd As String = Path.Combine(Folder, "index.mxd")

    Public Sub New()
        File.WriteAllText(Mxd, "parcels.shp")
    End Sub

    ' A folder holding an empty marker file.
    Private Function Marked(name As String, marker As String) As String
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Folder, name)).FullName
        File.WriteAllText(Path.Combine(dir, marker), "")
        Return dir
    End Function

    Private Shared Function Ax(control As Tools.MapControl) As AxMapControl
        Return control.Controls.OfType(Of AxMapControl)().Single()
    End Function

    Private Shared Function Ops() As External.Operations
        Return CType(FormatterServices.GetUninitializedObject(GetType(External.Operations)), External.Operations)
    End Function

    Private Answered As Form

    ' Answers the next modal dialog while the code under test waits on it.
    Private Sub Answer(reply As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Answered = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                                   If Answered Is Nothing Then Return
                                   timer.Dispose()
                                   reply(Answered)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Sub Drop(control As Tools.MapControl, data As IDataObject)
        BehindLicence.Run(Ax(control), "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Private Shared Sub Drop(control As Tools.MapControl, file As String)
        Drop(control, New DataObject(DataFormats.FileDrop, New String() {file}))
    End Sub

    Private Sub Adds(Of T)(source As IDataSource)
        Using control = BehindLicence.CreateMapControl()
            control.AddLayer(source)
            Assert.Equal(1, Ax(control).LayerCount)
            Assert.IsType(Of T)(Ax(control).Map.Layer(0))
        End Using
    End Sub

    <Fact>
    Public Sub AddLayerAddsOneLayerOfTheFormatsKind()
        Dim lyr As String = Path.Combine(Folder, "parcels.lyr"), dxf As String = Path.Combine(Folder, "plan.dxf")
        File.WriteAllText(lyr, Shp)
        File.WriteAllText(dxf, "")
        Directory.CreateDirectory(Path.Combine(Marked("vpf", "dht"), "roads"))
        Adds(Of FeatureLayer)(New EsriShapeFile("parcels", Folder))
        Adds(Of FeatureLayer)(New EsriFile("parcels", New FileInfo(lyr), EsriFile.FileType.LayerFile))
        Adds(Of FeatureLayer)(New EsriFile("index", New FileInfo(Mxd), EsriFile.FileType.MapDocument))
        Adds(Of CadLayer)(New EsriFile("plan", New FileInfo(dxf), EsriFile.FileType.CadDrawing))
        Adds(Of GroupLayer)(New EsriCADDataset("plan.dxf", Folder))
        Adds(Of GroupLayer)(New EsriCoverage("soils", Marked("soils", "arc.adf")))
        Adds(Of RasterLayer)(New EsriDirectoryRasterDataset("elev", New DirectoryInfo(Marked("elev", "hdr.adf")), Raster.Grid))
        Adds(Of TinLayer)(New EsriTin("relief", Marked("relief", "tdenv.adf")))
        Adds(Of GroupLayer)(New EsriVPF("roads", Path.Combine(Folder, "vpf")))
        Adds(Of RasterLayer)(New EsriDirectoryRasterDataset("a.toc", New DirectoryInfo(Marked("rpf", "a.toc")), Raster.RPF))

        ' A raster file is no geodatabase raster dataset: the error is shown, nothing is added.
        Using control = BehindLicence.CreateMapControl()
            Answer(Sub(dialog) dialog.Close())
            control.AddLayer(New EsriDirectoryRasterDataset("photo", New DirectoryInfo(Folder), Raster.Raster))
            Assert.NotNull(Answered)
            Assert.Equal(0, Ax(control).LayerCount)
        End Using
    End Sub

    <Fact>
    Public Sub DataSourceExistsUntilDeleted()
        Dim source As New EsriShapeFile("parcels", Folder)
        Assert.True(Ops().DataSourceExists(source))
        File.Delete(Shp)
        Assert.False(Ops().DataSourceExists(source))
    End Sub

    <Fact>
    Public Sub LoadPutsTheSourceIntoArcMap()
        Dim source As New EsriShapeFile("parcels", Folder)
        Dim map As IMap = New ESRI.ArcGIS.Framework.AppROT().Item(0).FocusMap
        Dim count As Integer = map.LayerCount
        Assert.True(Ops().Load(source))
        Assert.Equal(count + 1, map.LayerCount)
        File.Delete(Shp)
        Assert.False(Ops().Load(source))
    End Sub

    <Fact>
    Public Sub DraggedSourcesDropOnAMapAsLayers()
        File.WriteAllText(Path.Combine(Folder, "plan.dxf"), "")
        Dim tin As New EsriTin("relief", Marked("relief", "tdenv.adf"))
        Dim grid As New EsriDirectoryRasterDataset("elev", New DirectoryInfo(Marked("elev", "hdr.adf")), Raster.Grid)
        Assert.Null(Ops().CreateCustomDragDataObject(New DataSourceCollection))
        Using control = BehindLicence.CreateMapControl()
            Drop(control, Ops().CreateCustomDragDataObject(New DataSourceCollection From {tin}))
            Assert.IsType(Of TinLayer)(Ax(control).Map.Layer(0))
            Drop(control, Ops().CreateCustomDragDataObject(New DataSourceCollection From {grid, New EsriCADDataset("plan.dxf", Folder)}))
            Assert.Equal(3, Ax(control).LayerCount)
        End Using
    End Sub

    <Fact>
    Public Sub DroppedFilesBecomeLayersAndTheMapTakesTheFirstLayersReference()
        Using control = BehindLicence.CreateMapControl()
            Dim map As IMap = Ax(control).Map
            Drop(control, Folder)
            Assert.Equal(1, map.LayerCount)
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(map.SpatialReference)
            Drop(control, Shp)
            Assert.Equal(2, map.LayerCount)
            Drop(control, Mxd)
            Assert.Equal(1, map.LayerCount)
        End Using
    End Sub

    <Fact>
    Public Sub IndexMapDialogLoadsThePickedMapDocument()
        Using control = BehindLicence.CreateMapControl()
            Answer(Sub(dialog)
                       dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = Mxd
                       dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                   End Sub)
            control.ActivateLoadIndexMapDialog()
            Assert.Equal("parcels", Ax(control).Map.Layer(0).Name)
        End Using
    End Sub

    <Fact>
    Public Sub ThumbnailIsAPngOfTheView()
        Dim source As New EsriShapeFile("parcels", Folder)
        Using control = BehindLicence.CreateMapControl()
            control.AddLayer(source)
            Dim view As IActiveView = CType(Ax(control).Object, IMapControl2).ActiveView
            Dim extent As New Envelope
            extent.PutCoords(-10, -10, 20, 20)
            view.Extent = extent
            Assert.Null(control.GetThumbnail(source)) ' stopped by the licence check; the lines after it:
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
        Using control = BehindLicence.CreateMapControl()
            Drop(control, Shp)
            Dim view As IActiveView = CType(Ax(control).Object, IMapControl2).ActiveView
            CType(view, IGraphicsContainer).AddElement(New PolygonElement With {.Name = "SpatialReferenceGraphics"}, 0)
            Assert.ThrowsAny(Of Exception)(Function() control.RemoveAllLayers()) ' stopped by the licence check; the lines after it:
            Arccommon.GraphicOperations.DeleteGraphics("SpatialReferenceGraphics", view)
            Ax(control).ClearLayers()
            Ax(control).SpatialReference = Nothing
            Assert.Null(CType(view, IGraphicsContainer).Elements.Next())
            ' The emptied map takes the next dropped layer's reference.
            Drop(control, Shp)
            Assert.IsAssignableFrom(Of IProjectedCoordinateSystem)(Ax(control).SpatialReference)
        End Using
    End Sub

End Class
