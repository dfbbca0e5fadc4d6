' Reports whether a data source's dataset exists. Geodatabase sources are checked by opening their
' workspace and looking up the dataset by name and by the dataset type converted from the source's
' DataType string. File-system sources report their own Exists flag, and any other source returns
' False.
Imports ESRI.ArcGIS.Geodatabase

Imports Galrono.Compass.BusinessLayer.DataSources
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
Imports Galrono.Compass.Map.Arccommon.Dataset

Namespace DataSources
    Public Class DatasetExists
        Public Shared Function Exists(ByVal datasource As IDataSource) As Boolean
            Dim exist As Boolean = False
            Dim ws As IWorkspace = Nothing

            ' The geodatabase test runs first, so a source that implements both interfaces is
            ' checked as a geodatabase.
            If TypeOf datasource Is IEsriGeodatabase Then
                Dim gdb As IEsriGeodatabase = CType(datasource, IEsriGeodatabase)

                ws = DataSourceWorkspace.GetWorkspace(gdb)

                Dim dataType As String = CType(datasource, IEsriDataset).DataType
                Dim dt As esriDatasetType = ConversionDataTypes.DataSourceToGeodatabaseDataset(dataType)

                exist = Geodatabase.DatasetExists(ws, datasource.Name, dt)

            ElseIf TypeOf datasource Is FileSystem.IFileSystem Then
                exist = CType(datasource, FileSystem.IFileSystem).Exists
            End If

            Return exist
        End Function
    End Class
End Namespace
