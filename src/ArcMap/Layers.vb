Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Common.Connection

Namespace Global.Galrono.Compass.Map.ArcMap.Layers
    ''' <summary>
    ''' Loads file data sources into the running ArcMap's focus map.
    ''' </summary>
    Public Class LoadFile

        Public Sub LoadCADDataset(ByVal file As FileInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub Load(ByVal file As FileInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

    End Class

    ''' <summary>
    ''' Loads folder data sources into the running ArcMap's focus map.
    ''' </summary>
    Public Class LoadDirectory

        Public Enum DatasetType
            Coverage
            Grid
            TIN
            VPF
            RPF
        End Enum

        Public Sub Load(ByVal directory As DirectoryInfo, ByVal type As DatasetType, Optional ByVal name As String = "")
            Throw New NotImplementedException("issue 10")
        End Sub

    End Class

    ''' <summary>
    ''' Loads geodatabase datasets into the running ArcMap's focus map.
    ''' </summary>
    Public Class LoadGeodatabase

        Public Sub LoadFileGeodatabaseDataset(ByVal connection As EsriGeodatabaseConnection, ByVal name As String, ByVal type As esriDatasetType)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub LoadSDEDataset(ByVal connection As EsriGeodatabaseConnection, ByVal name As String, ByVal type As esriDatasetType)
            Throw New NotImplementedException("issue 10")
        End Sub

    End Class
End Namespace
