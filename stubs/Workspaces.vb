' Stand-in for ArcObjects (ArcGIS Engine) workspaces: workspace factories, workspaces, dataset names
' and datasets. It is not the engine. No served package reads geodatabases, ArcSDE, coverages, TINs,
' grids, RPF, VPF, CAD or SDC: each is recognised by its files in the plainest layout that README names
' (a file geodatabase: a <db>.gdb folder of shapefiles; the ArcSDE server: the folder ARCSDE_STANDIN_ROOT).
Imports System.IO
Imports System.IO.Compression
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Class WorkspaceNameClass
        Implements IWorkspaceName, IName

        Public Sub New(category As String, pathName As String, Optional connectionProperties As IPropertySet = Nothing)
            Me.Category = category
            Me.PathName = pathName
            Me.ConnectionProperties = If(connectionProperties, New PropertySetClass)
        End Sub

        Public ReadOnly Property Category As String Implements IWorkspaceName.Category
        Public ReadOnly Property PathName As String Implements IWorkspaceName.PathName
        Public ReadOnly Property ConnectionProperties As IPropertySet Implements IWorkspaceName.ConnectionProperties
    End Class

    ''' <summary>
    ''' The name of a dataset: its name, type, the file or folder holding it (Path) and its workspace.
    ''' </summary>
    Public Class DatasetNameClass
        Implements IDatasetName, IName

        Public Sub New(name As String, type As esriDatasetType, path As String, workspace As FolderWorkspace, Optional workspaceName As IWorkspaceName = Nothing)
            Me.Name = name
            Me.Type = type
            Me.Path = path
            Me.Workspace = workspace
            Me.WorkspaceName = If(workspaceName, workspace.WorkspaceName)
        End Sub

        Public ReadOnly Property Name As String Implements IDatasetName.Name
        Public ReadOnly Property Type As esriDatasetType Implements IDatasetName.Type
        Public ReadOnly Property WorkspaceName As IWorkspaceName Implements IDatasetName.WorkspaceName
        Public ReadOnly Property Path As String
        Public ReadOnly Property Workspace As FolderWorkspace

        ''' <summary>The dataset this name stands for.</summary>
        Public Overridable Function Open() As IDataset
            Return New DatasetClass(Me)
        End Function
    End Class

    Public Class FeatureClassNameClass
        Inherits DatasetNameClass
        Implements IFeatureClassName

        Public Sub New(name As String, path As String, workspace As FolderWorkspace)
            MyBase.New(name, esriDatasetType.esriDTFeatureClass, path, workspace)
        End Sub

        Public ReadOnly Property FeatureType As esriFeatureType Implements IFeatureClassName.FeatureType
            Get
                Return esriFeatureType.esriFTSimple
            End Get
        End Property

        ''' <summary>From the shapefile's header; unknown (null) for other files.</summary>
        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClassName.ShapeType
            Get
                If TypeOf Open() Is ShapefileFeatureClass Then Return CType(Open(), ShapefileFeatureClass).ShapeType
                Return esriGeometryType.esriGeometryNull
            End Get
        End Property

        Public Overrides Function Open() As IDataset
            If Path.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then Return New DatasetFeatureClass(Me)
            Return MyBase.Open()
        End Function
    End Class

    Public Class FeatureDatasetNameClass
        Inherits DatasetNameClass
        Implements IFeatureDatasetName

        Public Sub New(name As String, path As String, workspace As FolderWorkspace)
            MyBase.New(name, esriDatasetType.esriDTFeatureDataset, path, workspace)
        End Sub

        Public ReadOnly Property Children As New List(Of DatasetNameClass)

        Public ReadOnly Property FeatureClassNames As IEnumDatasetName Implements IFeatureDatasetName.FeatureClassNames
            Get
                Return New EnumDatasetNameClass(Children)
            End Get
        End Property
    End Class

    ''' <summary>An ArcInfo coverage: a feature dataset of its folder.</summary>
    Public Class CoverageNameClass
        Inherits FeatureDatasetNameClass
        Implements ICoverageName

        Public Sub New(name As String, path As String, workspace As FolderWorkspace)
            MyBase.New(name, path, workspace)
        End Sub

        Public ReadOnly Property CoverageType As esriCoverageType Implements ICoverageName.CoverageType
            Get
                Return esriCoverageType.esriArcInfoCoverage
            End Get
        End Property
    End Class

    Public Class RasterDatasetNameClass
        Inherits DatasetNameClass
        Implements IRasterDatasetName

        Public Sub New(name As String, path As String, format As String, workspace As FolderWorkspace)
            MyBase.New(name, esriDatasetType.esriDTRasterDataset, path, workspace)
            Me.Format = format
        End Sub

        ''' <summary>GRID, RPF, or a raster file's extension upper-cased (TIF).</summary>
        Public ReadOnly Property Format As String

        Public Overrides Function Open() As IDataset
            Return New RasterDatasetClass(Me)
        End Function
    End Class

    Public Class DatasetClass
        Implements IDataset

        Public Sub New(name As DatasetNameClass)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As DatasetNameClass

        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name.Name
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property Type As esriDatasetType Implements IDataset.Type
            Get
                Return Name.Type
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Name.Workspace
            End Get
        End Property
    End Class

    Public Class RasterDatasetClass
        Inherits DatasetClass
        Implements IRasterDataset

        Public Sub New(name As RasterDatasetNameClass)
            MyBase.New(name)
        End Sub

        Public ReadOnly Property Format As String Implements IRasterDataset.Format
            Get
                Return CType(Name, RasterDatasetNameClass).Format
            End Get
        End Property

        ''' <summary>The stand-in decodes no raster compression.</summary>
        Public ReadOnly Property CompressionType As String Implements IRasterDataset.CompressionType
            Get
                Return "None"
            End Get
        End Property
    End Class

    ''' <summary>A feature class held in a shapefile, as a dataset of its workspace.</summary>
    Public Class DatasetFeatureClass
        Inherits ShapefileFeatureClass
        Implements IDataset

        Public Sub New(name As FeatureClassNameClass)
            MyBase.New(name.Path)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As FeatureClassNameClass

        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name.Name
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property Type As esriDatasetType Implements IDataset.Type
            Get
                Return esriDatasetType.esriDTFeatureClass
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Name.Workspace
            End Get
        End Property
    End Class

    ' Enumerates dataset names (IEnumDatasetName) or datasets (IEnumDataset).
    Public Class EnumDatasetNameClass
        Implements IEnumDatasetName, IEnumDataset

        Private ReadOnly Items As List(Of Object)
        Private Position As Integer

        Public Sub New(items As IEnumerable)
            Me.Items = items.Cast(Of Object)().ToList()
        End Sub

        Public Function [Next]() As IDatasetName Implements IEnumDatasetName.Next
            Return NextItem()
        End Function

        Public Function NextDataset() As IDataset Implements IEnumDataset.Next
            Return NextItem()
        End Function

        Private Function NextItem() As Object
            If Position >= Items.Count Then Return Nothing
            Position += 1
            Return Items(Position - 1)
        End Function

        Public Sub Reset() Implements IEnumDatasetName.Reset, IEnumDataset.Reset
            Position = 0
        End Sub
    End Class

    ''' <summary>
    ''' A workspace of one category, whose datasets are found by the files in Folder: PathName itself,
    ''' a personal geodatabase's extracted copy, or an ArcSDE database's folder.
    ''' </summary>
    Public Class FolderWorkspace
        Implements IWorkspace, IWorkspace2, IFeatureWorkspace, IDataset

        Private Shared ReadOnly RasterFiles As String() = {".tif", ".tiff", ".img", ".jpg", ".png", ".bmp"}
        Private Shared ReadOnly CadFiles As String() = {".dwg", ".dxf", ".dgn"}

        Public Sub New(category As String, pathName As String, folder As String, type As esriWorkspaceType, Optional connectionProperties As IPropertySet = Nothing)
            Me.PathName = pathName
            Me.Folder = folder
            Me.Type = type
            WorkspaceName = New WorkspaceNameClass(category, pathName, connectionProperties)
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
        Public ReadOnly Property Type As esriWorkspaceType Implements IWorkspace.Type
        Public ReadOnly Property Folder As String
        Public ReadOnly Property WorkspaceName As WorkspaceNameClass

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return WorkspaceName
            End Get
        End Property

        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return IO.Path.GetFileName(PathName)
            End Get
        End Property

        Public ReadOnly Property DatasetType As esriDatasetType Implements IDataset.Type
            Get
                Return esriDatasetType.esriDTContainer
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property DatasetNames(datasetType As esriDatasetType) As IEnumDatasetName Implements IWorkspace.DatasetNames
            Get
                Return New EnumDatasetNameClass(Names(datasetType))
            End Get
        End Property

        Public ReadOnly Property Datasets(datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                Return New EnumDatasetNameClass(Names(datasetType).Select(Function(n) n.Open()))
            End Get
        End Property

        ''' <summary>A feature class by its name (a shapefile's without .shp), also inside feature datasets.</summary>
        Public Function OpenFeatureClass(name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            If name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then name = IO.Path.GetFileNameWithoutExtension(name)
            Dim found = Find(name, esriDatasetType.esriDTFeatureClass)
            ' A missing name throws ArgumentException here, where ArcObjects raises a
            ' COMException.
            If found Is Nothing Then Throw New ArgumentException("No feature class " & name & " in " & PathName)
            Return CType(found.Open(), IFeatureClass)
        End Function

        Public ReadOnly Property NameExists(datasetType As esriDatasetType, name As String) As Boolean Implements IWorkspace2.NameExists
            Get
                Return Find(name, datasetType) IsNot Nothing
            End Get
        End Property

        ''' <summary>A dataset of the workspace, also inside its feature datasets, by name (any case) and type.</summary>
        Public Function Find(name As String, datasetType As esriDatasetType) As DatasetNameClass
            For Each n In Names(esriDatasetType.esriDTAny)
                Dim candidates As New List(Of DatasetNameClass) From {n}
                If TypeOf n Is FeatureDatasetNameClass Then candidates.AddRange(CType(n, FeatureDatasetNameClass).Children)
                For Each c In candidates
                    If c.Type = datasetType AndAlso c.Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>The datasets at the top of the workspace, of one type or all (esriDTAny).</summary>
        Public Function Names(datasetType As esriDatasetType) As List(Of DatasetNameClass)
            Return ListNames().Where(Function(n) datasetType = esriDatasetType.esriDTAny OrElse n.Type = datasetType).ToList()
        End Function

        Private Function ListNames() As List(Of DatasetNameClass)
            Dim list As New List(Of DatasetNameClass)
            Dim dir As New DirectoryInfo(Folder)
            Select Case WorkspaceName.Category
                Case "Shapefiles"
                    AddShapefiles(dir, list)
                Case "CAD Workspace"
                    For Each f In dir.GetFiles().Where(Function(x) CadFiles.Contains(x.Extension.ToLowerInvariant()))
                        list.Add(New DatasetNameClass(f.Name, esriDatasetType.esriDTCadDrawing, f.FullName, Me))
                        ' The feature dataset is left with no feature classes, where ArcObjects
                        ' lists the drawing's point, polyline, polygon and annotation feature
                        ' classes inside it.
                        list.Add(New FeatureDatasetNameClass(f.Name, f.FullName, Me))
                    Next
                Case "SDC Data"
                    For Each f In dir.GetFiles("*.sdc")
                        Dim sdc As New FeatureDatasetNameClass(f.Name, f.FullName, Me)
                        sdc.Children.Add(New FeatureClassNameClass(IO.Path.GetFileNameWithoutExtension(f.Name), f.FullName, Me))
                        list.Add(sdc)
                    Next
                Case "ArcInfo Workspace"
                    For Each d In dir.GetDirectories().Where(Function(x) Not x.Name.Equals("info", StringComparison.OrdinalIgnoreCase) AndAlso x.GetFiles("*.adf").Any() AndAlso Not Holds(x, "tdenv.adf") AndAlso Not Holds(x, "hdr.adf"))
                        ' The coverage gets no children, so its FeatureClassNames is empty, where
                        ' ArcObjects lists the coverage's feature classes such as arc, label and
                        ' polygon.
                        list.Add(New CoverageNameClass(d.Name, d.FullName, Me))
                    Next
                Case "TIN Data"
                    ' A TIN folder itself is a TIN of its parent folder.
                    If Holds(dir, "tdenv.adf") AndAlso dir.Parent IsNot Nothing Then
                        list.Add(New DatasetNameClass(dir.Name, esriDatasetType.esriDTTin, dir.FullName, Me, New WorkspaceNameClass(WorkspaceName.Category, dir.Parent.FullName)))
                    End If
                    For Each d In dir.GetDirectories().Where(Function(x) Holds(x, "tdenv.adf"))
                        list.Add(New DatasetNameClass(d.Name, esriDatasetType.esriDTTin, d.FullName, Me))
                    Next
                Case "Raster Data"
                    For Each f In dir.GetFiles().Where(Function(x) RasterFiles.Contains(x.Extension.ToLowerInvariant()) OrElse x.Extension.Equals(".toc", StringComparison.OrdinalIgnoreCase))
                        Dim format As String = If(f.Extension.Equals(".toc", StringComparison.OrdinalIgnoreCase), "RPF", f.Extension.TrimStart("."c).ToUpperInvariant())
                        list.Add(New RasterDatasetNameClass(f.Name, f.FullName, format, Me))
                    Next
                    For Each d In dir.GetDirectories().Where(Function(x) Holds(x, "hdr.adf"))
                        list.Add(New RasterDatasetNameClass(d.Name, d.FullName, "GRID", Me))
                    Next
                Case "VPF Data"
                    For Each d In dir.GetDirectories()
                        list.Add(New FeatureDatasetNameClass(d.Name, d.FullName, Me))
                    Next
                Case Else ' a geodatabase
                    AddShapefiles(dir, list)
                    For Each f In dir.GetFiles().Where(Function(x) RasterFiles.Contains(x.Extension.ToLowerInvariant()))
                        list.Add(New RasterDatasetNameClass(IO.Path.GetFileNameWithoutExtension(f.Name), f.FullName, f.Extension.TrimStart("."c).ToUpperInvariant(), Me))
                    Next
                    For Each d In dir.GetDirectories()
                        If d.Extension.Equals(".rastercatalog", StringComparison.OrdinalIgnoreCase) Then
                            list.Add(New DatasetNameClass(IO.Path.GetFileNameWithoutExtension(d.Name), esriDatasetType.esriDTRasterCatalog, d.FullName, Me))
                        Else
                            Dim fds As New FeatureDatasetNameClass(d.Name, d.FullName, Me)
                            AddShapefiles(d, fds.Children)
                            list.Add(fds)
                        End If
                    Next
            End Select
            Return list
        End Function

        Private Sub AddShapefiles(dir As DirectoryInfo, list As List(Of DatasetNameClass))
            For Each f In dir.GetFiles("*.shp")
                list.Add(New FeatureClassNameClass(IO.Path.GetFileNameWithoutExtension(f.Name), f.FullName, Me))
            Next
        End Sub

        Private Shared Function Holds(dir As DirectoryInfo, fileName As String) As Boolean
            Return dir.GetFiles().Any(Function(f) f.Name.Equals(fileName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>Opens a folder as a workspace of one category.</summary>
    Public MustInherit Class FolderWorkspaceFactory
        Implements IWorkspaceFactory

        Private ReadOnly Category As String

        Protected Sub New(category As String)
            Me.Category = category
        End Sub

        Public Overridable Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not Directory.Exists(fileName) Then Throw New DirectoryNotFoundException("No folder at " & fileName)
            Dim folder As String = Path.GetFullPath(fileName)
            ' Each call builds a new FolderWorkspace, also for a folder already open, and this
            ' holds for every factory that inherits this method; ArcObjects workspace factories
            ' hand back the same workspace object for a connection that is already open.
            Return New FolderWorkspace(Category, folder, folder, esriWorkspaceType.esriFileSystemWorkspace)
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class CadWorkspaceFactoryClass
        Inherits FolderWorkspaceFactory
        Public Sub New()
            MyBase.New("CAD Workspace")
        End Sub
    End Class

    Public Class SDCWorkspaceFactoryClass
        Inherits FolderWorkspaceFactory
        Public Sub New()
            MyBase.New("SDC Data")
        End Sub
    End Class

    Public Class ArcInfoWorkspaceFactoryClass
        Inherits FolderWorkspaceFactory
        Public Sub New()
            MyBase.New("ArcInfo Workspace")
        End Sub
    End Class

    Public Class TinWorkspaceFactoryClass
        Inherits FolderWorkspaceFactory
        Public Sub New()
            MyBase.New("TIN Data")
        End Sub
    End Class

    Public Class VpfWorkspaceFactoryClass
        Inherits FolderWorkspaceFactory
        Public Sub New()
            MyBase.New("VPF Data")
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesRaster

    Public Class RasterWorkspaceFactoryClass
        Inherits FolderWorkspaceFactory
        Public Sub New()
            MyBase.New("Raster Data")
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB

    ''' <summary>File geodatabases: folders named *.gdb.</summary>
    Public Class FileGDBWorkspaceFactoryClass
        Implements IWorkspaceFactory

        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not Directory.Exists(fileName) OrElse Not fileName.TrimEnd("/"c, "\"c).EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) Then
                Throw New DirectoryNotFoundException("No file geodatabase at " & fileName)
            End If
            Dim folder As String = Path.GetFullPath(fileName)
            Return New FolderWorkspace("File Geodatabase", folder, folder, esriWorkspaceType.esriLocalDatabaseWorkspace)
        End Function
    End Class

    ''' <summary>Personal geodatabases: .mdb files, ZIP archives extracted to a temporary folder when opened.</summary>
    Public Class AccessWorkspaceFactoryClass
        Implements IWorkspaceFactory

        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Dim file As String = Path.GetFullPath(fileName)
            ' Each call extracts into a new folder, so two opens of one .mdb work on separate
            ' copies; ArcObjects opens the .mdb file in place.
            Dim folder As String = Path.Combine(Path.GetTempPath(), "pgdb-standin", Guid.NewGuid().ToString("N"))
            ' A file that is no ZIP archive throws InvalidDataException here.
            ZipFile.ExtractToDirectory(file, folder)
            Return New FolderWorkspace("Personal Geodatabase", file, folder, esriWorkspaceType.esriLocalDatabaseWorkspace)
        End Function
    End Class

    ''' <summary>ArcSDE connections to the stand-in server folder (ARCSDE_STANDIN_ROOT).</summary>
    Public Class SdeWorkspaceFactoryClass
        Implements IWorkspaceFactory

        ''' <summary>The folder standing for the ArcSDE server.</summary>
        Public Shared ReadOnly Property ServerRoot As String
            Get
                Dim root As String = Environment.GetEnvironmentVariable("ARCSDE_STANDIN_ROOT")
                If String.IsNullOrEmpty(root) Then root = Path.Combine(Path.GetTempPath(), "arcsde")
                Return root
            End Get
        End Property

        ''' <summary>Opens the connection a .sde file (KEY=VALUE lines) describes.</summary>
        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Dim properties As IPropertySet = New PropertySetClass
            For Each line In File.ReadAllLines(fileName)
                Dim equals As Integer = line.IndexOf("="c)
                If equals > 0 Then properties.SetProperty(line.Substring(0, equals).Trim(), line.Substring(equals + 1).Trim())
            Next
            Return Open(properties, hWnd, Path.GetFullPath(fileName))
        End Function

        Public Function Open(connectionProperties As IPropertySet, hWnd As Integer, Optional pathName As String = "") As IWorkspace
            ' Only DATABASE picks the folder; SERVER, INSTANCE, USER, PASSWORD and VERSION are
            ' carried in the workspace name but never used, where ArcObjects connects to the
            ' server with them.
            Dim database As String = CStr(connectionProperties.GetProperty("DATABASE"))
            Dim folder As String = Path.Combine(ServerRoot, database & ".gdb")
            If String.IsNullOrEmpty(database) OrElse Not Directory.Exists(folder) Then
                Throw New IOException("The ArcSDE server has no database " & database)
            End If
            Return New FolderWorkspace("Spatial Database Connection", pathName, folder, esriWorkspaceType.esriRemoteDatabaseWorkspace, connectionProperties)
        End Function
    End Class

End Namespace
