Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase

Namespace Global.Galrono.Compass.Map.Arccommon.Layers
    ''' <summary>
    ''' Checks the coordinate systems of a map's layers.
    ''' </summary>
    Public NotInheritable Class CoordinateSystem

        Private Sub New()
        End Sub

        Public Shared Sub Check(ByVal map As IMap)
            Throw New NotImplementedException("issue 10")
        End Sub
    End Class

    ''' <summary>
    ''' Lists the datasets of a folder workspace.
    ''' </summary>
    Public Class Directory

        Public Function GetDirectoryDatasets(ByVal directory As DirectoryInfo, ByVal factory As IWorkspaceFactory) As IEnumDatasetName
            Return factory.OpenFromFile(directory.FullName, 0).DatasetNames(esriDatasetType.esriDTAny)
        End Function
    End Class

    ''' <summary>
    ''' Adds data sources to a map control as layers, one method per format.
    ''' </summary>
    Public Class Preview

        Private ReadOnly MapControl As IMapControl2

        Public Sub New(ByVal mapControl As IMapControl2)
            Me.MapControl = mapControl
        End Sub

        Public Sub CadDatasetLayer(ByVal file As FileInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub CadDrawingFile(ByVal file As FileInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub CoverageFeatureDataset(ByVal directory As DirectoryInfo, ByVal map As IMap)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub Grid(ByVal directory As DirectoryInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub LayerFile(ByVal file As FileInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub File(ByVal file As FileInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub Tin(ByVal directory As DirectoryInfo)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub VPF(ByVal directory As DirectoryInfo, ByVal map As IMap, ByVal name As String)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub FeatureClass(ByVal workspace As IWorkspace, ByVal name As String, ByVal layerName As String)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub FeatureDataset(ByVal workspace As IWorkspace, ByVal name As String)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub RasterCatalog(ByVal workspace As IWorkspace, ByVal name As String)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub RasterDataset(ByVal workspace As IWorkspace, ByVal name As String)
            Throw New NotImplementedException("issue 10")
        End Sub

        Public Sub RpfDataset(ByVal directory As DirectoryInfo, ByVal name As String)
            Throw New NotImplementedException("issue 10")
        End Sub
    End Class
End Namespace
