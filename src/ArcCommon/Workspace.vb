Imports System.IO
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Common.Connection

Namespace Global.Galrono.Compass.Map.Arccommon.Workspace
    ''' <summary>
    ''' Tells which kind of workspace a folder or file is, by the files it holds.
    ''' </summary>
    Public NotInheritable Class WorkspaceFactory

        Private Shared ReadOnly RasterExtensions As String() = {".tif", ".tiff", ".img", ".jpg", ".jpeg", ".jp2", ".png", ".bmp", ".gif", ".sid", ".ecw", ".bil", ".bip", ".bsq", ".dem", ".dt0", ".dt1", ".dt2", ".ntf", ".toc"}

        Private Sub New()
        End Sub

        ''' <summary>A personal geodatabase: an existing .mdb file.</summary>
        Public Shared Function IsAccessWorkspaceFactory(ByVal file As FileInfo) As Boolean
            Return file IsNot Nothing AndAlso file.Exists AndAlso HasExtension(file.Name, ".mdb")
        End Function

        ''' <summary>A file geodatabase: an existing folder whose name ends .gdb.</summary>
        Public Shared Function IsFileDatabaseWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            Return directory IsNot Nothing AndAlso directory.Exists AndAlso HasExtension(directory.Name, ".gdb")
        End Function

        ''' <summary>A VPF database: a folder holding its database header table, dht.</summary>
        Public Shared Function IsVPFWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            Return Exists(directory) AndAlso directory.GetFiles().Any(Function(f) f.Name.Equals("dht", StringComparison.OrdinalIgnoreCase) OrElse f.Name.Equals("dht.", StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>A TIN folder (holding tdenv.adf), or a folder holding TIN folders.</summary>
        Public Shared Function IsTinWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            Return Exists(directory) AndAlso (HoldsFile(directory, "tdenv.adf") OrElse directory.GetDirectories().Any(Function(d) HoldsFile(d, "tdenv.adf")))
        End Function

        ''' <summary>A folder holding raster files, or grid folders (hdr.adf), or a grid folder itself.</summary>
        Public Shared Function IsRasterWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            If Not Exists(directory) Then Return False
            If directory.GetFiles().Any(Function(f) RasterExtensions.Contains(f.Extension.ToLowerInvariant())) Then Return True
            Return HoldsFile(directory, "hdr.adf") OrElse directory.GetDirectories().Any(Function(d) HoldsFile(d, "hdr.adf"))
        End Function

        ''' <summary>An ArcInfo (coverage) workspace: a folder holding an info folder, or .adf files.</summary>
        Public Shared Function IsArcInfoWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            Return Exists(directory) AndAlso (directory.GetDirectories().Any(Function(d) d.Name.Equals("info", StringComparison.OrdinalIgnoreCase)) OrElse HoldsExtension(directory, ".adf"))
        End Function

        ''' <summary>A folder holding .sdc files.</summary>
        Public Shared Function IsSDCWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            Return Exists(directory) AndAlso HoldsExtension(directory, ".sdc")
        End Function

        ''' <summary>A folder holding .shp files, not a file geodatabase (the stand-in's hold shapefiles).</summary>
        Public Shared Function IsShapefileWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            Return Exists(directory) AndAlso HoldsExtension(directory, ".shp") AndAlso Not IsFileDatabaseWorkspaceFactory(directory)
        End Function

        ''' <summary>A folder holding CAD drawings (.dwg, .dxf, .dgn).</summary>
        Public Shared Function IsCADWorkspaceFactory(ByVal directory As DirectoryInfo) As Boolean
            Return Exists(directory) AndAlso HoldsExtension(directory, ".dwg", ".dxf", ".dgn")
        End Function

        Private Shared Function Exists(ByVal directory As DirectoryInfo) As Boolean
            Return directory IsNot Nothing AndAlso directory.Exists
        End Function

        Private Shared Function HasExtension(ByVal name As String, ByVal extension As String) As Boolean
            Return name.EndsWith(extension, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function HoldsExtension(ByVal directory As DirectoryInfo, ByVal ParamArray extensions As String()) As Boolean
            Return directory.GetFiles().Any(Function(f) extensions.Any(Function(e) f.Extension.Equals(e, StringComparison.OrdinalIgnoreCase)))
        End Function

        Private Shared Function HoldsFile(ByVal directory As DirectoryInfo, ByVal fileName As String) As Boolean
            Return directory.GetFiles().Any(Function(f) f.Name.Equals(fileName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>
    ''' The ArcObjects workspace factories of the file-based formats.
    ''' </summary>
    Public Class ArcObjectsFactory

        Public ReadOnly Property VPFFactory() As IWorkspaceFactory
            Get
                Return New VpfWorkspaceFactoryClass
            End Get
        End Property

        Public ReadOnly Property TinWorkspaceFactory() As IWorkspaceFactory
            Get
                Return New TinWorkspaceFactoryClass
            End Get
        End Property

        Public ReadOnly Property RasterWorkspaceFactory() As IWorkspaceFactory
            Get
                Return New RasterWorkspaceFactoryClass
            End Get
        End Property

        Public ReadOnly Property ArcInfoWorkspaceFactory() As IWorkspaceFactory
            Get
                Return New ArcInfoWorkspaceFactoryClass
            End Get
        End Property

        Public ReadOnly Property SDCFactory() As IWorkspaceFactory
            Get
                Return New SDCWorkspaceFactoryClass
            End Get
        End Property

        Public ReadOnly Property ShapefileFactory() As IWorkspaceFactory
            Get
                Return New ShapefileWorkspaceFactoryClass
            End Get
        End Property

        Public ReadOnly Property CadFactory() As IWorkspaceFactory
            Get
                Return New CadWorkspaceFactoryClass
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Opens the workspace an SDE connection file names.
    ''' </summary>
    Public Class SDELoginChecker

        Private ReadOnly ConnectionFile As FileInfo

        Public Sub New(ByVal connectionFile As FileInfo)
            Me.ConnectionFile = connectionFile
        End Sub

        ''' <summary>The workspace, or Nothing when the connection cannot be opened.</summary>
        Public Function CreateWorkspace() As IWorkspace
            Try
                Return New SdeWorkspaceFactoryClass().OpenFromFile(ConnectionFile.FullName, 0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>
    ''' File geodatabase workspaces (a .gdb folder).
    ''' </summary>
    Public Class FileWorkspace

        ''' <summary>The geodatabase at the path, or Nothing when it cannot be opened.</summary>
        Public Function GetWorkspace(ByVal path As String) As IWorkspace
            Try
                Return New FileGDBWorkspaceFactoryClass().OpenFromFile(path, 0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>The connection properties of the geodatabase at the path: DATABASE = path.</summary>
        Public Function SetPropertySet(ByVal path As String) As IPropertySet
            Dim properties As IPropertySet = New PropertySetClass
            properties.SetProperty("DATABASE", path)
            Return properties
        End Function

        Public Function GetWorkspaceName(ByVal workspace As IWorkspace) As IWorkspaceName
            Return CType(CType(workspace, IDataset).FullName, IWorkspaceName)
        End Function
    End Class

    ''' <summary>
    ''' Personal geodatabase workspaces (an .mdb file).
    ''' </summary>
    Public Class PersonalWorkspace

        ''' <summary>The geodatabase in the file, or Nothing when it cannot be opened.</summary>
        Public Function GetWorkspace(ByVal path As String) As IWorkspace
            Try
                Return New AccessWorkspaceFactoryClass().OpenFromFile(path, 0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function GetWorkspaceName(ByVal workspace As IWorkspace) As IWorkspaceName
            Return CType(CType(workspace, IDataset).FullName, IWorkspaceName)
        End Function
    End Class

    ''' <summary>
    ''' ArcSDE workspaces.
    ''' </summary>
    Public Class SDEWorkspace

        ''' <summary>
        ''' The ArcSDE connection properties. The OSA value says whether the operating system
        ''' login is used ("OSA", "True" or "1"); any other value means a database login.
        ''' </summary>
        Public Function SetPropertySet(ByVal server As String, ByVal instance As String, ByVal database As String, ByVal version As String, _
                                       ByVal osa As String, ByVal user As String, ByVal password As String) As IPropertySet
            Dim properties As IPropertySet = New PropertySetClass
            Dim useOsa As Boolean = osa IsNot Nothing AndAlso (osa.Equals("OSA", StringComparison.OrdinalIgnoreCase) OrElse osa.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse osa = "1")

            properties.SetProperty("SERVER", server)
            properties.SetProperty("INSTANCE", instance)
            properties.SetProperty("DATABASE", database)
            properties.SetProperty("VERSION", version)
            If useOsa Then
                properties.SetProperty("AUTHENTICATION_MODE", "OSA")
            Else
                properties.SetProperty("AUTHENTICATION_MODE", "DBMS")
                properties.SetProperty("USER", user)
                properties.SetProperty("PASSWORD", password)
            End If
            Return properties
        End Function

        Public Function GetWorkspaceName(ByVal workspace As IWorkspace) As IWorkspaceName
            Return CType(CType(workspace, IDataset).FullName, IWorkspaceName)
        End Function
    End Class

    ''' <summary>
    ''' The ArcSDE connections of the application, one collection for the process.
    ''' </summary>
    Public Class SDEConnectionCollection

        Private Shared ReadOnly Instance As New SDEConnectionCollection()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Connections() As SDEConnectionCollection
            Get
                Return Instance
            End Get
        End Property

        Public Function GetWorkspace(ByVal server As String, ByVal instanceName As String, ByVal database As String, _
                                     ByVal user As String, ByVal password As String, ByVal version As String) As IWorkspace
            Dim properties As IPropertySet = New SDEWorkspace().SetPropertySet(server, instanceName, database, version, String.Empty, user, password)
            Return New SdeWorkspaceFactoryClass().Open(properties, 0)
        End Function

        ''' <summary>The connection that the ArcSDE connection properties describe.</summary>
        Public Function GetConnection(ByVal properties As IPropertySet) As EsriGeodatabaseConnection
            Dim connection As New EsriGeodatabaseConnection(CStr(properties.GetProperty("SERVER")), CStr(properties.GetProperty("INSTANCE")), CStr(properties.GetProperty("DATABASE")), _
                                                            CStr(properties.GetProperty("USER")), CStr(properties.GetProperty("PASSWORD")), CStr(properties.GetProperty("VERSION")))
            If "OSA".Equals(properties.GetProperty("AUTHENTICATION_MODE")) Then connection.OSA = "OSA"
            Return connection
        End Function
    End Class
End Namespace
