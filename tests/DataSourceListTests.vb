' Checks how sources are found and listed: from folders and the marker files of each format, from
' file and personal geodatabases, from an SDE connection file, from workspace dataset lists and
' from picks in the add-data dialog. Listed reduces any result to one sorted string, so each
' expectation is a single string comparison. List resolves a path under the test's folder into the
' FileInfo or DirectoryInfo that SelectDataSources takes. PickWhenShown is shared with the
' map-control tests and has to be called before the code that shows the dialog.
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports Geometry = Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Types.EsriGeometryType.GeometryTypes

Public Class DataSourceListTests

    ' Operations behind the licence check: its constructor holds nothing after the check.
    Private ReadOnly Operations As External.Operations = CType(FormatterServices.GetUninitializedObject(GetType(External.Operations)), External.Operations)
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets a folder of its own.
    ''' </summary>
    Private ReadOnly Folder As String = NewFolder()
    ''' <summary>
    ''' Expected Listed output for the geodatabase built as city.gdb: one dataset of each of four
    ''' kinds, all shown with the geodatabase's path. The personal-geodatabase check reuses it by
    ''' swapping the file name.
    ''' </summary>
    Private Const Gdb As String = "elev|Raster Dataset|~/city.gdb network|Feature Dataset|~/city.gdb pts|Feature Class|~/city.gdb scans|Raster Catalog|~/city.gdb"

    ' name|format|path (a geodatabase's for its datasets) of each source, sorted; ~ = Folder.
    Private Function Listed(ByVal sources As IEnumerable) As String
        ' Every item must be an IDataSource, and one that is not a file-system source must be an
        ' IEsriGeodatabase, or a cast throws. Sorting is ordinal and runs before the text is
        ' shortened. The replacements then turn "pts.shp|ESRI Shapefile|" followed by the folder's
        ' path into "pts.shp|Shapefile|~" followed by the rest.
        Return String.Join(" ", sources.Cast(Of IDataSource)().Select(Function(s) s.Name & "|" & s.FormatName & "|" & If(TypeOf s Is IFileSystem, CType(s, IFileSystem).FullName, CType(s, IEsriGeodatabase).GeodatabaseConnection.DatabaseName)).OrderBy(Function(x) x, StringComparer.Ordinal)).Replace(Folder, "~").Replace("ESRI ", "")
    End Function

    Private Function List(ByVal path As String) As List(Of Object)
        ' Path.Combine returns its second argument when that is rooted, so callers may pass Folder
        ' itself or an absolute path from MakeGeodatabase as well as a relative one.
        path = System.IO.Path.Combine(Folder, path)
        ' Only an existing file becomes a FileInfo; a folder, or a path that does not exist,
        ' becomes a DirectoryInfo.
        Return Operations.SelectDataSources(If(File.Exists(path), CType(New FileInfo(path), FileSystemInfo), New DirectoryInfo(path)))
    End Function

    <Fact>
    Public Sub SelectDataSourcesListsFoldersAndGeodatabases()
        MakeShapefile(Folder, "pts", Wgs84Wkt, Dot(1, 1))
        MakeShapefile(Folder, "parcels", Wgs84Wkt, Box(0, 0, 1, 1))
        ' Each path is created as a file; those under w do not show in the Folder listing and are
        ' checked below by listing their own folders.
        For Each marker In {"map.lyr", "index.mxd", "plan.dxf", "roads.sdc", "elev/hdr.adf", "w/cov/info/arc.dir", "w/cov/rivers/arc.adf", "w/surf/tdenv.adf", "w/vmap/dht", "w/vmap/trans/lat", "w/rpf/A.TOC"}
            MakeFile(Path.Combine(Folder, marker))
        Next
        Dim sources = List(Folder)
        ' One dxf gives two sources, a CAD dataset and a CAD drawing; shapefile names keep their
        ' extension while elev and roads do not.
        Assert.Equal("elev|Grid Dataset|~/elev index.mxd|Map Document|~/index.mxd map.lyr|Layer File|~/map.lyr parcels.shp|Shapefile|~/parcels.shp " &
                     "plan.dxf|CAD Dataset|~/plan.dxf plan.dxf|CAD Drawing|~/plan.dxf pts.shp|Shapefile|~/pts.shp roads|SDC Dataset|~/roads.sdc", Listed(sources))
        Assert.Equal({Geometry.Polygon, Geometry.Point}, sources.OfType(Of EsriShapeFile)().OrderBy(Function(s) s.Name).Select(Function(s) s.GeometryType).ToArray())
        Assert.All(sources.OfType(Of EsriShapeFile)(), Sub(s) Assert.Equal(SpatialDatabase.Types.EsriFeatureType.FeatureTypes.Simple, s.FeatureType))
        ' The folder kinds differ in what they show: a coverage shows its own folder, a TIN and a
        ' VPF show the listed folder (the VPF named after its library subfolder), and an RPF shows
        ' the listed folder named after its table-of-contents file.
        Assert.Equal("rivers|Coverage|~/w/cov/rivers", Listed(List("w/cov")))
        Assert.Equal("surf|TIN Dataset|~/w/surf", Listed(List("w/surf")))
        Assert.Equal("trans|VPF Dataset|~/w/vmap", Listed(List("w/vmap")))
        Assert.Equal("A.TOC|RPF Dataset|~/w/rpf", Listed(List("w/rpf")))
        ' List uses MakeGeodatabase's result whole, and each dataset inside reports the
        ' geodatabase's path rather than one of its own.
        Assert.Equal(Gdb, Listed(List(MakeGeodatabase(Folder, "city"))))
        Assert.Equal(Gdb.Replace("city.gdb", "county.mdb"), Listed(List(MakePersonalGeodatabase(Folder, "county"))))
    End Sub

    <Fact>
    Public Sub SdeConnectionFileListsItsFeatureClasses()
        Dim database = MakeGeodatabase(SdeWorkspaceFactoryClass.ServerRoot, Guid.NewGuid().ToString("N"))
        ' The connection file holds KEY=value lines; its DATABASE value is what Listed shows as
        ' the location.
        Dim sde = MakeFile(Path.Combine(Folder, "gis.sde"), "SERVER=mapserver", "DATABASE=" & Path.GetFileNameWithoutExtension(database), "USER=gis")
        Dim sources = DataSources.SelectDatasources.SelectGeodatabase(sde)
        Assert.Equal("pts|Feature Class|" & Path.GetFileNameWithoutExtension(database), Listed(sources))
        Assert.True(Operations.DataSourceExists(sources(0)))
    End Sub

    <Fact>
    Public Sub GetDatasetsTurnsDatasetsIntoDataSources()
        Dim city = MakeGeodatabase(Folder, "city")
        ' Opened by the shapefile factory, the geodatabase folder is a plain folder and lists a
        ' single shapefile, pts, with its own file path.
        Assert.Equal("pts|Shapefile|~/city.gdb/pts.shp", Listed(ArcMapDatasets.GetDatasets(New ShapefileWorkspaceFactoryClass().OpenFromFile(city, 0).Datasets(esriDatasetType.esriDTAny))))
        Assert.Equal(Gdb, Listed(ArcMapDatasets.GetDatasets(New FileGDBWorkspaceFactoryClass().OpenFromFile(city, 0).Datasets(esriDatasetType.esriDTAny))))
        MakeFile(Path.Combine(Folder, "plan.dxf"))
        Assert.Equal("plan.dxf|CAD Dataset|~/plan.dxf plan.dxf|CAD Drawing|~/plan.dxf", Listed(ArcMapDatasets.GetDatasets(New CadWorkspaceFactoryClass().OpenFromFile(Folder, 0).Datasets(esriDatasetType.esriDTAny))))
    End Sub

    <Fact>
    Public Sub DataSourceWorkspaceOpensAndDescribesAnSdeDatabase()
        Dim database = Guid.NewGuid().ToString("N")
        MakeGeodatabase(SdeWorkspaceFactoryClass.ServerRoot, database)
        Dim source As New EsriFeatureClass("pts", New EsriGeodatabaseConnection("mapserver", "", database, "gis", "secret", ""), Nothing, Geometry.Point)
        Dim properties = DataSources.DataSourceWorkspace.GetPropertySet(source)
        Assert.Equal({"mapserver", database, "secret"}, {"SERVER", "DATABASE", "PASSWORD"}.Select(Function(k) properties.GetProperty(k)))
        Dim workspace = DataSources.DataSourceWorkspace.GetWorkspace(source)
        ' Reading the connection back from a feature-class name gives server, database, user and
        ' an SDE type; the password is not compared.
        Dim c = DataSources.DataSourceWorkspace.GetConnection(workspace.DatasetNames(esriDatasetType.esriDTFeatureClass).Next())
        Assert.Equal({"mapserver", database, "gis", "SDEConnection"}, {c.ServerName, c.DatabaseName, c.UserName, c.GeodatabaseType.ToString()})
    End Sub

    ' Once the add-data dialog shows: opens the location, picks the named datasets, adds.
    Friend Shared Sub PickWhenShown(ByVal location As String, ParamArray names() As String)
        WhenShown(Of Form)(Sub(form)
                                   Dim find = Function(name As String) form.Controls.Find(name, True)(0)
                                   find("Location").Text = location
                                   CType(find("Open"), Button).PerformClick()
                                   Dim list As ListBox = find("Datasets")
                                   For i = 0 To list.Items.Count - 1
                                       ' An item is chosen when it starts with a given name
                                       ' followed by " (", so "pts" does not pick an item
                                       ' beginning "pts.shp ("; every other item is deselected.
                                       list.SetSelected(i, names.Any(Function(n) list.Items(i).StartsWith(n & " (")))
                                   Next
                                   CType(find("Add"), Button).PerformClick()
                               End Sub, Function(x) x.Text = "Add Data")
    End Sub

    <Fact>
    Public Sub AddDataDialogPicksBecomeDataSources()
        MakeShapefile(Folder, "pts", Wgs84Wkt, Dot(1, 1))
        MakeFile(Path.Combine(Folder, "map.lyr"), "pts.shp")
        ' The reply is set up first because SelectDataSources with no argument shows the dialog
        ' and waits on it.
        PickWhenShown(Folder, "pts.shp", "map.lyr")
        Assert.Equal("map.lyr|Layer File|~/map.lyr pts.shp|Shapefile|~/pts.shp", Listed(Operations.SelectDataSources()))
        PickWhenShown(MakeGeodatabase(Folder, "city"), "pts", "network")
        Assert.Equal("network|Feature Dataset|~/city.gdb pts|Feature Class|~/city.gdb", Listed(Operations.SelectDataSources()))
    End Sub

    <Fact>
    Public Sub EmptyFolderOrFileThatIsNoGeodatabaseListsNothing()
        Assert.Empty(List(Folder))
        ' A .mdb holding only text yields an empty list rather than an exception.
        Assert.Empty(List(MakeFile(Path.Combine(Folder, "notes.mdb"), "no geodatabase")))
    End Sub

End Class
