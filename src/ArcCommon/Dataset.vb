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

        ''' <summary>Whether the workspace holds a dataset of the name and type, also inside its feature datasets; a workspace that could not be opened (Nothing) holds none.</summary>
        Public Shared Function DatasetExists(ByVal workspace As IWorkspace, ByVal name As String, ByVal datasetType As esriDatasetType) As Boolean
            If workspace Is Nothing Then Return False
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
            Return Names(PathName(fileName))
        End Function

        Public Shared Function CreateSDCFileName(ByVal fileName As String) As IEnumName
            Return Names(PathName(fileName))
        End Function

        Public Shared Function CreateCoverageName(ByVal directory As DirectoryInfo) As IEnumName
            Return Names(PathName(directory.FullName))
        End Function

        Public Shared Function CreateGridDatasetName(ByVal directory As DirectoryInfo) As IName
            Return PathName(directory.FullName)
        End Function

        Public Shared Function CreateTINDatasetName(ByVal directory As DirectoryInfo) As IName
            Return PathName(directory.FullName)
        End Function

        ''' <summary>
        ''' The VPF coverage of that name: the subfolder of the VPF folder.
        ''' </summary>
        Public Shared Function CreateVPFDatasetName(ByVal directory As DirectoryInfo, ByVal name As String) As IEnumName
            Return Names(PathName(Path.Combine(directory.FullName, name)))
        End Function

        ''' <summary>
        ''' The RPF dataset whose table of contents is the named file in the folder.
        ''' </summary>
        Public Shared Function CreateRPFDatasetName(ByVal directory As DirectoryInfo, ByVal name As String) As IName
            Return PathName(Path.Combine(directory.FullName, name))
        End Function

        ''' <summary>
        ''' A name of the dataset in the named workspace, looked up there when it is used.
        ''' </summary>
        Public Shared Function CreateGeodatabaseDatasetName(ByVal workspaceName As IWorkspaceName, ByVal name As String, ByVal datasetType As esriDatasetType) As IName
            Return New DatasetNameClass(name, datasetType, Nothing, Nothing, workspaceName)
        End Function

        ''' <summary>
        ''' Names of existing files go into the data object as files ("FileDrop"), the others as
        ''' catalogue names ("ESRI Names"), so that each is dropped once.
        ''' </summary>
        Public Shared Function PackageNames(ByVal names As IEnumNameEdit) As System.Windows.Forms.DataObject
            Dim dataObject As New System.Windows.Forms.DataObject
            Dim files As New List(Of String)
            Dim others As New NamesEnumerator
            Dim catalogue As Boolean = False
            Dim enumName As IEnumName = CType(names, IEnumName)
            enumName.Reset()
            Dim name As IName = enumName.Next()
            Do While name IsNot Nothing
                If TypeOf name Is IFileName AndAlso File.Exists(CType(name, IFileName).Path) Then
                    files.Add(CType(name, IFileName).Path)
                Else
                    others.Add(name)
                    catalogue = True
                End If
                name = enumName.Next()
            Loop
            If files.Count > 0 Then dataObject.SetData(ArcEngine.Constants.FileDrop, files.ToArray())
            If catalogue Then dataObject.SetData(ArcEngine.Constants.ESRINames, others)
            Return dataObject
        End Function

        Private Shared Function PathName(ByVal path As String) As IName
            Dim fileName As IFileName = New FileNameClass
            fileName.Path = path
            Return CType(fileName, IName)
        End Function

        Private Shared Function Names(ByVal name As IName) As IEnumName
            Dim result As New NamesEnumerator
            result.Add(name)
            Return result
        End Function
    End Class
End Namespace
