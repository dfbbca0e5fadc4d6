' Builds DataSourceCollection catalogs of ArcGIS datasets from four kinds of input: a scanned
' folder, a file geodatabase folder or personal geodatabase file, an SDE connection file, or the
' selections made in an add-layer dialog. For a folder, SelectAllDataSources tests the workspace
' kind, walks the IEnumDatasetName the directory helper returns, and wraps each name in a matching
' DataSource subtype. It can then append file-based entries from the private helpers. The three
' SelectGeodatabase overloads share one loop that switches on dataset type and differ only in how
' the workspace and connection are obtained. Every method is Shared and keeps no state between
' calls; each builds its own factory, helper and collection.
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase
Imports Galrono.Compass.BusinessLayer.Common
Imports Galrono.Compass.Map.ArcCommon.Layers
Imports Galrono.Compass.Map.ArcCommon.Workspace
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports System.IO
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri
Imports Galrono.Compass.Map.ArcCommon
Imports ESRI.ArcGIS.DataSourcesFile

Namespace DataSources
Public Class SelectDatasources

    ''' <summary>
    ''' Returns the datasets of one folder. Only the first matching workspace kind in the ElseIf
    ''' chain is enumerated, so the order of the tests decides which reader a folder gets. With
    ''' getAllDatasets left at True, the .lyr, .mxd, shapefile, CAD and SDC scans then run whatever
    ''' branch matched, including none, and append to the same collection.
    ''' </summary>
    Public Shared Function SelectAllDataSources(ByVal directory As DirectoryInfo, Optional ByVal getAllDatasets As Boolean = True) As DataSourceCollection
        Dim datasources As New DataSourceCollection
        Dim _factory As New ArcObjectsFactory
        Dim directoryHelper As New ArcCommon.Layers.Directory
        Dim _eds As IEnumDatasetName = Nothing
        Dim dsn As IDatasetName

        ' A folder recognised as a file geodatabase takes this branch and is never tested as a
        ' VPF, TIN, raster or coverage workspace.
        If WorkspaceFactory.IsFileDatabaseWorkspaceFactory(directory) Then
            ' Replaces the empty collection with the geodatabase result; the optional scans below
            ' append to that new collection.
            datasources = SelectGeodatabase(directory)
        ElseIf WorkspaceFactory.IsVPFWorkspaceFactory(directory) Then
            Dim dataset As EsriVPF = Nothing
            _eds = directoryHelper.GetDirectoryDatasets(directory, _factory.VPFFactory)
            dsn = _eds.Next
            Do Until dsn Is Nothing
                ' VPF entries keep the workspace path as reported by the dataset name, not a path
                ' joined with the dataset's own name.
                dataset = New EsriVPF(dsn.Name, dsn.WorkspaceName.PathName)
                datasources.Add(dataset)
                dsn = _eds.Next
            Loop
        ElseIf WorkspaceFactory.IsTinWorkspaceFactory(directory) Then
            _eds = directoryHelper.GetDirectoryDatasets(directory, _factory.TinWorkspaceFactory)
            dsn = _eds.Next
            Do Until dsn Is Nothing
                ' The TIN path joins the workspace path and the name, so workspace C:\data with
                ' name elev gives C:\data\elev.
                Dim tin As New EsriTin(dsn.Name, dsn.WorkspaceName.PathName & "\" & dsn.Name)
                datasources.Add(tin)
                dsn = _eds.Next
            Loop
        ElseIf WorkspaceFactory.IsRasterWorkspaceFactory(directory) Then
            _eds = directoryHelper.GetDirectoryDatasets(directory, _factory.RasterWorkspaceFactory)
            dsn = _eds.Next
            Do Until dsn Is Nothing
                Dim raster As EsriDirectoryRasterDataset = Nothing
                ' RPF table-of-contents files (".toc" in any case) keep the scanned folder itself
                ' as their directory.
                If dsn.Name.EndsWith(".toc", StringComparison.OrdinalIgnoreCase) Then
                    raster = New EsriDirectoryRasterDataset(dsn.Name, directory, EsriDirectoryRasterDataset.EsriRasterFormatType.RPF)
                Else
                    ' Non-TOC rasters get a directory made from the scanned folder and the dataset
                    ' name, so folder C:\img with name dem gives C:\img\dem.
                    raster = New EsriDirectoryRasterDataset(dsn.Name, New DirectoryInfo(directory.FullName & "\" & dsn.Name), EsriDirectoryRasterDataset.EsriRasterFormatType.Raster)
                End If

                If Not raster Is Nothing Then
                    datasources.Add(raster)
                End If
                dsn = _eds.Next
            Loop
        ElseIf WorkspaceFactory.IsArcInfoWorkspaceFactory(directory) Then
            Dim coverage As EsriCoverage = Nothing
            _eds = directoryHelper.GetDirectoryDatasets(directory, _factory.ArcInfoWorkspaceFactory)
            dsn = _eds.Next
            Do Until dsn Is Nothing
                ' The coverage path is built from the scanned folder rather than from
                ' dsn.WorkspaceName.PathName, as the TIN branch does.
                coverage = New EsriCoverage(dsn.Name, directory.FullName & "\" & dsn.Name)
                datasources.Add(coverage)
                dsn = _eds.Next
            Loop
        End If
        ' When False, only the entries from the workspace-specific branch above are returned, and
        ' a folder matching none of them yields an empty collection.
        If getAllDatasets Then
            LyrFiles(directory, datasources)
            MXDFiles(directory, datasources)
            Shapefiles(directory, datasources)
            CadFiles(directory, datasources)
            SDCFiles(directory, datasources)
        End If
        Return datasources
    End Function

    ''' <summary>
    ''' Treats each SDC dataset as a feature dataset and adds one EsriSDC per feature class inside
    ''' it, all pointing at the same file path.
    ''' </summary>
    Private Shared Sub SDCFiles(ByVal path As DirectoryInfo, ByRef datasources As DataSourceCollection)
        Dim _factory As New ArcObjectsFactory
        Dim directoryHelper As New ArcCommon.Layers.Directory
        Dim _eds As IEnumDatasetName = Nothing
        Dim dsn As IDatasetName
        Dim dataset As EsriSDC
        If WorkspaceFactory.IsSDCWorkspaceFactory(path) Then
            _eds = directoryHelper.GetDirectoryDatasets(path, _factory.SDCFactory)
            dsn = _eds.Next
            Do Until dsn Is Nothing
                Dim sdcFile As New FileInfo(path.FullName & "\" & dsn.Name)
                ' The implicit cast expects every SDC dataset name to implement
                ' IFeatureDatasetName; there is no handler here, so a cast failure reaches the
                ' caller of SelectAllDataSources.
                Dim fds As IFeatureDatasetName = dsn
                Dim fcn As IDatasetName
                Dim iterfcn As IEnumDatasetName = fds.FeatureClassNames
                fcn = iterfcn.Next
                Do Until fcn Is Nothing
                    ' Each entry names its feature class, at the .sdc file's path. A file with no
                    ' feature classes adds nothing.
                    dataset = New EsriSDC(fcn.Name, sdcFile.FullName)
                    datasources.Add(dataset)
                    fcn = iterfcn.Next
                Loop
                dsn = _eds.Next
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Adds one EsriFile per map document found directly in the folder, named by its file name with
    ''' the extension; subfolders are not searched.
    ''' </summary>
    Private Shared Sub MXDFiles(ByVal path As DirectoryInfo, ByRef datasources As DataSourceCollection)
        Dim mxds As FileInfo()
        mxds = path.GetFiles("*.mxd")
        Dim mxd As FileInfo
        Dim dataset As EsriFile
        For Each mxd In mxds
            dataset = New EsriFile(mxd.Name, mxd, EsriFile.FileType.MapDocument)
            datasources.Add(dataset)
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as MXDFiles, but for layer files, typed as LayerFile.
    ''' </summary>
    Private Shared Sub LyrFiles(ByVal path As DirectoryInfo, ByRef datasources As DataSourceCollection)
        Dim layerFiles As FileInfo()
        layerFiles = path.GetFiles("*.lyr")
        Dim layerFile As FileInfo
        Dim dataset As EsriFile
        For Each layerFile In layerFiles
            dataset = New EsriFile(layerFile.Name, layerFile, EsriFile.FileType.LayerFile)
            datasources.Add(dataset)
        Next
    End Sub

    ''' <summary>
    ''' Adds only entries whose dataset type is a feature class. Each one is opened so its feature
    ''' type and geometry type can be stored on the EsriShapeFile.
    ''' </summary>
    Private Shared Sub Shapefiles(ByVal path As DirectoryInfo, ByRef datasources As DataSourceCollection)
        Dim _factory As New ArcObjectsFactory
        Dim directoryHelper As New ArcCommon.Layers.Directory
        Dim _eds As IEnumDatasetName = Nothing
        Dim dsn As IDatasetName

        If WorkspaceFactory.IsShapefileWorkspaceFactory(path) Then
            _eds = directoryHelper.GetDirectoryDatasets(path, _factory.ShapefileFactory)
            dsn = _eds.Next
            Do Until dsn Is Nothing
                If dsn.Type = esriDatasetType.esriDTFeatureClass Then
                    Try
                        Dim shapefile As EsriShapeFile
                        ' The shapefile workspace is reopened for every feature class found,
                        ' inside the Try, so a folder that cannot be opened fails per entry rather
                        ' than once.
                        Dim ws As IWorkspace = _factory.ShapefileFactory.OpenFromFile(path.FullName, 0)
                        Dim featureWorkspace As IFeatureWorkspace = ws
                        Dim featureClass As IFeatureClass = featureWorkspace.OpenFeatureClass(dsn.Name)
                        ' The enumerated name has no extension, so .shp is appended: folder C:\gis
                        ' with name roads gives C:\gis\roads.shp, and the entry is named
                        ' roads.shp.
                        Dim shapefilePath As New FileInfo(path.FullName & "\" & dsn.Name & ".shp")
                        shapefile = New EsriShapeFile(shapefilePath.Name, shapefilePath.FullName, Types.EsriFeatureType.GetValue(featureClass.FeatureType), Types.EsriGeometryType.GetValue(featureClass.ShapeType))
                        datasources.Add(shapefile)
                    Catch ex As Exception

                    End Try
                End If
                dsn = _eds.Next
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Adds CAD entries, splitting whole drawings, which become EsriFile CadDrawing entries, from
    ''' CAD feature datasets, which become EsriCADDataset entries; both use the file at folder plus
    ''' name.
    ''' </summary>
    Private Shared Sub CadFiles(ByVal path As DirectoryInfo, ByRef datasources As DataSourceCollection)
        Dim _factory As New ArcObjectsFactory
        Dim directoryHelper As New ArcCommon.Layers.Directory
        Dim _eds As IEnumDatasetName = Nothing
        Dim dsn As IDatasetName
        Dim ds As DataSource
        ' The whole scan sits in one Try, so an exception stops enumeration but keeps every entry
        ' already added to the collection.
        Try
            If WorkspaceFactory.IsCADWorkspaceFactory(path) Then
                _eds = directoryHelper.GetDirectoryDatasets(path, _factory.CadFactory)
                dsn = _eds.Next
                Do Until dsn Is Nothing
                    Dim cadfile As New FileInfo(path.FullName & "\" & dsn.Name)
                    If dsn.Type = esriDatasetType.esriDTCadDrawing Then
                        ds = New EsriFile(cadfile.Name, cadfile, EsriFile.FileType.CadDrawing)
                        datasources.Add(ds)
                    Else
                        ds = New EsriCADDataset(cadfile.Name, cadfile.FullName)
                        datasources.Add(ds)
                    End If
                    dsn = _eds.Next
                Loop

            End If
        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Reads an SDE connection file. If SDELoginChecker yields no workspace, or the geodatabase
    ''' helper yields no enumerator, an empty collection comes back. Only feature classes produce
    ''' entries here; the other listed dataset types fall through with datasource still Nothing and
    ''' are skipped.
    ''' </summary>
    Public Shared Function SelectGeodatabase(ByVal sdeFile As String) As DataSourceCollection
        Dim datasources As New DataSourceCollection
        Dim file As New FileInfo(sdeFile)
        Dim sdeWorkspace As New SDELoginChecker(file)
        Dim workspace As IWorkspace = sdeWorkspace.CreateWorkspace()
        If Not workspace Is Nothing Then
            Dim _eds As IEnumDatasetName = Nothing
            Dim dsn As IDatasetName = Nothing
            Dim datasource As DataSource = Nothing
            Dim fcn As IFeatureClassName = Nothing
            _eds = ArcCommon.Dataset.Geodatabase.GetDatasets(workspace)
            If Not _eds Is Nothing Then
                dsn = _eds.Next
                Do Until dsn Is Nothing
                    ' Reset each pass so an unhandled dataset type cannot re-add the previous
                    ' iteration's object.
                    datasource = Nothing
                    Select Case dsn.Type
                        Case esriDatasetType.esriDTFeatureClass
                            ' The implicit cast lets feature and geometry type be read from the
                            ' name object without opening the feature class.
                            fcn = dsn
                            ' The connection is the one the dataset's SDE workspace describes.
                            datasource = New SpatialDatabase.Esri.EsriFeatureClass(dsn.Name, DataSourceWorkspace.GetConnection(dsn), SpatialDatabase.Types.EsriFeatureType.GetValue(fcn.FeatureType), SpatialDatabase.Types.EsriGeometryType.GetValue(fcn.ShapeType))
                        Case esriDatasetType.esriDTFeatureDataset

                        Case esriDatasetType.esriDTText
                        Case esriDatasetType.esriDTRelationshipClass
                        Case esriDatasetType.esriDTRasterBand

                        Case esriDatasetType.esriDTTopology
                        Case esriDatasetType.esriDTTin
                        Case esriDatasetType.esriDTCadDrawing
                        Case esriDatasetType.esriDTGeometricNetwork
                        Case esriDatasetType.esriDTPlanarGraph
                        Case esriDatasetType.esriDTTable
                        Case esriDatasetType.esriDTRasterDataset
                        Case esriDatasetType.esriDTRasterCatalog
                    End Select

                    If Not datasource Is Nothing Then
                        datasources.Add(datasource)
                    End If
                    dsn = _eds.Next
                Loop
            End If
        End If
        Return datasources
    End Function
    ''' <summary>
    ''' Catalogs a file geodatabase folder opened through FileWorkspace. Feature classes, feature
    ''' datasets, raster datasets and raster catalogs become entries; every other type is skipped.
    ''' Each entry gets its own new EsriGeodatabaseConnection built from the folder.
    ''' </summary>
    Public Shared Function SelectGeodatabase(ByVal directoryPath As DirectoryInfo) As DataSourceCollection

        Dim datasources As New DataSourceCollection
        Dim _eds As IEnumDatasetName = Nothing
        Dim dsn As IDatasetName = Nothing
        Dim datasource As DataSource = Nothing
        Dim fcn As IFeatureClassName = Nothing
        Dim fwHelper As New FileWorkspace
        ' A folder that does not open leaves _eds as Nothing, and the method returns an empty
        ' collection.
        Dim workspace As IWorkspace = fwHelper.GetWorkspace(directoryPath.FullName)
        _eds = Nothing
        If Not workspace Is Nothing Then
            _eds = ArcCommon.Dataset.Geodatabase.GetDatasets(workspace)
        End If

        If Not _eds Is Nothing Then
            dsn = _eds.Next
            Do Until dsn Is Nothing
                ' Cleared per item, for the same reason as in the SDE overload, because only four
                ' types assign it.
                datasource = Nothing
                Select Case dsn.Type
                    Case esriDatasetType.esriDTFeatureClass
                        fcn = dsn
                        datasource = New SpatialDatabase.Esri.EsriFeatureClass(dsn.Name, New Connection.EsriGeodatabaseConnection(directoryPath), SpatialDatabase.Types.EsriFeatureType.GetValue(fcn.FeatureType), SpatialDatabase.Types.EsriGeometryType.GetValue(fcn.ShapeType))
                    Case esriDatasetType.esriDTFeatureDataset
                        datasource = New SpatialDatabase.Esri.EsriFeatureDataset(dsn.Name, New Connection.EsriGeodatabaseConnection(directoryPath))
                    Case esriDatasetType.esriDTRasterDataset
                        datasource = New SpatialDatabase.Esri.EsriRasterDataset(dsn.Name, New Connection.EsriGeodatabaseConnection(directoryPath))
                    Case esriDatasetType.esriDTRasterCatalog
                        datasource = New SpatialDatabase.Esri.EsriRasterCatalog(dsn.Name, New Connection.EsriGeodatabaseConnection(directoryPath))
                End Select
                If Not datasource Is Nothing Then
                    datasources.Add(datasource)
                End If
                dsn = _eds.Next
            Loop
        End If
        Return datasources
    End Function
    ''' <summary>
    ''' Catalogs a personal geodatabase file through PersonalWorkspace. Otherwise it matches the
    ''' folder overload: the same four dataset types, each with its own connection built from the
    ''' file path.
    ''' </summary>
    Public Shared Function SelectGeodatabase(ByVal filePath As FileInfo) As DataSourceCollection

        Dim datasources As New DataSourceCollection
        Dim _eds As IEnumDatasetName = Nothing
        Dim dsn As IDatasetName = Nothing
        Dim datasource As DataSource = Nothing
        Dim fcn As IFeatureClassName = Nothing
        Dim fwHelper As New PersonalWorkspace
        ' An unreadable file gives a Nothing workspace and so an empty result.
        Dim workspace As IWorkspace = fwHelper.GetWorkspace(filePath.FullName)
        _eds = Nothing
        If Not workspace Is Nothing Then
            _eds = ArcCommon.Dataset.Geodatabase.GetDatasets(workspace)
        End If

        If Not _eds Is Nothing Then
            dsn = _eds.Next
            Do Until dsn Is Nothing
                datasource = Nothing
                Select Case dsn.Type
                    Case esriDatasetType.esriDTFeatureClass
                        fcn = dsn
                        datasource = New SpatialDatabase.Esri.EsriFeatureClass(dsn.Name, New Connection.EsriGeodatabaseConnection(filePath), SpatialDatabase.Types.EsriFeatureType.GetValue(fcn.FeatureType), SpatialDatabase.Types.EsriGeometryType.GetValue(fcn.ShapeType))
                    Case esriDatasetType.esriDTFeatureDataset
                        datasource = New SpatialDatabase.Esri.EsriFeatureDataset(dsn.Name, New Connection.EsriGeodatabaseConnection(filePath))
                    Case esriDatasetType.esriDTRasterDataset
                        datasource = New SpatialDatabase.Esri.EsriRasterDataset(dsn.Name, New Connection.EsriGeodatabaseConnection(filePath))
                    Case esriDatasetType.esriDTRasterCatalog
                        datasource = New SpatialDatabase.Esri.EsriRasterCatalog(dsn.Name, New Connection.EsriGeodatabaseConnection(filePath))
                End Select
                If Not datasource Is Nothing Then
                    datasources.Add(datasource)
                End If
                dsn = _eds.Next
            Loop
        End If
        Return datasources
    End Function
    ''' <summary>
    ''' Shows the layer dialog at startingLocation, then reads its Datasets once it returns. Each
    ''' selection is mapped, by its data type text, to the wrapper class used by the scanners above.
    ''' A Nothing Datasets result gives an empty collection, and selections that match no case add
    ''' nothing.
    ''' </summary>
    Public Shared Function ShowAddLayerDialog(ByVal startingLocation As String) As DataSourceCollection
        Dim datasources As New DataSourceCollection
        Dim datasource As IDataSource
        Dim dialog As New Map.ArcMap.Dialogs.LayerDialog
        dialog.Show(startingLocation)
        datasource = Nothing
        Dim datasets As Map.ArcMap.Dialogs.LayerDialog.DialogDatasets = dialog.Datasets
        If Not datasets Is Nothing Then
            For Each dialogDataset As Map.ArcMap.Dialogs.LayerDialog.DialogDataset In dialog.Datasets
                datasource = Nothing
                ' Only the resource strings are lowercased, so a DataType value matches a case
                ' only if it is already lowercase.
                Select Case dialogDataset.DataType
                    Case My.Resources.SDCFeatureDataset.ToLower
                        datasource = New EsriSDC(dialogDataset.DatasetNameString, New FileInfo(dialogDataset.Database))
                    Case My.Resources.Layer.ToLower
                        datasource = New EsriFile(dialogDataset.DatasetNameString, New FileInfo(dialogDataset.Database), EsriFile.FileType.LayerFile)
                    Case My.Resources.MapDocument.ToLower
                        datasource = New EsriFile(dialogDataset.DatasetNameString, New FileInfo(dialogDataset.Database), EsriFile.FileType.MapDocument)
                    Case My.Resources.Shapefile.ToLower
                        ' CType raises an exception if the selected shapefile dataset is not an
                        ' IFeatureClass, ending the whole method.
                        Dim featureClass = CType(dialogDataset.Dataset, IFeatureClass)
                        datasource = New EsriShapeFile(dialogDataset.DatasetNameString, New FileInfo(dialogDataset.Database), Types.EsriFeatureType.GetValue(featureClass.FeatureType), Types.EsriGeometryType.GetValue(featureClass.ShapeType))
                    Case My.Resources.Coverage.ToLower
                        ' The coverage type is read by casting the dataset's full name to
                        ' ICoverageName; Database is used as the coverage folder.
                        Dim coverageDatasetName As IDatasetName = dialogDataset.Dataset.FullName
                        Dim coverageName As ICoverageName = coverageDatasetName
                        datasource = New EsriCoverage(dialogDataset.DatasetNameString, New DirectoryInfo(dialogDataset.Database), Types.EsriCoverageType.GetValue(coverageName.CoverageType))
                    Case My.Resources.CADFeatureDataset.ToLower
                        datasource = New EsriCADDataset(dialogDataset.DatasetNameString, New FileInfo(dialogDataset.Database))
                    Case My.Resources.CADDrawing.ToLower
                        datasource = New EsriFile(dialogDataset.DatasetNameString, New FileInfo(dialogDataset.Database), EsriFile.FileType.CadDrawing)
                    Case My.Resources.TINDataset.ToLower
                        datasource = New EsriTin(dialogDataset.DatasetNameString, New DirectoryInfo(dialogDataset.Database))
                    Case My.Resources.VPFCoverage.ToLower
                        ' VPF selections take their folder from the dataset's workspace path
                        ' rather than from Database.
                        datasource = New EsriVPF(dialogDataset.DatasetNameString, New DirectoryInfo(dialogDataset.Dataset.Workspace.PathName))
                    Case My.Resources.RasterDataset.ToLower
                        Dim rasterDataset = CType(dialogDataset.Dataset, IRasterDataset)
                        ' Only Grid and RPF formats create an entry, compared in lowercase on both
                        ' sides; any other raster format leaves datasource Nothing and is dropped.
                        Select Case rasterDataset.Format.ToLower
                            Case My.Resources.Grid.ToLower
                                datasource = New EsriDirectoryRasterDataset(dialogDataset.DatasetNameString, New DirectoryInfo(dialogDataset.Database), EsriDirectoryRasterDataset.EsriRasterFormatType.Grid, rasterDataset.CompressionType, rasterDataset.Format)
                            Case My.Resources.RPF.ToLower
                                ' As with VPF, the RPF folder comes from the workspace path rather
                                ' than Database.
                                datasource = New EsriDirectoryRasterDataset(dialogDataset.DatasetNameString, New DirectoryInfo(dialogDataset.Dataset.Workspace.PathName), EsriDirectoryRasterDataset.EsriRasterFormatType.RPF, rasterDataset.CompressionType, rasterDataset.Format)
                        End Select
                    ' Data types without a dedicated case are accepted only when their workspace
                    ' is a file geodatabase, a personal geodatabase or an SDE connection.
                    Case Else
                        Dim datasetName As IDatasetName = dialogDataset.Dataset.FullName
                        ' Category is compared case-insensitively by lowering both sides, so any
                        ' other workspace category yields no entry.
                        If datasetName.WorkspaceName.Category.ToLower = My.Resources.FileGeodatabase.ToLower OrElse datasetName.WorkspaceName.Category.ToLower = My.Resources.PersonalGeodatabase.ToLower OrElse datasetName.WorkspaceName.Category.ToLower = My.Resources.SDEConnection.ToLower Then
                            Select Case dialogDataset.Dataset.Type
                                Case esriDatasetType.esriDTFeatureClass
                                    Dim featureClass As IFeatureClass = dialogDataset.Dataset
                                    ' The connection is derived from the dataset name, the same
                                    ' way the SDE overload of SelectGeodatabase derives it.
                                    Dim connection = DataSourceWorkspace.GetConnection(datasetName)
                                    datasource = New SpatialDatabase.Esri.EsriFeatureClass(dialogDataset.DatasetNameString, connection, Types.EsriFeatureType.GetValue(featureClass.FeatureType), Types.EsriGeometryType.GetValue(featureClass.ShapeType))
                                Case esriDatasetType.esriDTFeatureDataset
                                    Dim connection = DataSourceWorkspace.GetConnection(datasetName)
                                    datasource = New SpatialDatabase.Esri.EsriFeatureDataset(dialogDataset.DatasetNameString, connection)
                                Case esriDatasetType.esriDTRasterDataset
                                    Dim rasterDataset As IRasterDataset = dialogDataset.Dataset
                                    Dim connection = DataSourceWorkspace.GetConnection(datasetName)
                                    datasource = New SpatialDatabase.Esri.EsriRasterDataset(dialogDataset.DatasetNameString, connection, rasterDataset.CompressionType, rasterDataset.Format)
                                Case esriDatasetType.esriDTRasterCatalog

                                    Dim connection = DataSourceWorkspace.GetConnection(datasetName)
                                    datasource = New SpatialDatabase.Esri.EsriRasterCatalog(dialogDataset.DatasetNameString, connection)
                            End Select
                        End If
                End Select
                ' Skips selections that matched no case or whose inner Select left datasource
                ' Nothing.
                If Not datasource Is Nothing Then
                    datasources.Add(datasource)
                End If
            Next
        End If
        Return datasources
    End Function

End Class
End Namespace
