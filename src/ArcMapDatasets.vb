' Turns an enumeration of ArcObjects datasets into a serializable collection of the business
' layer's data source objects. GetDatasets walks the enumeration once, reads each dataset's
' workspace category, and picks a data source class from it. For geodatabase categories it also
' asks DataSourceWorkspace.GetConnection for a connection object built from the dataset name.
' Datasets whose category or subtype matches no case are left out rather than raising an error, so
' the result may hold fewer items than the enumeration yielded, or none.
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Public Class ArcMapDatasets
    ''' <summary>
    ''' The enumeration is read from its current position and never reset, so a caller that has
    ''' already taken items from it gets only the remaining datasets.
    ''' </summary>
    Public Shared Function GetDatasets(ByVal datasets As IEnumDataset) As DataSourceCollectionSerializable
        Dim dataset As IDataset = Nothing
        Dim datasetName As IDatasetName = Nothing
        Dim ds As DataSource

        ' Create a collection to hold the datasets
        Dim dsCollection As New DataSourceCollectionSerializable

        dataset = datasets.Next()
        While dataset IsNot Nothing
            ' FullName is cast to IDatasetName because the workspace category and the geodatabase
            ' connection lookup both come from the name rather than the open dataset; a FullName
            ' that is not an IDatasetName throws an InvalidCastException here.
            datasetName = DirectCast(dataset.FullName, IDatasetName)

            ' Reset for each dataset name
            ds = Nothing

            ' The category is lowered before comparison, so the lowercase case labels match
            ' whatever casing the workspace name reports.
            Select Case datasetName.WorkspaceName.Category.ToLower

                Case "shapefiles"
                    ds = New EsriShapeFile(dataset.BrowseName, dataset.Workspace.PathName)

                Case "arcinfo workspace"
                    ds = New EsriCoverage(dataset.BrowseName, dataset.Workspace.PathName)

                Case "sdc data"
                    ds = New EsriSDC(dataset.BrowseName, dataset.Workspace.PathName)

                Case "cad workspace"
                    ' Feature datasets in a CAD workspace become EsriCADDataset; any other dataset
                    ' type from that workspace is wrapped as a CAD-typed EsriFile built from the
                    ' workspace path.
                    If dataset.Type = esriDatasetType.esriDTFeatureDataset Then
                        ds = New EsriCADDataset(dataset.BrowseName, dataset.Workspace.PathName)
                    Else
                        ds = New EsriFile(dataset.BrowseName, New System.IO.FileInfo(dataset.Workspace.PathName), EsriFile.FileType.cad)
                    End If

                Case "raster data"
                    ' Find the raster data format
                    Dim rasterData As IRasterDataset = DirectCast(dataset, IRasterDataset)

                    ' Only the two raster formats named in the resources are handled, compared in
                    ' lower case. A raster in any other format leaves ds as Nothing and is not
                    ' added. Both branches pass the same arguments except the format enum (Grid or
                    ' Cib), and both keep the compression type and the original format string.
                    Select Case rasterData.Format.ToLower
                        Case My.Resources.Grid.ToLower
                            ' Set raster parameters
                            Dim rasterFormat As EsriDirectoryRasterDataset.EsriRasterFormatType = EsriDirectoryRasterDataset.EsriRasterFormatType.Grid
                            ' Add the new RasterDataset
                            ds = New EsriDirectoryRasterDataset(dataset.BrowseName, New System.IO.DirectoryInfo(dataset.Workspace.PathName), rasterFormat, rasterData.CompressionType, rasterData.Format)

                        Case My.Resources.RPF.ToLower
                            ' Set raster parameters
                            Dim rasterFormat As EsriDirectoryRasterDataset.EsriRasterFormatType = EsriDirectoryRasterDataset.EsriRasterFormatType.Cib
                            ' Add the new RasterDataset
                            ds = New EsriDirectoryRasterDataset(dataset.BrowseName, New System.IO.DirectoryInfo(dataset.Workspace.PathName), rasterFormat, rasterData.CompressionType, rasterData.Format)
                    End Select

                Case "tin data"
                    ds = New EsriTin(dataset.BrowseName, dataset.Workspace.PathName)

                    ' Geodatabase-backed datasets are described by a connection rather than a
                    ' path, so each branch asks GetConnection for one. The feature class branch
                    ' also converts the integer values of FeatureType and ShapeType into the
                    ' business layer's type objects.
                    Case "personal geodatabase",
                         "file geodatabase",
                         "spatial database connection"
                        Select Case dataset.Type
                            Case esriDatasetType.esriDTFeatureClass
                                Dim fc As IFeatureClassName = DirectCast(datasetName, IFeatureClassName)
                                Dim connection As EsriGeodatabaseConnection = DataSources.DataSourceWorkspace.GetConnection(datasetName)
                                ds = New EsriFeatureClass(dataset.BrowseName, connection, Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Types.EsriFeatureType.GetValue(CInt(fc.FeatureType)), Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Types.EsriGeometryType.GetValue(CInt(fc.ShapeType)))

                            Case esriDatasetType.esriDTFeatureDataset
                                Dim connection As EsriGeodatabaseConnection = DataSources.DataSourceWorkspace.GetConnection(datasetName)
                                ds = New EsriFeatureDataset(dataset.BrowseName, connection)

                            Case esriDatasetType.esriDTRasterDataset
                                Dim raster As IRasterDataset = DirectCast(dataset, IRasterDataset)
                                Dim connection As EsriGeodatabaseConnection = DataSources.DataSourceWorkspace.GetConnection(datasetName)
                                ds = New EsriRasterDataset(dataset.BrowseName, connection, raster.CompressionType, raster.Format)

                            Case esriDatasetType.esriDTRasterCatalog
                                Dim connection As EsriGeodatabaseConnection = DataSources.DataSourceWorkspace.GetConnection(datasetName)
                                ds = New EsriRasterCatalog(dataset.BrowseName, connection)

                            ' Dataset types other than the four above, such as tables, leave ds as
                            ' Nothing and are skipped.
                            Case Else
                                ' This dataset has a connection but is not a recognised esri class
                        End Select

                Case Else
                    ' This usually just means it's not a file type we recognise; e.g. a table
            End Select

            ' Add the new datasource to the collection
            If Not ds Is Nothing Then dsCollection.Add(ds)

            ' Check for another dataset
            dataset = datasets.Next()
        End While

        ' The collection is created before the loop, so an empty or fully unmatched enumeration
        ' returns an empty collection, not Nothing.
        Return dsCollection
    End Function
End Class
