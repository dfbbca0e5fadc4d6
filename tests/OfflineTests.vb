' Tests for turning data sources into offline copies. Each test builds sample data in a fresh
' temporary folder, passes a source to ProcessDataSource with an empty search, and checks three
' things: the returned path, the error state and the files that land in the offline destination.
' Offline makes the call, and Copied adds the no-error check and shortens the path. Out builds
' expected destination paths, so copies can be checked by name. The last test calls SpatialSearch
' with search areas that overlap or miss, and with a source whose server database does not exist.
Imports System.Runtime.Serialization
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri
Imports Galrono.Compass.BusinessLayer.DataSources.Operations
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports Spatial = Galrono.Compass.BusinessLayer.Spatial

Public Class OfflineTests

    ' Behind the licence check: the constructor holds nothing after it.
    Private ReadOnly Operations As External.Operations = CType(FormatterServices.GetUninitializedObject(GetType(External.Operations)), External.Operations)
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder; Destination is
    ''' only named here and is left for the code under test to create, which the unnamed-format test
    ''' relies on.
    ''' </summary>
    Private ReadOnly Folder As String = NewFolder()
    Private ReadOnly Destination As New DirectoryInfo(Path.Combine(Folder, "offline"))

    ''' <summary>
    ''' The cast assumes ProcessDataSource returns an OfflineDataSource; any other result type
    ''' throws InvalidCastException rather than failing an assertion.
    ''' </summary>
    Private Function Offline(ByVal source As IDataSource) As OfflineDataSource
        Return CType(Operations.ProcessDataSource(source, Destination, New Spatial.Search), OfflineDataSource)
    End Function

    ''' <summary>
    ''' Fails with the source's own error message, then replaces the destination's full path by "~"
    ''' so expectations do not depend on the temporary folder: for a Destination of T/offline, a
    ''' result of T/offline/roads.shp becomes "~/roads.shp".
    ''' </summary>
    Private Function Copied(ByVal source As IDataSource) As String
        Dim result = Offline(source)
        Assert.False(result.HasError, result.ErrorMessage)
        Return result.Path.Replace(Destination.FullName, "~")
    End Function

    ''' <summary>
    ''' Joins the destination with the given parts in order, so Out("info", "arc.dir") gives the
    ''' destination's info/arc.dir.
    ''' </summary>
    Private Function Out(ParamArray parts() As String) As String
        Return Path.Combine({Destination.FullName}.Concat(parts).ToArray())
    End Function

    ''' <summary>
    ''' Only the database name varies between calls, so a source made from a name never created
    ''' points at a server database that does not exist.
    ''' </summary>
    Private Shared Function Sde(ByVal database As String) As EsriGeodatabaseConnection
        Return New EsriGeodatabaseConnection("server", "5151", database, "user", "secret", "SDE.DEFAULT")
    End Function

    ''' <summary>
    ''' A source whose format name the offline step is expected to skip: the test wants no error and
    ''' an empty path for it.
    ''' </summary>
    Private Class GeoJson
        Inherits DataSource
        Public Sub New()
            MyBase.New("roads")
        End Sub
        Public Overrides ReadOnly Property FormatName As String = "GeoJSON"
    End Class

    <Fact>
    Public Sub ProcessDataSourceCopiesShapefileWithSidecars()
        ' Two features plus an .xml file next to the .shp, so the copy must take files beyond the
        ' shapefile's own.
        Dim shp = MakeShapefile(Folder, "roads", Wgs84Wkt, Line(0, 0, 1, 1), Line(2, 2, 3, 1))
        File.WriteAllText(shp & ".xml", "<metadata/>")

        Assert.Equal("~/roads.shp", Copied(New EsriShapeFile("roads", Folder)))
        ' The pattern roads.* also matches roads.shp.xml, so every file sharing the base name,
        ' sidecar included, must appear in the destination under the same name.
        Assert.All(Directory.GetFiles(Folder, "roads.*"), Sub(f) Assert.True(File.Exists(Out(Path.GetFileName(f)))))
        Dim copy As New ShapefileFeatureClass(Out("roads.shp"))
        ' Compares the geometries as WKT, in feature order, between the source and the copy.
        Assert.Equal(New ShapefileFeatureClass(shp).Features.Select(Function(f) f.Geometry.AsText()), copy.Features.Select(Function(f) f.Geometry.AsText()))
    End Sub

    <Fact>
    Public Sub ProcessDataSourceReportsMissingFilesAndSkipsUnnamedFormats()
        Dim shp = MakeShapefile(Folder, "roads", Wgs84Wkt, Dot(1, 1))
        ' Without its .dbf the shapefile is incomplete, and the test expects an error whose
        ' message names the dataset.
        File.Delete(Path.ChangeExtension(shp, ".dbf"))
        Dim missing = Offline(New EsriShapeFile("roads", Folder))
        Assert.True(missing.HasError)
        Assert.Contains("roads", missing.ErrorMessage)

        Dim unnamed = Offline(New GeoJson())
        Assert.False(unnamed.HasError)
        Assert.Equal("", unnamed.Path)
        ' Checked after both calls, so neither the failed shapefile nor the skipped format may
        ' leave anything in the destination.
        Assert.False(Destination.Exists AndAlso Destination.GetFileSystemInfos().Any())
    End Sub

    <Fact>
    Public Sub ProcessDataSourceCopiesGeodatabaseDatasets()
        Dim city As New EsriGeodatabaseConnection(New DirectoryInfo(MakeGeodatabase(Folder, "city")))
        ' A fresh GUID in "N" form (32 hex digits, no hyphens) keeps the server database name
        ' unique across runs.
        Dim database As String = "db" & Guid.NewGuid().ToString("N")
        MakeGeodatabase(SdeWorkspaceFactoryClass.ServerRoot, database)

        ' A feature class and a raster from the same file geodatabase both come back as the whole
        ' geodatabase, and the server dataset below becomes a file geodatabase named after its
        ' database.
        Assert.Equal("~/city.gdb", Copied(New EsriFeatureClass("pts", city, Nothing, Nothing)))
        Assert.Equal("~/city.gdb", Copied(New EsriRasterDataset("elev", city)))
        Assert.Equal("~/town.mdb", Copied(New EsriRasterCatalog("scans", New EsriGeodatabaseConnection(New FileInfo(MakePersonalGeodatabase(Folder, "town"))))))
        Assert.Equal("~/" & database & ".gdb", Copied(New EsriFeatureDataset("network", Sde(database))))

        Dim copy As FolderWorkspace = New FileGDBWorkspaceFactoryClass().OpenFromFile(Out("city.gdb"), 0)
        ' The copied pts feature class must keep the single point that MakeGeodatabase writes.
        Assert.Single(CType(copy.OpenFeatureClass("pts"), ShapefileFeatureClass).Features)
        Assert.True(copy.NameExists(esriDatasetType.esriDTRasterDataset, "elev"))
        copy = New AccessWorkspaceFactoryClass().OpenFromFile(Out("town.mdb"), 0)
        Assert.True(copy.NameExists(esriDatasetType.esriDTRasterCatalog, "scans"))
        copy = New FileGDBWorkspaceFactoryClass().OpenFromFile(Out(database & ".gdb"), 0)
        ' roads sits inside the network feature dataset, yet is opened by name from the workspace
        ' root.
        Assert.Single(CType(copy.OpenFeatureClass("roads"), ShapefileFeatureClass).Features)
    End Sub

    <Fact>
    Public Sub ProcessDataSourceCopiesFoldersAndRepathsLayerFiles()
        ' Markers: w holds a coverage workspace with its info folder and a rivers coverage; vmap
        ' holds a dht file and two coverages, trans and other.
        For Each marker In {"w/info/arc.dir", "w/rivers/arc.adf", "vmap/dht", "vmap/trans/lat", "vmap/other/lat"}
            MakeFile(Path.Combine(Folder, marker))
        Next
        MakeShapefile(Folder, "roads", Wgs84Wkt, Dot(1, 1))
        MakeGeodatabase(Folder, "city")
        MakeFile(Path.Combine(Folder, "map.lyr"), "roads.shp", "city.gdb/pts")

        Assert.Equal("~/rivers", Copied(New EsriCoverage("rivers", Path.Combine(Folder, "w"))))
        ' The coverage's info folder is expected at the destination's root, beside rivers.
        Assert.True(File.Exists(Out("info", "arc.dir")))
        Assert.Equal("~/vmap", Copied(New EsriVPF("trans", Path.Combine(Folder, "vmap"))))
        Assert.True(File.Exists(Out("vmap", "dht")))
        ' Only the named VPF coverage comes along; its sibling other must not.
        Assert.False(Directory.Exists(Out("vmap", "other")))

        Assert.Equal("~/map.lyr", Copied(New EsriFile("map.lyr", New FileInfo(Path.Combine(Folder, "map.lyr")), EsriFile.FileType.LayerFile)))
        ' The layer file's relative references are expected to read exactly as written, while the
        ' data they name, roads and city.gdb/pts, is copied beside it.
        Assert.Equal({"roads.shp", "city.gdb/pts"}, File.ReadAllLines(Out("map.lyr")))
        Assert.True(File.Exists(Out("roads.dbf")))
        Assert.True(File.Exists(Out("city.gdb", "pts.shp")))

        MakeFile(Path.Combine(Folder, "index.mxd"), "roads.shp")
        Assert.Equal("~/index.mxd", Copied(New EsriFile("index.mxd", New FileInfo(Path.Combine(Folder, "index.mxd")), EsriFile.FileType.MapDocument)))
        Assert.Equal({"roads.shp"}, File.ReadAllLines(Out("index.mxd")))

        ' A raster that is a file, listed in its folder, goes with the files that share its name.
        MakeFile(Path.Combine(Folder, "photos", "photo.tfw"))
        MakeFile(Path.Combine(Folder, "photos", "photo.tif"))
        ' Single fails unless the folder yields exactly one source, so the .tfw must not be listed
        ' on its own.
        Assert.Equal("~/photo.tif", Copied(CType(Operations.SelectDataSources(New DirectoryInfo(Path.Combine(Folder, "photos"))).Single(), IDataSource)))
        Assert.True(File.Exists(Out("photo.tfw")))
    End Sub

    ''' <summary>
    ''' Builds one ring from the four corners, anticlockwise from (xMin, yMin), without repeating
    ''' the first point; Area(0, 0, 10, 10) gives (0,0), (10,0), (10,10), (0,10).
    ''' </summary>
    Private Shared Function Area(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double) As Spatial.GeometryCollection
        Dim ring As New Spatial.Geometry(Spatial.SpatialReferenceType.Ring)
        Dim xs = {xMin, xMax, xMax, xMin}, ys = {yMin, yMin, yMax, yMax}
        For i As Integer = 0 To 3
            ring.CoordinateCollection.Add(New Spatial.Coordinate(xs(i), ys(i)))
        Next
        Return New Spatial.GeometryCollection From {ring}
    End Function

    <Fact>
    Public Sub SpatialSearchTellsWhetherTheReferenceMeetsTheSearchArea()
        Dim database As String = "db" & Guid.NewGuid().ToString("N")
        MakeGeodatabase(SdeWorkspaceFactoryClass.ServerRoot, database)
        Dim source As New EsriFeatureClass("pts", Sde(database), Nothing, Nothing)
        source.Reference.GeometryCollection = Area(0, 0, 10, 10)
        Dim search As New Spatial.Search

        search.Reference.GeometryCollection = Area(5, 5, 20, 20)
        ' 5..20 overlaps 0..10 on both axes, so the search is met.
        Assert.True(Operations.SpatialSearch(source, search))
        ' Shares the source's area, but its database was never created, so the test expects False
        ' even though the areas overlap.
        Dim unreachable As New EsriFeatureClass("pts", Sde("missing" & database), Nothing, Nothing) With {.Reference = source.Reference}
        Assert.False(Operations.SpatialSearch(unreachable, search))
        search.Reference.GeometryCollection = Area(30, 30, 40, 40)
        ' 30..40 lies wholly outside 0..10.
        Assert.False(Operations.SpatialSearch(source, search))
    End Sub

End Class
