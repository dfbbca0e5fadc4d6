' Converts geodatabase descriptions between the business layer and ArcObjects. GetWorkspace and
' GetPropertySet both branch on the connection's geodatabase type and hand its fields to the
' workspace helpers, either opening a workspace or building connection properties. GetConnection
' goes the other way, building an EsriGeodatabaseConnection from an ArcObjects dataset name;
' ArcMapDatasets uses it for geodatabase-backed datasets.
Imports System.Windows.Forms
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri

Namespace DataSources
Public Class DataSourceWorkspace
    ''' <summary>
    ''' Opens and returns an <see cref="IWorkspace"/> interface to the requested geodatabase
    ''' </summary>
    ''' <param name="gdbDS">The geodatabase object you want to open</param>
    ''' <returns>An <see cref="IWorkspace"/> interface that can be used to exposure ArcObjects functionality</returns>
    Public Shared Function GetWorkspace(ByVal gdbDS As IEsriGeodatabase) As IWorkspace
        Dim workSpace As IWorkspace = Nothing
        Dim connection As EsriGeodatabaseConnection = gdbDS.GeodatabaseConnection

        ' Errors while opening the workspace are shown in a message box and swallowed. Callers
        ' then receive Nothing and must check for it rather than catch an exception; a connection
        ' type outside the three cases also returns Nothing.
        Try
            Select Case connection.GeodatabaseType
                Case EsriGeodatabaseConnection.ConnectionSource.FileGeodatabase
                    Dim fileWorkspace As New Map.Arccommon.Workspace.FileWorkspace()
                    workSpace = fileWorkspace.GetWorkspace(connection.DatabaseName)

                Case EsriGeodatabaseConnection.ConnectionSource.PersonalGeodatabase
                    Dim msAccessWorkspace As New Map.Arccommon.Workspace.PersonalWorkspace()
                    workSpace = msAccessWorkspace.GetWorkspace(connection.DatabaseName)

                Case EsriGeodatabaseConnection.ConnectionSource.SDEConnection
                    ' ArcSDE workspaces come from the shared Connections collection rather than a
                    ' new helper. It is given server, instance, database, user, password and
                    ' version.
                    Dim sdeWorkspace As Map.Arccommon.Workspace.SDEConnectionCollection = Map.Arccommon.Workspace.SDEConnectionCollection.Connections
                    workSpace = sdeWorkspace.GetWorkspace(connection.ServerName, connection.InstanceName, connection.DatabaseName, connection.UserName, connection.Password, connection.Version)
            End Select
        Catch ex As Exception
            MessageBox.Show("An error has occurred: " & ex.Message)
        End Try

        Return workSpace
    End Function

    ''' <summary>
    ''' Where a connection to the ArcSDE server is required this method should be used
    ''' </summary>
    ''' <param name="gdbDS">The ArcMap object you want to open</param>
    ''' <returns>A PropertySet that represents the ArcSDE connection information</returns>
    Public Shared Function GetPropertySet(ByVal gdbDS As IEsriGeodatabase) As IPropertySet
        Dim properties As IPropertySet = Nothing
        Dim connection As EsriGeodatabaseConnection = gdbDS.GeodatabaseConnection

        ' Unlike GetWorkspace there is no error handling here, so exceptions from the helpers
        ' reach the caller, and an unmatched type returns Nothing. The ArcSDE branch also passes
        ' the OSA value, in a different argument order from GetWorkspace.
        Select Case gdbDS.GeodatabaseConnection.GeodatabaseType
            Case EsriGeodatabaseConnection.ConnectionSource.FileGeodatabase
                Dim fileWorkspace As New Map.Arccommon.Workspace.FileWorkspace()
                properties = fileWorkspace.SetPropertySet(connection.DatabaseName)

            Case EsriGeodatabaseConnection.ConnectionSource.PersonalGeodatabase
                Dim msAccessWorkspace As New Map.Arccommon.Workspace.FileWorkspace()
                properties = msAccessWorkspace.SetPropertySet(connection.DatabaseName)

            Case EsriGeodatabaseConnection.ConnectionSource.SDEConnection
                Dim sdeWorkspace As New Map.Arccommon.Workspace.SDEWorkspace()
                properties = sdeWorkspace.SetPropertySet(connection.ServerName, connection.InstanceName, connection.DatabaseName, connection.Version, connection.OSA, connection.UserName, connection.Password)
        End Select

        Return properties
    End Function

    Public Shared Function GetConnection(ByVal datasetName As IDatasetName) As EsriGeodatabaseConnection
        Dim gdbDS As EsriGeodatabaseConnection = Nothing

        Dim sdeConnection As Map.Arccommon.Workspace.SDEConnectionCollection
        ' A file geodatabase is identified by a directory and a personal geodatabase by a file,
        ' both built from the workspace path. Every other category is treated as an ArcSDE
        ' connection and resolved from the workspace's connection properties through the shared
        ' collection.
        Select Case datasetName.WorkspaceName.Category.ToLower
            Case My.Resources.FileGeodatabase.ToLower
                gdbDS = New EsriGeodatabaseConnection(New System.IO.DirectoryInfo(datasetName.WorkspaceName.PathName))

            Case My.Resources.PersonalGeodatabase.ToLower
                gdbDS = New EsriGeodatabaseConnection(New System.IO.FileInfo(datasetName.WorkspaceName.PathName))

            Case Else
                sdeConnection = Map.Arccommon.Workspace.SDEConnectionCollection.Connections
                gdbDS = sdeConnection.GetConnection(datasetName.WorkspaceName.ConnectionProperties)
        End Select

        Return gdbDS
    End Function
End Class
End Namespace
