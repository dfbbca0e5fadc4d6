Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace Global.Galrono.Compass.Map.Arccommon.Dataset
    ''' <summary>
    ''' The datasets of a geodatabase workspace.
    ''' </summary>
    Public NotInheritable Class Geodatabase

        Private Sub New()
        End Sub

        Public Shared Function GetDatasets(ByVal workspace As IWorkspace) As IEnumDatasetName
            Return workspace.DatasetNames(esriDatasetType.esriDTAny)
        End Function

        ''' <summary>Whether the workspace holds a dataset of the name and type, also inside its feature datasets.</summary>
        Public Shared Function DatasetExists(ByVal workspace As IWorkspace, ByVal name As String, ByVal datasetType As esriDatasetType) As Boolean
            Return CType(workspace, IWorkspace2).NameExists(datasetType, name)
        End Function
    End Class

    ''' <summary>
    ''' Builds the ArcObjects names of data sources and packages them as a drag data object.
    ''' </summary>
    Public NotInheritable Class DragDataObject

        Private Sub New()
        End Sub

        Public Shared Function CreateCadFileName(ByVal fileName As String) As IEnumName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function CreateSDCFileName(ByVal fileName As String) As IEnumName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function CreateCoverageName(ByVal directory As DirectoryInfo) As IEnumName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function CreateGridDatasetName(ByVal directory As DirectoryInfo) As IName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function CreateTINDatasetName(ByVal directory As DirectoryInfo) As IName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function CreateVPFDatasetName(ByVal directory As DirectoryInfo, ByVal name As String) As IEnumName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function CreateRPFDatasetName(ByVal directory As DirectoryInfo, ByVal name As String) As IName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function CreateGeodatabaseDatasetName(ByVal workspaceName As IWorkspaceName, ByVal name As String, ByVal datasetType As esriDatasetType) As IName
            Throw New NotImplementedException("issue 10")
        End Function

        Public Shared Function PackageNames(ByVal names As IEnumNameEdit) As System.Windows.Forms.DataObject
            Throw New NotImplementedException("issue 10")
        End Function
    End Class
End Namespace
