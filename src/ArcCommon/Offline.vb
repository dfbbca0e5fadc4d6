Imports System.IO
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Spatial

Namespace Global.Galrono.Compass.Map.Arccommon.Offline
    ''' <summary>
    ''' Copies file-system data sources into a destination folder. The last argument of each copy
    ''' receives the path of the copy.
    ''' </summary>
    Public Class FileSystem

        Private ReadOnly Destination As DirectoryInfo

        Public Sub New(ByVal destination As DirectoryInfo)
            Me.Destination = destination
        End Sub

        ''' <summary>A CAD drawing with its world and projection files.</summary>
        Public Sub CadDataset(ByVal file As FileInfo, ByRef outPath As String)
            outPath = CopyFile(file, Destination)
        End Sub

        ''' <summary>A shapefile: .shp, .shx and .dbf (each must be there) and every other sidecar.</summary>
        Public Sub ShapeFile(ByVal file As FileInfo, ByRef outPath As String)
            For Each required As String In New String() {".shx", ".dbf"}
                Dim part As String = System.IO.Path.ChangeExtension(file.FullName, required)
                If Not System.IO.File.Exists(part) Then Throw New FileNotFoundException("The shapefile " & file.FullName & " has no " & required & " file", part)
            Next
            outPath = CopyFile(file, Destination)
        End Sub

        Public Sub SdcDataset(ByVal file As FileInfo, ByRef outPath As String)
            outPath = CopyFile(file, Destination)
        End Sub

        ''' <summary>A grid folder, with the info folder of its workspace; a raster that is a file, with the files beside it that share its name.</summary>
        Public Sub Grid(ByVal directory As DirectoryInfo, ByRef outPath As String)
            If System.IO.File.Exists(directory.FullName) Then
                outPath = CopyFile(New FileInfo(directory.FullName), Destination)
            Else
                outPath = CopyArcInfoFolder(directory, Destination)
            End If
        End Sub

        Public Sub TinDirectory(ByVal directory As DirectoryInfo, ByRef outPath As String)
            outPath = CopyFolder(directory, Destination)
        End Sub

        ''' <summary>
        ''' One coverage of a VPF database: the database's own files (dht and the other tables) and
        ''' the coverage's folder; outPath is the copied database folder.
        ''' </summary>
        Public Sub VPFCoverage(ByVal path As String, ByVal name As String, ByRef outPath As String)
            Dim database As New DirectoryInfo(path)
            Dim copy As DirectoryInfo = Destination.CreateSubdirectory(database.Name)
            CopyFolder(New DirectoryInfo(System.IO.Path.Combine(path, name)), copy)
            For Each table As FileInfo In database.GetFiles()
                table.CopyTo(System.IO.Path.Combine(copy.FullName, table.Name), True)
            Next
            outPath = copy.FullName
        End Sub

        ''' <summary>An RPF dataset: the folder holding its table of contents (name) and its frames.</summary>
        Public Sub RPFDataset(ByVal path As String, ByVal name As String, ByRef outPath As String)
            Dim tableOfContents As String = System.IO.Path.Combine(path, name)
            If Not System.IO.File.Exists(tableOfContents) Then Throw New FileNotFoundException("No RPF table of contents at " & tableOfContents, tableOfContents)
            outPath = CopyFolder(New DirectoryInfo(path), Destination)
        End Sub

        ''' <summary>
        ''' Copies the file and every file beside it named &lt;name&gt;.* into the destination; returns
        ''' the copy of the file.
        ''' </summary>
        Friend Shared Function CopyFile(ByVal file As FileInfo, ByVal destination As DirectoryInfo) As String
            Dim baseName As String = System.IO.Path.GetFileNameWithoutExtension(file.Name)
            Dim copy As String = System.IO.Path.Combine(destination.FullName, file.Name)
            destination.Create()
            file.CopyTo(copy, True)
            For Each sidecar As FileInfo In file.Directory.GetFiles()
                If sidecar.Name.StartsWith(baseName & ".", StringComparison.OrdinalIgnoreCase) Then
                    sidecar.CopyTo(System.IO.Path.Combine(destination.FullName, sidecar.Name), True)
                End If
            Next
            Return copy
        End Function

        ''' <summary>Copies the folder, with everything in it, into the destination; returns the copy.</summary>
        Friend Shared Function CopyFolder(ByVal directory As DirectoryInfo, ByVal destination As DirectoryInfo) As String
            Dim items As FileInfo() = directory.GetFiles()
            Dim copy As DirectoryInfo = destination.CreateSubdirectory(directory.Name)
            For Each item As FileInfo In items
                item.CopyTo(System.IO.Path.Combine(copy.FullName, item.Name), True)
            Next
            For Each folder As DirectoryInfo In directory.GetDirectories()
                CopyFolder(folder, copy)
            Next
            Return copy.FullName
        End Function

        ''' <summary>
        ''' A folder of an ArcInfo workspace (coverage or grid): the folder and the workspace's info
        ''' folder that holds its tables.
        ''' </summary>
        Friend Shared Function CopyArcInfoFolder(ByVal directory As DirectoryInfo, ByVal destination As DirectoryInfo) As String
            Dim copy As String = CopyFolder(directory, destination)
            Dim info As New DirectoryInfo(System.IO.Path.Combine(directory.Parent.FullName, "info"))
            If info.Exists Then CopyFolder(info, destination)
            Return copy
        End Function
    End Class

    ''' <summary>
    ''' Copies a map document into a destination folder.
    ''' </summary>
    Public Class MXDFile

        Private ReadOnly Destination As DirectoryInfo

        Public Sub New(ByVal destination As DirectoryInfo)
            Me.Destination = destination
        End Sub

        ''' <summary>
        ''' Copies the map document and the data of its layers; the copy points at the copied data.
        ''' </summary>
        Public Sub MXDFile(ByVal fileName As String, ByVal reference As IReference, ByRef outPath As String)
            Call New Global.Galrono.Compass.Map.ArcMap.LayerFile().RePathLayer(New FileInfo(fileName), Destination, outPath)
        End Sub
    End Class

    ''' <summary>
    ''' Copies a coverage into a destination folder.
    ''' </summary>
    Public Class Coverage

        Private ReadOnly Destination As DirectoryInfo

        Public Sub New(ByVal destination As DirectoryInfo)
            Me.Destination = destination
        End Sub

        ''' <summary>Copies the coverage folder and its workspace's info folder.</summary>
        Public Sub CopyCoverage(ByVal directory As DirectoryInfo, ByRef outPath As String)
            outPath = FileSystem.CopyArcInfoFolder(directory, Destination)
        End Sub
    End Class

    ''' <summary>
    ''' A geodatabase dataset to be copied into a destination folder.
    ''' </summary>
    Public Interface IGeodatabase
        Sub CopyFeatureClass()
        Sub CopyFeatureDataset()
        Sub CopyRasterCatalog()
        Sub CopyRasterDataset()
        ReadOnly Property TargetPath() As String
    End Interface

    ''' <summary>
    ''' Copies a dataset of a file geodatabase (or of an opened workspace).
    ''' </summary>
    Public Class FileGeodatabase
        Implements IGeodatabase

        Private ReadOnly SourceDirectory As DirectoryInfo
        Private ReadOnly SourceWorkspace As IWorkspace
        Private ReadOnly DatasetName As String
        Private ReadOnly Destination As DirectoryInfo

        Public Sub New(ByVal source As DirectoryInfo, ByVal datasetName As String, ByVal destination As DirectoryInfo)
            SourceDirectory = source
            Me.DatasetName = datasetName
            Me.Destination = destination
        End Sub

        Public Sub New(ByVal workspace As IWorkspace, ByVal datasetName As String, ByVal destination As DirectoryInfo)
            SourceWorkspace = workspace
            Me.DatasetName = datasetName
            Me.Destination = destination
        End Sub

        Private Target As String

        Public Sub CopyFeatureClass() Implements IGeodatabase.CopyFeatureClass
            Copy(esriDatasetType.esriDTFeatureClass)
        End Sub

        Public Sub CopyFeatureDataset() Implements IGeodatabase.CopyFeatureDataset
            Copy(esriDatasetType.esriDTFeatureDataset)
        End Sub

        Public Sub CopyRasterCatalog() Implements IGeodatabase.CopyRasterCatalog
            Copy(esriDatasetType.esriDTRasterCatalog)
        End Sub

        Public Sub CopyRasterDataset() Implements IGeodatabase.CopyRasterDataset
            Copy(esriDatasetType.esriDTRasterDataset)
        End Sub

        ''' <summary>The file geodatabase in the destination that holds the copy.</summary>
        Public ReadOnly Property TargetPath() As String Implements IGeodatabase.TargetPath
            Get
                Return Target
            End Get
        End Property

        ''' <summary>
        ''' Copies the dataset into the file geodatabase of the destination named like the source
        ''' geodatabase (an ArcSDE database: its DATABASE), made when it is not there yet.
        ''' </summary>
        Private Sub Copy(ByVal type As esriDatasetType)
            Dim source As IWorkspace = SourceWorkspace
            If source Is Nothing Then source = Geodatabases.Opened(New Workspace.FileWorkspace().GetWorkspace(SourceDirectory.FullName), SourceDirectory.FullName)
            Dim name As String = System.IO.Path.GetFileNameWithoutExtension(source.PathName)
            If String.IsNullOrEmpty(name) Then name = CStr(CType(CType(source, IDataset).FullName, IWorkspaceName).ConnectionProperties.GetProperty("DATABASE"))

            Dim factory As New FileGDBWorkspaceFactoryClass
            Target = System.IO.Path.Combine(Destination.FullName, name & ".gdb")
            If Not Directory.Exists(Target) Then factory.Create(Destination.FullName, name, Nothing, 0)
            Geodatabases.CopyDataset(source, DatasetName, type, factory.OpenFromFile(Target, 0))
        End Sub
    End Class

    ''' <summary>
    ''' Finding a dataset of a geodatabase and copying it into another.
    ''' </summary>
    Friend Module Geodatabases

        Function Opened(ByVal workspace As IWorkspace, ByVal path As String) As IWorkspace
            If workspace Is Nothing Then Throw New IOException("No geodatabase can be opened at " & path)
            Return workspace
        End Function

        Sub CopyDataset(ByVal source As IWorkspace, ByVal name As String, ByVal type As esriDatasetType, ByVal target As IWorkspace)
            Dim dataset As IDataset = Nothing
            If type = esriDatasetType.esriDTFeatureClass Then
                dataset = CType(CType(source, IFeatureWorkspace).OpenFeatureClass(name), IDataset)
            Else
                Dim datasets As IEnumDataset = source.Datasets(type)
                Do
                    dataset = datasets.Next()
                Loop Until dataset Is Nothing OrElse String.Equals(dataset.BrowseName, name, StringComparison.OrdinalIgnoreCase)
                If dataset Is Nothing Then Throw New IOException("No dataset " & name & " in " & source.PathName)
            End If
            dataset.Copy(dataset.BrowseName, target)
        End Sub
    End Module

    ''' <summary>
    ''' Copies a dataset of a personal geodatabase.
    ''' </summary>
    Public Class PersonalGeodatabase
        Implements IGeodatabase

        Private ReadOnly SourceFile As String
        Private ReadOnly Destination As DirectoryInfo
        Private ReadOnly DatasetName As String

        Public Sub New(ByVal source As String, ByVal destination As DirectoryInfo, ByVal datasetName As String)
            SourceFile = source
            Me.Destination = destination
            Me.DatasetName = datasetName
        End Sub

        Public Sub CopyFeatureClass() Implements IGeodatabase.CopyFeatureClass
            Copy(esriDatasetType.esriDTFeatureClass)
        End Sub

        Public Sub CopyFeatureDataset() Implements IGeodatabase.CopyFeatureDataset
            Copy(esriDatasetType.esriDTFeatureDataset)
        End Sub

        Public Sub CopyRasterCatalog() Implements IGeodatabase.CopyRasterCatalog
            Copy(esriDatasetType.esriDTRasterCatalog)
        End Sub

        Public Sub CopyRasterDataset() Implements IGeodatabase.CopyRasterDataset
            Copy(esriDatasetType.esriDTRasterDataset)
        End Sub

        ''' <summary>The personal geodatabase (.mdb) in the destination that holds the copy.</summary>
        Public ReadOnly Property TargetPath() As String Implements IGeodatabase.TargetPath
            Get
                Return System.IO.Path.Combine(Destination.FullName, System.IO.Path.GetFileName(SourceFile))
            End Get
        End Property

        ''' <summary>
        ''' Copies the dataset into the personal geodatabase of the destination named like the
        ''' source, made when it is not there yet.
        ''' </summary>
        Private Sub Copy(ByVal type As esriDatasetType)
            Dim source As IWorkspace = Geodatabases.Opened(New Workspace.PersonalWorkspace().GetWorkspace(SourceFile), SourceFile)
            Dim factory As New AccessWorkspaceFactoryClass
            If Not File.Exists(TargetPath) Then factory.Create(Destination.FullName, System.IO.Path.GetFileName(SourceFile), Nothing, 0)
            Geodatabases.CopyDataset(source, DatasetName, type, factory.OpenFromFile(TargetPath, 0))
        End Sub
    End Class
End Namespace
