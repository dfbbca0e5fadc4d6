' Defines the data-source types for ESRI data held in files and folders: shapefiles, coverages,
' SDC files, CAD datasets, TINs, VPF coverages, single files and folder rasters. The abstract
' FileSystem base stores the path made absolute and reports whether a file or folder exists there.
' Its shared DatasetPath lets constructors take either the dataset's own path or the folder that
' holds it. Each subclass fixes its FormatName text, and some keep an extra type or format value
' given at construction. Constructors taking a FileInfo or DirectoryInfo forward its full path to
' the string constructors, so every path is resolved the same way.
Imports System.IO
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Types

Namespace Global.Galrono.Compass.BusinessLayer.DataSources.FileSystem
    ''' <summary>
    ''' A data source held in a file or folder.
    ''' </summary>
    Public Interface IFileSystem
        ''' <summary>
        ''' The absolute path of the data, or the empty or Nothing value it was built with.
        ''' </summary>
        ReadOnly Property FullName As String
        ReadOnly Property Exists As Boolean
    End Interface

    <Serializable()> _
    Public MustInherit Class FileSystem
        Inherits DataSource
        Implements IFileSystem

        ''' <summary>
        ''' Set once in the constructor and never changed afterwards.
        ''' </summary>
        Private ReadOnly _fullName As String

        Protected Sub New(ByVal name As String, ByVal fullName As String)
            MyBase.New(name)
            ' Nothing and empty paths are kept as they are, since GetFullPath throws on them. Any
            ' other path is made absolute: a relative path resolves against the current directory,
            ' and '.' and '..' parts are resolved.
            _fullName = If(String.IsNullOrEmpty(fullName), fullName, System.IO.Path.GetFullPath(fullName))
        End Sub

        ''' <summary>The path of the file or folder that holds the data.</summary>
        Public ReadOnly Property FullName As String Implements IFileSystem.FullName
            Get
                Return _fullName
            End Get
        End Property

        Public ReadOnly Property Exists As Boolean Implements IFileSystem.Exists
            Get
                ' True for either a file or a folder at the path, since datasets here are one or
                ' the other; a Nothing or empty path gives False.
                Return File.Exists(_fullName) OrElse Directory.Exists(_fullName)
            End Get
        End Property

        ''' <summary>
        ''' The path of a dataset given either its own path or the path of the workspace folder that
        ''' holds it: a path that does not end in the dataset's name gets the name (with extension
        ''' when the name has none) appended.
        ''' </summary>
        Protected Shared Function DatasetPath(ByVal name As String, ByVal path As String, Optional ByVal extension As String = "") As String
            ' Trailing separators are trimmed first, so a folder path such as C:\data\cov\ still
            ' yields cov as its last part. path must not be Nothing.
            Dim last As String = System.IO.Path.GetFileName(path.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar))
            ' Matching ignores case and accepts the last part with or without its extension. Name
            ' roads matches both C:\data\roads and C:\data\roads.shp, which are returned
            ' unchanged, so a folder named like the dataset is taken as the dataset itself.
            If String.Equals(last, name, StringComparison.OrdinalIgnoreCase) OrElse _
               String.Equals(System.IO.Path.GetFileNameWithoutExtension(last), name, StringComparison.OrdinalIgnoreCase) Then
                Return path
            End If
            ' The extension is added only to a bare name. Name roads with folder C:\data and
            ' extension .shp gives C:\data\roads.shp; name roads.shp gives the same path without a
            ' second extension. With the default empty extension the name is appended as it is.
            If Not System.IO.Path.HasExtension(name) Then name &= extension
            Return System.IO.Path.Combine(path, name)
        End Function
    End Class
End Namespace

Namespace Global.Galrono.Compass.BusinessLayer.DataSources.FileSystem.Esri
    <Serializable()> _
    Public Class EsriShapeFile
        Inherits FileSystem

        ''' <summary>
        ''' Left at their default values by the two-argument constructor; only the longer
        ''' constructors set them.
        ''' </summary>
        Private ReadOnly _featureType As EsriFeatureType.FeatureTypes
        Private ReadOnly _geometryType As EsriGeometryType.GeometryTypes

        ''' <summary>A shapefile given by its path or by the folder that holds it.</summary>
        Public Sub New(ByVal name As String, ByVal path As String)
            ' A folder path gets the name plus .shp appended; a path already ending in the name,
            ' with or without .shp, is kept.
            MyBase.New(name, DatasetPath(name, path, ".shp"))
        End Sub

        Public Sub New(ByVal name As String, ByVal path As String, ByVal featureType As EsriFeatureType.FeatureTypes, ByVal geometryType As EsriGeometryType.GeometryTypes)
            Me.New(name, path)
            _featureType = featureType
            _geometryType = geometryType
        End Sub

        ''' <summary>
        ''' The file's name must match name, with or without extension; otherwise DatasetPath
        ''' appends name to the file's own path.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal file As FileInfo, ByVal featureType As EsriFeatureType.FeatureTypes, ByVal geometryType As EsriGeometryType.GeometryTypes)
            Me.New(name, file.FullName, featureType, geometryType)
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI Shapefile"
            End Get
        End Property

        Public ReadOnly Property FeatureType As EsriFeatureType.FeatureTypes
            Get
                Return _featureType
            End Get
        End Property

        Public ReadOnly Property GeometryType As EsriGeometryType.GeometryTypes
            Get
                Return _geometryType
            End Get
        End Property
    End Class

    ''' <summary>An ArcInfo coverage: a folder.</summary>
    <Serializable()> _
    Public Class EsriCoverage
        Inherits FileSystem

        ''' <summary>
        ''' Set only by the DirectoryInfo constructor; the string constructor leaves its default
        ''' value.
        ''' </summary>
        Private ReadOnly _coverageType As EsriCoverageType.CoverageTypes

        Public Sub New(ByVal name As String, ByVal path As String)
            ' No extension is added, since a coverage is a folder: folder C:\data and name roads
            ' give C:\data\roads.
            MyBase.New(name, DatasetPath(name, path))
        End Sub

        Public Sub New(ByVal name As String, ByVal directory As DirectoryInfo, ByVal coverageType As EsriCoverageType.CoverageTypes)
            Me.New(name, directory.FullName)
            _coverageType = coverageType
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI Coverage"
            End Get
        End Property

        Public ReadOnly Property CoverageType As EsriCoverageType.CoverageTypes
            Get
                Return _coverageType
            End Get
        End Property
    End Class

    ''' <summary>An SDC (smart data compression) file.</summary>
    <Serializable()> _
    Public Class EsriSDC
        Inherits FileSystem

        Public Sub New(ByVal name As String, ByVal path As String)
            ' A folder path gets the name plus .sdc appended.
            MyBase.New(name, DatasetPath(name, path, ".sdc"))
        End Sub

        Public Sub New(ByVal name As String, ByVal file As FileInfo)
            Me.New(name, file.FullName)
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI SDC Dataset"
            End Get
        End Property
    End Class

    ''' <summary>A CAD file read as a feature dataset.</summary>
    <Serializable()> _
    Public Class EsriCADDataset
        Inherits FileSystem

        Public Sub New(ByVal name As String, ByVal path As String)
            ' No extension is added: with a folder path the name is appended as given, so a name
            ' without its extension yields a path without one.
            MyBase.New(name, DatasetPath(name, path))
        End Sub

        Public Sub New(ByVal name As String, ByVal file As FileInfo)
            Me.New(name, file.FullName)
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI CAD Dataset"
            End Get
        End Property
    End Class

    ''' <summary>A TIN: a folder.</summary>
    <Serializable()> _
    Public Class EsriTin
        Inherits FileSystem

        Public Sub New(ByVal name As String, ByVal path As String)
            ' A TIN is a folder, so no extension is added.
            MyBase.New(name, DatasetPath(name, path))
        End Sub

        Public Sub New(ByVal name As String, ByVal directory As DirectoryInfo)
            Me.New(name, directory.FullName)
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI TIN Dataset"
            End Get
        End Property
    End Class

    ''' <summary>A VPF coverage: FullName is the VPF workspace folder and Name the coverage in it.</summary>
    <Serializable()> _
    Public Class EsriVPF
        Inherits FileSystem

        Public Sub New(ByVal name As String, ByVal path As String)
            ' The path is kept as given rather than passed through DatasetPath, so FullName stays
            ' the VPF workspace folder even when its last part equals the coverage name.
            MyBase.New(name, path)
        End Sub

        Public Sub New(ByVal name As String, ByVal directory As DirectoryInfo)
            Me.New(name, directory.FullName)
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI VPF Dataset"
            End Get
        End Property
    End Class

    ''' <summary>A single file: a CAD drawing, a layer file or a map document.</summary>
    <Serializable()> _
    Public Class EsriFile
        Inherits FileSystem

        Public Enum FileType
            CadDrawing
            LayerFile
            MapDocument
            ''' <summary>
            ''' Cad is a second name for CadDrawing and has the same value.
            ''' </summary>
            Cad = CadDrawing
        End Enum

        Private ReadOnly _fileType As FileType

        Public Sub New(ByVal name As String, ByVal file As FileInfo, ByVal type As FileType)
            ' The FileInfo path is kept when its file name matches name; any other name is
            ' appended to it.
            MyBase.New(name, DatasetPath(name, file.FullName))
            _fileType = type
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                ' CadDrawing, its Cad alias and any other value all report as a CAD drawing.
                Select Case _fileType
                    Case FileType.LayerFile
                        Return "ESRI Layer File"
                    Case FileType.MapDocument
                        Return "ESRI Map Document"
                    Case Else
                        Return "ESRI CAD Drawing"
                End Select
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A raster held in a folder. Grids and other rasters are the folder itself; an RPF dataset is
    ''' the folder holding its table of contents, whose file is the Name.
    ''' </summary>
    <Serializable()> _
    Public Class EsriDirectoryRasterDataset
        Inherits FileSystem

        ''' <summary>
        ''' Grid and Raster name a raster that is its own folder; RPF and Cib name a folder holding
        ''' the RPF table of contents.
        ''' </summary>
        Public Enum EsriRasterFormatType
            Grid
            RPF
            Raster
            Cib
        End Enum

        Private ReadOnly _rasterFormat As EsriRasterFormatType
        ''' <summary>
        ''' Empty unless the five-argument constructor supplies them.
        ''' </summary>
        Private ReadOnly _compressionType As String = String.Empty
        Private ReadOnly _format As String = String.Empty

        Public Sub New(ByVal name As String, ByVal directory As DirectoryInfo, ByVal rasterFormat As EsriRasterFormatType)
            ' Grid and Raster go through DatasetPath, so name elev and directory C:\data give
            ' C:\data\elev. RPF and Cib keep the directory as FullName, and the table-of-contents
            ' file stays in Name.
            MyBase.New(name, If(rasterFormat = EsriRasterFormatType.Grid OrElse rasterFormat = EsriRasterFormatType.Raster, _
                                DatasetPath(name, directory.FullName), directory.FullName))
            _rasterFormat = rasterFormat
        End Sub

        Public Sub New(ByVal name As String, ByVal directory As DirectoryInfo, ByVal rasterFormat As EsriRasterFormatType, _
                       ByVal compressionType As String, ByVal format As String)
            Me.New(name, directory, rasterFormat)
            _compressionType = compressionType
            _format = format
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                ' A raster in a folder of its own is a grid, unless it is an RPF (CIB) product.
                Select Case _rasterFormat
                    ' Cib reports the same format as RPF, and Raster the same as Grid, so
                    ' FormatName cannot tell those pairs apart; RasterFormat can.
                    Case EsriRasterFormatType.RPF, EsriRasterFormatType.Cib
                        Return "ESRI RPF Dataset"
                    Case Else
                        Return "ESRI Grid Dataset"
                End Select
            End Get
        End Property

        Public ReadOnly Property RasterFormat As EsriRasterFormatType
            Get
                Return _rasterFormat
            End Get
        End Property

        Public ReadOnly Property CompressionType As String
            Get
                Return _compressionType
            End Get
        End Property

        ''' <summary>The raster format ArcObjects reports, for example GRID.</summary>
        Public ReadOnly Property Format As String
            Get
                Return _format
            End Get
        End Property
    End Class
End Namespace
