' Runs a spatial search against an Esri geodatabase data source and reports success as a Boolean.
' The data source's connection settings look up a workspace in the shared SDE connection
' collection. For a remote database workspace, a database-search object is built from that
' workspace and passed, with the data source reference and the search, to the shared database
' search. That search's result is returned. Any exception along the way yields False instead of
' propagating.
Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.Map.Arccommon
Imports Galrono.Compass.Map.Arccommon.Workspace

Namespace DataSources
Public Class SpatialSearch

    Public Shared Function Search(ByVal dataSource As Galrono.Compass.BusinessLayer.DataSources.IDataSource, _
                                  ByVal compassSearch As BusinessLayer.Spatial.Search) As Boolean

        ' This is only the starting value; the search result or the False in the Catch always
        ' replaces it.
        Dim searchSuccess As Boolean = True

        ' The DirectCast to IEsriGeodatabase throws for any other kind of data source, which
        ' reaches the Catch and returns False.
        Try
            Dim sdesearch As Galrono.Compass.Map.Arccommon.SpatialSearch.IGeoDatabaseSearch
            Dim geodatabaseSearch As Galrono.Compass.Map.Arccommon.SpatialSearch.DatabaseSearch
            Dim geodatabaseConnection As Galrono.Compass.BusinessLayer.Common.Connection.EsriGeodatabaseConnection
            Dim connections As Galrono.Compass.Map.Arccommon.Workspace.SDEConnectionCollection
            Dim workspace As ESRI.ArcGIS.Geodatabase.IWorkspace

            ' Stays Nothing when no workspace is returned or its type is not a remote database
            ' workspace, and is passed to Search in that state.
            sdesearch = Nothing

            'get instance of database search
            geodatabaseSearch = Galrono.Compass.Map.Arccommon.SpatialSearch.DatabaseSearchSingleton.DatabaseSearch
            'Get the geodatabase connection
            geodatabaseConnection = DirectCast(dataSource, IEsriGeodatabase).GeodatabaseConnection
            'Get the spatial database
            connections = Galrono.Compass.Map.Arccommon.Workspace.SDEConnectionCollection.Connections
            'get workspace
            workspace = connections.GetWorkspace( _
                geodatabaseConnection.ServerName, _
                geodatabaseConnection.InstanceName, _
                geodatabaseConnection.DatabaseName, _
                geodatabaseConnection.UserName, _
                geodatabaseConnection.Password, _
                    geodatabaseConnection.Version)

            If Not workspace Is Nothing Then
                Select Case workspace.Type
                    Case esriWorkspaceType.esriRemoteDatabaseWorkspace
                        'get Search object set
                        sdesearch = New Galrono.Compass.Map.Arccommon.SpatialSearch.SDEDatabaseSearch( _
                            workspace, _
                            geodatabaseConnection.ServerName, _
                            geodatabaseConnection.DatabaseName)
                End Select
            End If
            'Run new search
            searchSuccess = geodatabaseSearch.Search(sdesearch, dataSource.Reference, compassSearch)

        Catch ex As Exception
            searchSuccess = False
        End Try

        Return searchSuccess
    End Function

End Class
End Namespace
