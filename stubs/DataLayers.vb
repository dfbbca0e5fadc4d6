' Stand-in for ArcObjects (ArcGIS Engine): layers made from data on disk, as the layer factory,
' the map control's map documents and dataset names need them. No served package reads these
' formats, so data is recognised by its files in the plainest form (README): shapefiles, rasters
' (Rasters.vb), CAD drawings (.dwg, .dxf, .dgn), SDC files (.sdc), TIN folders (tdenv.adf), grid
' folders (hdr.adf), RPF tables of contents (.toc), VPF folders (dht) whose coverages are
' subfolders, coverage folders (.adf files; an info folder is none), file geodatabase folders
' (.gdb: shapefiles, feature dataset subfolders, raster files, .rastercatalog subfolders), and layer
' files and map documents (UTF-8 text, one data-source path a line, relative to the document's
' folder). It is not the engine.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    ''' <summary>
    ''' A layer holding other layers (a coverage, a feature dataset, a raster catalog).
    ''' </summary>
    Public Class GroupLayer
        Implements IGroupLayer, ICompositeLayer, IGeoDataset

        Public ReadOnly Property Layers As New List(Of ILayer)
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible

        Public ReadOnly Property Count As Integer Implements ICompositeLayer.Count
            Get
                Return Layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements ICompositeLayer.Layer
            Get
                Return Layers(index)
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim box As New Envelope With {.SpatialReference = SpatialReference}
                For Each item As IGeoDataset In Layers.OfType(Of IGeoDataset)()
                    box.Union(item.Extent)
                Next
                Return box
            End Get
        End Property

        ' The first member's system.
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Dim first As IGeoDataset = Layers.OfType(Of IGeoDataset)().FirstOrDefault()
                If first Is Nothing Then Return New UnknownCoordinateSystemClass
                Return first.SpatialReference
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A layer over a file or folder the stand-in recognises but does not draw (a TIN, a CAD drawing,
    ''' SDC data).
    ''' </summary>
    Public MustInherit Class DataPathLayer
        Implements ILayer

        Protected Sub New(path As String)
            Me.Path = IO.Path.GetFullPath(path)
            Name = IO.Path.GetFileName(Me.Path.TrimEnd(IO.Path.DirectorySeparatorChar))
        End Sub

        Public ReadOnly Property Path As String
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible
    End Class

    Public Class TinLayer
        Inherits DataPathLayer

        Public Sub New(folder As String)
            MyBase.New(folder)
        End Sub
    End Class

    Public Class CadLayer
        Inherits DataPathLayer

        Public Sub New(file As String)
            MyBase.New(file)
        End Sub
    End Class

    Public Class SdcLayer
        Inherits DataPathLayer

        Public Sub New(file As String)
            MyBase.New(file)
        End Sub
    End Class

    Public Class EnumLayer
        Implements IEnumLayer

        Private ReadOnly Items As List(Of ILayer)
        Private Position As Integer

        Public Sub New(items As IEnumerable(Of ILayer))
            Me.Items = New List(Of ILayer)(items)
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If Position >= Items.Count Then Return Nothing
            Position += 1
            Return Items(Position - 1)
        End Function

        Public Sub Reset() Implements IEnumLayer.Reset
            Position = 0
        End Sub
    End Class

    ''' <summary>
    ''' Makes the layers of a path or a name.
    ''' </summary>
    Public Module DataLayers

        Private ReadOnly RasterExtensions As String() = {".tif", ".img", ".jpg", ".png", ".bmp"}
        Private ReadOnly CadExtensions As String() = {".dwg", ".dxf", ".dgn"}

        Public Function FromName(name As IName) As List(Of ILayer)
            If TypeOf name Is IFileName Then Return FromPath(CType(name, IFileName).Path)
            If TypeOf name Is DatasetNameClass Then Return FromDatasetName(CType(name, DatasetNameClass))
            Throw New ArgumentException("No layer can be made from this name.")
        End Function

        ''' <summary>
        ''' The layers of a data file, a layer file or map document (its lines' layers, in order),
        ''' a dataset folder, or a plain folder or file geodatabase (the layers of what it holds).
        ''' </summary>
        Public Function FromPath(path As String) As List(Of ILayer)
            Dim layers As New List(Of ILayer)
            If IO.Directory.Exists(path) Then
                layers.AddRange(FromFolder(New IO.DirectoryInfo(path)))
                Return layers
            End If
            If Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("No data at " & path, path)
            Dim extension As String = IO.Path.GetExtension(path).ToLowerInvariant()
            If extension = ".shp" Then
                layers.Add(New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(path)})
            ElseIf extension = ".lyr" OrElse extension = ".mxd" Then
                Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
                For Each line As String In IO.File.ReadAllLines(path, Text.Encoding.UTF8)
                    If line.Trim().Length > 0 Then layers.AddRange(FromPath(IO.Path.Combine(folder, line.Trim())))
                Next
            ElseIf extension = ".toc" Then
                layers.Add(New RasterLayer(path, "RPF"))
            ElseIf RasterExtensions.Contains(extension) Then
                layers.Add(New RasterLayer(path, extension.Substring(1).ToUpperInvariant()))
            ElseIf CadExtensions.Contains(extension) Then
                layers.Add(New CadLayer(path))
            ElseIf extension = ".sdc" Then
                layers.Add(New SdcLayer(path))
            Else
                Throw New ArgumentException("No layer can be made from " & path)
            End If
            Return layers
        End Function

        Private Function FromFolder(folder As IO.DirectoryInfo) As IEnumerable(Of ILayer)
            If Holds(folder, "tdenv.adf") Then Return {New TinLayer(folder.FullName)}
            If Holds(folder, "hdr.adf") Then Return {New RasterLayer(folder.FullName, "GRID")}
            Dim tocs = folder.GetFiles("*.toc")
            If tocs.Length > 0 Then Return tocs.Select(Function(toc) CType(New RasterLayer(toc.FullName, "RPF"), ILayer))
            If Holds(folder, "dht") Then Return folder.GetDirectories().OrderBy(Function(d) d.Name).Select(Function(d) Group(d))
            If IsGroup(folder) Then Return {Group(folder)}
            ' A plain folder or a file geodatabase.
            Dim layers As New List(Of ILayer)(Members(folder))
            For Each child In folder.GetDirectories().OrderBy(Function(d) d.Name)
                If folder.Extension.ToLowerInvariant() = ".gdb" OrElse IsDataset(child) Then layers.AddRange(FromFolder(child))
            Next
            Return layers
        End Function

        ' A coverage, a VPF coverage, a feature dataset or a raster catalog: one group layer.
        Private Function IsGroup(folder As IO.DirectoryInfo) As Boolean
            Return folder.Extension.ToLowerInvariant() = ".rastercatalog" OrElse
                folder.Parent IsNot Nothing AndAlso (folder.Parent.Extension.ToLowerInvariant() = ".gdb" OrElse Holds(folder.Parent, "dht")) OrElse
                Not folder.Name.Equals("info", StringComparison.OrdinalIgnoreCase) AndAlso folder.GetFiles("*.adf").Length > 0
        End Function

        Private Function IsDataset(folder As IO.DirectoryInfo) As Boolean
            Return IsGroup(folder) OrElse Holds(folder, "dht") OrElse folder.GetFiles("*.toc").Length > 0
        End Function

        Private Function Group(folder As IO.DirectoryInfo) As ILayer
            Dim result As New GroupLayer With {.Name = IO.Path.GetFileNameWithoutExtension(folder.Name)}
            result.Layers.AddRange(Members(folder))
            Return result
        End Function

        ' The layers of the shapefiles, rasters and CAD drawings in a folder, by name.
        Private Function Members(folder As IO.DirectoryInfo) As IEnumerable(Of ILayer)
            Return folder.GetFiles().OrderBy(Function(f) f.Name).
                Where(Function(f) f.Extension.ToLowerInvariant() = ".shp" OrElse RasterExtensions.Contains(f.Extension.ToLowerInvariant()) OrElse CadExtensions.Contains(f.Extension.ToLowerInvariant())).
                SelectMany(Function(f) FromPath(f.FullName))
        End Function

        Private Function Holds(folder As IO.DirectoryInfo, fileName As String) As Boolean
            Return IO.File.Exists(IO.Path.Combine(folder.FullName, fileName))
        End Function

        ''' <summary>
        ''' The layers of a dataset name (Workspaces.vb), named for it: a feature dataset or raster
        ''' catalog gives one group layer. A name made from a workspace name alone is looked up in
        ''' that workspace, opened again.
        ''' </summary>
        Public Function FromDatasetName(name As DatasetNameClass) As List(Of ILayer)
            If name.Path Is Nothing Then
                Dim found As DatasetNameClass = OpenWorkspace(name.WorkspaceName).Find(name.Name, name.Type)
                If found Is Nothing Then Throw New ArgumentException("No dataset " & name.Name & " in " & name.WorkspaceName.PathName)
                Return FromDatasetName(found)
            End If
            If name.Type <> esriDatasetType.esriDTFeatureDataset AndAlso name.Type <> esriDatasetType.esriDTRasterCatalog Then
                Dim layers As List(Of ILayer) = FromPath(name.Path)
                If layers.Count = 1 Then layers(0).Name = name.Name
                Return layers
            End If
            Dim result As New GroupLayer With {.Name = name.Name}
            If IO.Directory.Exists(name.Path) Then result.Layers.AddRange(Members(New IO.DirectoryInfo(name.Path))) Else result.Layers.AddRange(FromPath(name.Path))
            Return New List(Of ILayer) From {result}
        End Function

        Private Function OpenWorkspace(name As IWorkspaceName) As FolderWorkspace
            Select Case name.Category
                Case "File Geodatabase"
                    Return CType(New DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(name.PathName, 0), FolderWorkspace)
                Case "Personal Geodatabase"
                    Return CType(New DataSourcesGDB.AccessWorkspaceFactoryClass().OpenFromFile(name.PathName, 0), FolderWorkspace)
                Case "Spatial Database Connection"
                    Return CType(New DataSourcesGDB.SdeWorkspaceFactoryClass().Open(name.ConnectionProperties, 0, name.PathName), FolderWorkspace)
            End Select
            Return New FolderWorkspace(name.Category, name.PathName, name.PathName, esriWorkspaceType.esriFileSystemWorkspace)
        End Function

    End Module

End Namespace
