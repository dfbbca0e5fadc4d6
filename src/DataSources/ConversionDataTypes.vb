' Maps a data source type string from the resources to the matching ArcObjects dataset type. The
' file, SDE and personal geodatabase variants of feature class, feature dataset, raster dataset
' and raster catalog are grouped onto one dataset type each.
Imports ESRI.ArcGIS.Geodatabase

Namespace DataSources
Public Class ConversionDataTypes
    Public Shared Function DataSourceToGeodatabaseDataset(ByVal dataType As String) As esriDatasetType
        Dim correctType As esriDatasetType = Nothing

        ' Both sides are lowered, so matching ignores case. A string matching no resource returns
        ' the enum's default value, and a Nothing argument throws on ToLower.
        Select Case dataType.ToLower
            Case My.Resources.FileGeodatabaseFeatureClass.ToLower,
                 My.Resources.SDEFeatureClass.ToLower,
                 My.Resources.PersonalGeodatabaseFeatureClass.ToLower
                correctType = esriDatasetType.esriDTFeatureClass
            Case My.Resources.FileGeodatabaseFeatureDataset.ToLower,
                 My.Resources.SDEFeatureDataset.ToLower,
                 My.Resources.PersonalGeodatabaseFeatureDataset.ToLower
                correctType = esriDatasetType.esriDTFeatureDataset
            Case My.Resources.FileGeodatabaseRasterDataset.ToLower,
                 My.Resources.SDERasterDataset.ToLower,
                 My.Resources.PersonalGeodatabaseRasterDataset.ToLower
                correctType = esriDatasetType.esriDTRasterDataset
            Case My.Resources.FileGeodatabaseRasterCatalog.ToLower,
                 My.Resources.SDERasterCatalog.ToLower,
                 My.Resources.PersonalGeodatabaseRasterCatalog.ToLower
                correctType = esriDatasetType.esriDTRasterCatalog
        End Select

        Return correctType
    End Function
End Class
End Namespace
