Imports System.IO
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

        Public Sub CadDataset(ByVal file As FileInfo, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub ShapeFile(ByVal file As FileInfo, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub SdcDataset(ByVal file As FileInfo, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub Grid(ByVal directory As DirectoryInfo, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub TinDirectory(ByVal directory As DirectoryInfo, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub VPFCoverage(ByVal path As String, ByVal name As String, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub RPFDataset(ByVal path As String, ByVal name As String, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub
    End Class

    ''' <summary>
    ''' Copies a map document into a destination folder.
    ''' </summary>
    Public Class MXDFile

        Private ReadOnly Destination As DirectoryInfo

        Public Sub New(ByVal destination As DirectoryInfo)
            Me.Destination = destination
        End Sub

        Public Sub MXDFile(ByVal fileName As String, ByVal reference As IReference, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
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

        Public Sub CopyCovererage(ByVal directory As DirectoryInfo, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub
    End Class

    ''' <summary>
    ''' A geodatabase dataset to be copied into a destination folder.
    ''' </summary>
    Public Interface IGeodatabase
        Sub CopyFeatureClass()
        Sub CopyFeaturedataset()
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

        Public Sub CopyFeatureClass() Implements IGeodatabase.CopyFeatureClass
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub CopyFeaturedataset() Implements IGeodatabase.CopyFeaturedataset
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub CopyRasterCatalog() Implements IGeodatabase.CopyRasterCatalog
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub CopyRasterDataset() Implements IGeodatabase.CopyRasterDataset
            Throw New NotImplementedException("issue 11")
        End Sub

        Public ReadOnly Property TargetPath() As String Implements IGeodatabase.TargetPath
            Get
                Throw New NotImplementedException("issue 11")
            End Get
        End Property
    End Class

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
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub CopyFeaturedataset() Implements IGeodatabase.CopyFeaturedataset
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub CopyRasterCatalog() Implements IGeodatabase.CopyRasterCatalog
            Throw New NotImplementedException("issue 11")
        End Sub

        Public Sub CopyRasterDataset() Implements IGeodatabase.CopyRasterDataset
            Throw New NotImplementedException("issue 11")
        End Sub

        Public ReadOnly Property TargetPath() As String Implements IGeodatabase.TargetPath
            Get
                Throw New NotImplementedException("issue 11")
            End Get
        End Property
    End Class
End Namespace
