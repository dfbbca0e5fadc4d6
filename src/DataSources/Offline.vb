' Copies one data source into a destination directory for offline use and reports the result in an
' OfflineDataSource. ProcessDataSource lower-cases the format name and matches it against resource
' strings in three groups. Single-file formats are opened as a FileInfo, folder-based formats as a
' DirectoryInfo, and geodatabase datasets go through an IGeodatabase chosen by connection type.
' Each file-system copier is passed outData.Path, while the geodatabase branch reads TargetPath
' after copying. Exceptions are not rethrown; they become HasError and ErrorMessage on the
' returned object.
Imports ESRI.ArcGIS.DataSourcesFile
Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports System.Reflection.Assembly
Imports System.IO.File
Imports System.IO.FileSystemInfo
Imports System.IO.Directory
Imports System.IO.DirectoryInfo

Namespace DataSources
Public Class Offline

    Public Shared Function ProcessDataSource(ByVal dataSourceObject As Object,
                                              ByVal destinationDirectory As DirectoryInfo,
                                              ByVal spatialSearch As Galrono.Compass.BusinessLayer.Spatial.ISearch) As Object

        ' This result object is returned on every path, including when an exception was caught.
        Dim outData As New Galrono.Compass.BusinessLayer.DataSources.Operations.OfflineDataSource()
        Dim newDataSource As BusinessLayer.DataSources.IDataSource = dataSourceObject
        Dim fileSystemDataSource As BusinessLayer.DataSources.FileSystem.FileSystem = Nothing

        ' Start in the no-error state, so a successful copy, or a format that matches no case,
        ' returns HasError False with an empty message.
        outData.ErrorMessage = ""
        outData.HasError = False

        Try

            ' Both sides are lower-cased, so matching ignores case. A format name that matches no
            ' group runs no copy and returns outData unchanged from the defaults set above.
            Select Case newDataSource.FormatName.ToLower

                Case My.Resources.ESRISDCDataset.ToLower,
                     My.Resources.CADDrawing.ToLower,
                     My.Resources.CADDataset.ToLower,
                     My.Resources.ESRILayerFile.ToLower,
                     My.Resources.ESRIMapDocument.ToLower,
                     My.Resources.ESRIShapefile.ToLower

                    ' The assignment needs the object to be a FileSystem. Any other type throws
                    ' here and is reported through the catch block.
                    fileSystemDataSource = newDataSource

                    ' The source's FullName is wrapped as a file, which the copiers below receive
                    ' instead of the raw path.
                    Dim fileDS As New System.IO.FileInfo(fileSystemDataSource.FullName)

                    ' The same comparison runs again to pick the copier. The outer case only
                    ' groups formats that share the FileInfo setup.
                    Select Case newDataSource.FormatName.ToLower
                        Case My.Resources.CADDataset.ToLower,
                             My.Resources.CADDrawing.ToLower

                            ' CAD drawings and CAD datasets share one copier.
                            Call New Galrono.Compass.Map.Arccommon.Offline.FileSystem(destinationDirectory).CadDataset(fileDS, outData.Path)

                        Case My.Resources.ESRIShapefile.ToLower

                            Call New Galrono.Compass.Map.Arccommon.Offline.FileSystem(destinationDirectory).ShapeFile(fileDS, outData.Path)

                        Case My.Resources.ESRILayerFile.ToLower

                            ' Layer files go through LayerFile.RePathLayer with the destination
                            ' directory, not through the FileSystem copier.
                            Call New Galrono.Compass.Map.ArcMap.LayerFile().RePathLayer(fileDS, destinationDirectory, outData.Path)

                        Case My.Resources.ESRIMapDocument.ToLower

                            ' Map documents are given the full path string and the source's
                            ' Reference rather than the FileInfo built above.
                            Call New Galrono.Compass.Map.Arccommon.Offline.MXDFile(destinationDirectory).MXDFile(fileSystemDataSource.FullName, _
                                                                        fileSystemDataSource.Reference, outData.Path)

                        Case My.Resources.ESRISDCDataset.ToLower

                            Call New Galrono.Compass.Map.Arccommon.Offline.FileSystem(destinationDirectory).SdcDataset(fileDS, outData.Path)

                    End Select

                    ' Exit Try leaves the Try block at once, so control goes straight to the
                    ' Return.
                    Exit Try

                Case My.Resources.ESRICoverage.ToLower,
                     My.Resources.ESRIGridDataset.ToLower,
                     My.Resources.ESRITinDataset.ToLower,
                     My.Resources.ESRIVpfDataset.ToLower,
                     My.Resources.ESRIRpfDataset.ToLower

                    fileSystemDataSource = CType(newDataSource, Galrono.Compass.BusinessLayer.DataSources.FileSystem.FileSystem)
                    ' These formats are stored as folders, so FullName is wrapped as a directory.
                    Dim dataSourceDirectory As New System.IO.DirectoryInfo(fileSystemDataSource.FullName())

                    Select Case newDataSource.FormatName.ToLower

                        Case My.Resources.ESRICoverage.ToLower

                            Call New Galrono.Compass.Map.Arccommon.Offline.Coverage(destinationDirectory).CopyCoverage(dataSourceDirectory, outData.Path)


                        Case My.Resources.ESRIGridDataset.ToLower

                            Call New Galrono.Compass.Map.Arccommon.Offline.FileSystem(destinationDirectory).Grid(dataSourceDirectory, outData.Path)

                        Case My.Resources.ESRITinDataset.ToLower

                            Call New Galrono.Compass.Map.Arccommon.Offline.FileSystem(destinationDirectory).TinDirectory(dataSourceDirectory, outData.Path)

                        Case My.Resources.ESRIVpfDataset.ToLower

                            ' VPF and RPF copiers take the directory path as a string plus the
                            ' source's Name as separate arguments.
                            Call New Galrono.Compass.Map.Arccommon.Offline.FileSystem(destinationDirectory).VPFCoverage(dataSourceDirectory.FullName, fileSystemDataSource.Name, outData.Path)

                        Case My.Resources.ESRIRpfDataset.ToLower

                            Call New Galrono.Compass.Map.Arccommon.Offline.FileSystem(destinationDirectory).RPFDataset(dataSourceDirectory.FullName, fileSystemDataSource.Name, outData.Path)

                    End Select

                    Exit Try

                Case My.Resources.ESRIFeatureClass.ToLower,
                     My.Resources.ESRIFeatureDataset.ToLower,
                     My.Resources.ESRIRasterCatalog.ToLower,
                     My.Resources.ESRIRasterDataset.ToLower

                    ' Sources in this group must implement both IEsriGeodatabase here and
                    ' IEsriDataset below. A failed cast ends in the catch block.
                    Dim geodatabaseDataSource As BusinessLayer.DataSources.SpatialDatabase.Esri.IEsriGeodatabase = CType(newDataSource, BusinessLayer.DataSources.SpatialDatabase.Esri.IEsriGeodatabase)
                    Dim esriGeodatabaseConnection = geodatabaseDataSource.GeodatabaseConnection

                    Dim datasetType As String = CType(newDataSource, BusinessLayer.DataSources.SpatialDatabase.Esri.IEsriDataset).DataType

                    Dim workspace As IWorkspace = Nothing

                    ' The source's data type string is converted to an esriDatasetType, which
                    ' selects the copy operation further down.
                    Dim geodatasetType As ESRI.ArcGIS.Geodatabase.esriDatasetType = ConversionDataTypes.DataSourceToGeodatabaseDataset(datasetType)

                    Dim currentGeodatabase As Galrono.Compass.Map.Arccommon.Offline.IGeodatabase = Nothing

                    ' A Path connection opens a file geodatabase from a folder, and Mdb opens a
                    ' personal geodatabase from the database name. Any other connection type
                    ' leaves currentGeodatabase as Nothing, and the copy calls then raise an
                    ' exception that ends in the catch block.
                    Select Case esriGeodatabaseConnection.GeodatabaseType
                        Case Galrono.Compass.BusinessLayer.Common.Connection.EsriGeodatabaseConnection.ConnectionSource.Path
                            currentGeodatabase = New Galrono.Compass.Map.Arccommon.Offline.FileGeodatabase(New DirectoryInfo(esriGeodatabaseConnection.DatabaseName), newDataSource.Name, destinationDirectory)
                        Case Galrono.Compass.BusinessLayer.Common.Connection.EsriGeodatabaseConnection.ConnectionSource.Mdb
                            currentGeodatabase = New Galrono.Compass.Map.Arccommon.Offline.PersonalGeodatabase(esriGeodatabaseConnection.DatabaseName, destinationDirectory, newDataSource.Name)
                        Case Galrono.Compass.BusinessLayer.Common.Connection.EsriGeodatabaseConnection.ConnectionSource.Sde
                            ' For SDE, a workspace comes from the shared connection collection
                            ' using server, instance, database, user, password and version. A
                            ' FileGeodatabase is then built over that workspace.
                            Dim connections = Galrono.Compass.Map.Arccommon.Workspace.SDEConnectionCollection.Connections
                            workspace = connections.GetWorkspace(esriGeodatabaseConnection.ServerName,
                                esriGeodatabaseConnection.InstanceName, esriGeodatabaseConnection.DatabaseName,
                                esriGeodatabaseConnection.UserName, esriGeodatabaseConnection.Password,
                                esriGeodatabaseConnection.Version)

                            currentGeodatabase = New Galrono.Compass.Map.Arccommon.Offline.FileGeodatabase(workspace, newDataSource.Name, destinationDirectory)
                    End Select

                    ' Dataset types other than these four run no copy, but TargetPath is still
                    ' read below.
                    Select Case geodatasetType
                        Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass
                            Call currentGeodatabase.CopyFeatureClass()
                        Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureDataset
                            Call currentGeodatabase.CopyFeatureDataset()
                        Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTRasterCatalog
                            Call currentGeodatabase.CopyRasterCatalog()
                        Case ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTRasterDataset
                            Call currentGeodatabase.CopyRasterDataset()
                    End Select

                    ' In this branch the result path comes from the geodatabase object rather than
                    ' being passed into a copier.
                    outData.Path = currentGeodatabase.TargetPath

                    Exit Try

            End Select

        Catch ex As Exception

            ' The message becomes the only error detail. Path keeps whatever value it held when
            ' the exception occurred.
            outData.HasError = True
            outData.ErrorMessage = ex.Message

        End Try

        Return outData

    End Function

End Class
End Namespace
