' Loads one data source by choosing a loader from its lower-cased format name. File formats go to
' LoadFile using the source's full path, with CAD datasets taking a separate method. Directory
' formats go to LoadDirectory with a matching DatasetType. Geodatabase formats go to
' LoadGeodatabase with an esriDatasetType and a new connection built from the source's connection
' details. Exceptions are caught, and the result only reports whether one was raised.
Imports System.IO

Imports ESRI.ArcGIS.Geodatabase

Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.Map.ArcMap.Layers

Namespace DataSources
    Public Class LoadDataSource
        Public Shared Function Load(ByVal datasource As IDataSource) As Boolean
            ' The flag starts True, so a format that matches no case returns True even though no
            ' loader runs.
            Dim loaded As Boolean = True

            Try
                Select Case datasource.FormatName.ToLower()
                    Case My.Resources.ESRILayerFile.ToLower(), _
                        My.Resources.ESRIMapDocument.ToLower(), _
                        My.Resources.ESRISDCDataset.ToLower(), _
                        My.Resources.CADDrawing.ToLower(), _
                        My.Resources.CADDataset.ToLower(), _
                        My.Resources.ESRIShapefile.ToLower()

                        Dim loadFile As New LoadFile
                        ' The full name is treated as a file path; CAD datasets need
                        ' LoadCADDataset, while the other five file formats share Load.
                        Dim file As New FileInfo(CType(datasource, FileSystem.IFileSystem).FullName)

                        Select Case datasource.FormatName.ToLower()
                            Case My.Resources.CADDataset.ToLower
                                loadFile.LoadCADDataset(file)

                            Case Else
                                loadFile.Load(file)
                        End Select

                    Case My.Resources.ESRICoverage.ToLower(), _
                        My.Resources.ESRIGridDataset.ToLower(), _
                        My.Resources.ESRITinDataset.ToLower(), _
                        My.Resources.ESRIVpfDataset.ToLower(), _
                        My.Resources.ESRIRpfDataset.ToLower()
                        ' For these formats the full name is a directory; each format maps to its
                        ' own DatasetType, and VPF and RPF also pass the data source's name.
                        Dim fileDirectory As New DirectoryInfo(CType(datasource, FileSystem.IFileSystem).FullName)
                        Dim loadDirectory As New LoadDirectory

                        Select Case datasource.FormatName.ToLower()
                            Case My.Resources.ESRICoverage.ToLower
                                loadDirectory.Load(fileDirectory, LoadDirectory.DatasetType.Coverage)

                            Case My.Resources.ESRIGridDataset.ToLower()
                                loadDirectory.Load(fileDirectory, LoadDirectory.DatasetType.Grid)

                            Case My.Resources.ESRITinDataset.ToLower()
                                loadDirectory.Load(fileDirectory, LoadDirectory.DatasetType.TIN)

                            Case My.Resources.ESRIVpfDataset.ToLower()
                                loadDirectory.Load(fileDirectory, LoadDirectory.DatasetType.VPF, datasource.Name)

                            Case My.Resources.ESRIRpfDataset.ToLower
                                loadDirectory.Load(fileDirectory, LoadDirectory.DatasetType.RPF, datasource.Name)
                        End Select

                    Case My.Resources.ESRIFeatureClass.ToLower(), _
                        My.Resources.ESRIFeatureDataset.ToLower(), _
                        My.Resources.ESRIRasterCatalog.ToLower(), _
                        My.Resources.ESRIRasterDataset.ToLower()
                        Dim gdb As IEsriGeodatabase = CType(datasource, IEsriGeodatabase)

                        ' The dataset type here comes straight from the format name, one value for
                        ' each of the four outer formats, instead of being converted from the
                        ' source's DataType string as in the drag code.
                        Dim dataType As esriDatasetType
                        Dim gdbConnection As DatabaseConnection = Nothing
                        Dim loadGeodatabase As New LoadGeodatabase

                        Select Case datasource.FormatName.ToLower()
                            Case My.Resources.ESRIFeatureClass.ToLower()
                                dataType = esriDatasetType.esriDTFeatureClass

                            Case My.Resources.ESRIFeatureDataset.ToLower()
                                dataType = esriDatasetType.esriDTFeatureDataset

                            Case My.Resources.ESRIRasterCatalog.ToLower()
                                dataType = esriDatasetType.esriDTRasterCatalog

                            Case My.Resources.ESRIRasterDataset.ToLower()
                                dataType = esriDatasetType.esriDTRasterDataset
                        End Select

                        ' A new connection is built instead of passing the source's own; personal
                        ' and file geodatabases share one path and copy only the database name.
                        Select Case gdb.GeodatabaseConnection.GeodatabaseType
                            Case EsriGeodatabaseConnection.ConnectionSource.Personal, EsriGeodatabaseConnection.ConnectionSource.File
                                gdbConnection = New EsriGeodatabaseConnection
                                CType(gdbConnection, EsriGeodatabaseConnection).DatabaseName = gdb.GeodatabaseConnection.DatabaseName

                                ' The same file-geodatabase loader serves both personal and file
                                ' geodatabases.
                                loadGeodatabase.LoadFileGeodatabaseDataset(CType(gdbConnection, EsriGeodatabaseConnection), datasource.Name, dataType)

                            Case EsriGeodatabaseConnection.ConnectionSource.SDE
                                ' SDE copies server, instance, database, user, password and
                                ' version into a new connection before loading by name and type.
                                gdbConnection = New EsriGeodatabaseConnection(gdb.GeodatabaseConnection.ServerName, gdb.GeodatabaseConnection.InstanceName, gdb.GeodatabaseConnection.DatabaseName, gdb.GeodatabaseConnection.UserName, gdb.GeodatabaseConnection.Password, gdb.GeodatabaseConnection.Version)
                                loadGeodatabase.LoadSDEDataset(CType(gdbConnection, EsriGeodatabaseConnection), datasource.Name, dataType)
                        End Select
                End Select
            Catch ex As Exception
                ' The exception itself is discarded, so callers only learn that loading failed,
                ' not why.
                loaded = False
            End Try

            Return loaded
        End Function
    End Class
End Namespace
