' Stand-in for ArcObjects (ArcGIS Engine): copying geodatabase datasets (IDataset.Copy), creating
' file and personal geodatabases (IWorkspaceFactory.Create) and the spatial relation between two
' shapes (IRelationalOperator, tested by NetTopologySuite). It is not the engine. A dataset is copied
' as the files that hold it in the stand-in layout (stubs/Workspaces.vb): a file with every
' <name>.* file beside it, or a folder; a personal geodatabase is written back to its ZIP file.
Imports System.IO
Imports System.IO.Compression
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Partial Public Class DatasetClass
        Public Function Copy(copyName As String, copyWorkspace As IWorkspace) As IDataset Implements IDataset.Copy
            Return DatasetFiles.Copy(Name, copyName, copyWorkspace)
        End Function
    End Class

    Partial Public Class DatasetFeatureClass
        Public Function Copy(copyName As String, copyWorkspace As IWorkspace) As IDataset Implements IDataset.Copy
            Return DatasetFiles.Copy(Name, copyName, copyWorkspace)
        End Function
    End Class

    Partial Public Class FolderWorkspace
        Public Function Copy(copyName As String, copyWorkspace As IWorkspace) As IDataset Implements IDataset.Copy
            Throw New NotSupportedException("A workspace is not copied into another workspace")
        End Function
    End Class

    Friend Module DatasetFiles

        ' The files of the dataset go to the top of the target workspace's folder, named copyName.
        Function Copy(source As DatasetNameClass, copyName As String, copyWorkspace As IWorkspace) As IDataset
            Dim target As FolderWorkspace = CType(copyWorkspace, FolderWorkspace)
            Directory.CreateDirectory(target.Folder)
            If Directory.Exists(source.Path) Then
                Dim folder As New DirectoryInfo(source.Path)
                CopyFolder(folder, Path.Combine(target.Folder, copyName & folder.Extension))
            Else
                Dim main As New FileInfo(source.Path)
                Dim baseName As String = Path.GetFileNameWithoutExtension(main.Name)
                File.Copy(main.FullName, Path.Combine(target.Folder, copyName & main.Extension), True)
                For Each f In main.Directory.GetFiles().Where(Function(x) x.Name.StartsWith(baseName & ".", StringComparison.OrdinalIgnoreCase))
                    f.CopyTo(Path.Combine(target.Folder, copyName & f.Name.Substring(baseName.Length)), True)
                Next
            End If
            If target.WorkspaceName.Category = "Personal Geodatabase" Then
                File.Delete(target.PathName)
                ZipFile.CreateFromDirectory(target.Folder, target.PathName)
            End If
            Return target.Find(copyName, source.Type).Open()
        End Function

        Sub CopyFolder(folder As DirectoryInfo, copy As String)
            Directory.CreateDirectory(copy)
            For Each f In folder.GetFiles()
                f.CopyTo(Path.Combine(copy, f.Name), True)
            Next
            For Each d In folder.GetDirectories()
                CopyFolder(d, Path.Combine(copy, d.Name))
            Next
        End Sub

    End Module

End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB

    Partial Public Class FileGDBWorkspaceFactoryClass
        ''' <summary>Makes the empty file geodatabase name(.gdb) in the folder.</summary>
        Public Function Create(parentDirectory As String, name As String, connectionProperties As esriSystem.IPropertySet, hWnd As Integer) As IWorkspaceName
            If Not name.EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) Then name &= ".gdb"
            Dim folder As String = Path.Combine(parentDirectory, name)
            Directory.CreateDirectory(folder)
            Return New WorkspaceNameClass("File Geodatabase", folder, connectionProperties)
        End Function
    End Class

    Partial Public Class AccessWorkspaceFactoryClass
        ''' <summary>Makes the empty personal geodatabase name(.mdb) in the folder: an empty ZIP file.</summary>
        Public Function Create(parentDirectory As String, name As String, connectionProperties As esriSystem.IPropertySet, hWnd As Integer) As IWorkspaceName
            If Not name.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) Then name &= ".mdb"
            Dim file As String = Path.Combine(parentDirectory, name)
            Directory.CreateDirectory(parentDirectory)
            ZipFile.Open(file, ZipArchiveMode.Create).Dispose()
            Return New WorkspaceNameClass("Personal Geodatabase", file, connectionProperties)
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geometry

    Public Interface IRelationalOperator
        ' True when the two shapes have no point in common.
        Function Disjoint(other As IGeometry) As Boolean
    End Interface

    Partial Public Class Point
        Implements IRelationalOperator
        Public Function Disjoint(other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return ToNts(Me).Disjoint(ToNts(other))
        End Function
    End Class

    Partial Public Class PointCollectionGeometry
        Implements IRelationalOperator
        Public Function Disjoint(other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return ToNts(Me).Disjoint(ToNts(other))
        End Function
    End Class

End Namespace
