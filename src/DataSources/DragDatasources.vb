' Builds a Windows Forms DataObject for drag-and-drop from a collection of data sources by turning
' each source into ArcGIS IName objects. Each source's format name, compared in lower case with
' resource strings, decides how its names are made: from a file path, from a directory, or from a
' workspace name plus a dataset name and type. All names go into one shared NamesEnumerator, which
' is packaged once after the loop and only if some source matched. Any exception turns the whole
' result into Nothing.
Imports System.IO
Imports System.Windows.Forms

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.Map.Arccommon.Dataset
Imports Galrono.Compass.Map.Arccommon.Workspace

Namespace DataSources
    Public Class DragDatasources
        ''' <summary>
        ''' Returns Nothing when the collection is null or empty, when no source matches a known
        ''' format, or when any step throws.
        ''' </summary>
        Public Shared Function GetDataObjects(ByVal dataSources As DataSourceCollection) As DataObject
            Dim dataObject As DataObject = Nothing
            Dim name As IName = Nothing
            Dim names As IEnumNameEdit
            Dim addedDataSource As Boolean
            Dim fileName As String = String.Empty
            Dim dir As DirectoryInfo
            Dim enumNames As IEnumName
            Dim workspace As IWorkspace = Nothing
            Dim wsName As IWorkspaceName = Nothing

            Try
                ' A single enumerator collects the names of every source, so one drag carries all
                ' the items together.
                names = New NamesEnumerator
                addedDataSource = False

                If (Not dataSources Is Nothing) Then
                    If (dataSources.Count > 0) Then
                        For Each dataSource As IDataSource In dataSources

                            ' Both are cleared on each pass so that a source whose format matches
                            ' no case adds nothing, rather than re-adding the previous source's
                            ' name.
                            enumNames = Nothing
                            name = Nothing

                            ' Both sides are lower-cased, so the match ignores case; a format not
                            ' listed leaves enumNames and name null and the source is skipped.
                            Select Case dataSource.FormatName.ToLower()
                                Case My.Resources.CADDataset.ToLower()
                                    fileName = CType(dataSource, FileSystem.IFileSystem).FullName
                                    ' The CAD and SDC builders take the file's full path and
                                    ' return an enumeration, which is drained below.
                                    enumNames = DragDataObject.CreateCadFileName(fileName)

                                Case My.Resources.ESRISDCDataset.ToLower()
                                    fileName = CType(dataSource, FileSystem.IFileSystem).FullName
                                    enumNames = DragDataObject.CreateSDCFileName(fileName)

                                Case My.Resources.ESRICoverage.ToLower(), _
                                    My.Resources.ESRIGridDataset.ToLower(), _
                                    My.Resources.ESRITinDataset.ToLower(), _
                                    My.Resources.ESRIVpfDataset.ToLower(), _
                                    My.Resources.ESRIRpfDataset.ToLower()
                                    ' For these five formats the source's full name is treated as
                                    ' a directory path.
                                    dir = New DirectoryInfo(CType(dataSource, FileSystem.IFileSystem).FullName)

                                    ' Coverage and VPF give an enumeration, while grid, TIN and
                                    ' RPF give a single name; VPF and RPF also pass the data
                                    ' source's name.
                                    Select Case dataSource.FormatName.ToLower()
                                        Case My.Resources.ESRICoverage.ToLower
                                            enumNames = DragDataObject.CreateCoverageName(dir)

                                        Case My.Resources.ESRIGridDataset.ToLower()
                                            name = DragDataObject.CreateGridDatasetName(dir)

                                        Case My.Resources.ESRITinDataset.ToLower()
                                            name = DragDataObject.CreateTINDatasetName(dir)

                                        Case My.Resources.ESRIVpfDataset.ToLower()
                                            enumNames = DragDataObject.CreateVPFDatasetName(dir, dataSource.Name)

                                        Case My.Resources.ESRIRpfDataset.ToLower
                                            name = DragDataObject.CreateRPFDatasetName(dir, dataSource.Name)
                                    End Select

                                Case My.Resources.ESRIFeatureClass.ToLower(), _
                                    My.Resources.ESRIFeatureDataset.ToLower(), _
                                    My.Resources.ESRIRasterCatalog.ToLower(), _
                                    My.Resources.ESRIRasterDataset.ToLower()
                                    Dim gdb As IEsriGeodatabase = CType(dataSource, IEsriGeodatabase)
                                    Dim dataType As String = CType(dataSource, IEsriDataset).DataType
                                    Dim dt As esriDatasetType = ConversionDataTypes.DataSourceToGeodatabaseDataset(dataType)
                                    ' The connection type decides which handler opens the
                                    ' workspace whose name anchors the dataset name.
                                    Dim connection As EsriGeodatabaseConnection = gdb.GeodatabaseConnection

                                    Select Case connection.GeodatabaseType
                                        Case EsriGeodatabaseConnection.ConnectionSource.File
                                            Dim fileWSHandler As New FileWorkspace

                                            ' File and personal geodatabases are opened by
                                            ' database name alone, and the open workspace is then
                                            ' turned into a workspace name.
                                            workspace = fileWSHandler.GetWorkspace(connection.DatabaseName)
                                            wsName = fileWSHandler.GetWorkspaceName(workspace)

                                        Case EsriGeodatabaseConnection.ConnectionSource.Personal
                                            Dim personalWSHandler As New PersonalWorkspace

                                            workspace = personalWSHandler.GetWorkspace(connection.DatabaseName)
                                            wsName = personalWSHandler.GetWorkspaceName(workspace)

                                        Case EsriGeodatabaseConnection.ConnectionSource.SDE
                                            Dim sdeWSHandler As New SDEWorkspace
                                            Dim sdeConnections As SDEConnectionCollection

                                            ' SDE workspaces come from the shared connection
                                            ' collection, keyed by server, instance, database,
                                            ' user, password and version, and only the name
                                            ' conversion uses the SDE handler.
                                            sdeConnections = SDEConnectionCollection.Connections

                                            workspace = sdeConnections.GetWorkspace(connection.ServerName, connection.InstanceName, connection.DatabaseName, connection.UserName, connection.Password, connection.Version)
                                            wsName = sdeWSHandler.GetWorkspaceName(workspace)
                                    End Select

                                    ' The dataset name joins the workspace name, the source's name
                                    ' and the type converted from its DataType string.
                                    name = DragDataObject.CreateGeodatabaseDatasetName(wsName, dataSource.Name, dt)
                            End Select

                            ' An enumeration takes priority over a single name and is drained with
                            ' Next until it returns Nothing; addedDataSource is set once an
                            ' enumeration exists, even if it yields no names.
                            If (enumNames IsNot Nothing) Then
                                addedDataSource = True

                                name = enumNames.Next

                                Do While name IsNot Nothing
                                    names.Add(name)

                                    name = enumNames.Next
                                Loop
                            ElseIf name IsNot Nothing Then
                                addedDataSource = True

                                names.Add(name)
                            End If
                        Next

                        ' Packaging happens once, after every source has been handled.
                        If addedDataSource Then
                            dataObject = DragDataObject.PackageNames(names)
                        End If
                    End If
                End If
            Catch
                ' A failure in any one source throws away the names already gathered from the
                ' others.
                dataObject = Nothing
            End Try

            Return dataObject
        End Function
    End Class
End Namespace
