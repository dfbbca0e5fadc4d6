Namespace Global.Galrono.Compass.BusinessLayer.Common.Connection
    ''' <summary>
    ''' The details needed to reach a database: server, instance, database, user, password and version.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class DatabaseConnection
        Public Property ServerName As String = String.Empty
        Public Property InstanceName As String = String.Empty
        Public Property DatabaseName As String = String.Empty
        Public Property UserName As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property Version As String = String.Empty
    End Class

    ''' <summary>
    ''' A connection to an ESRI geodatabase: a file geodatabase (its folder), a personal geodatabase
    ''' (its .mdb file) or an ArcSDE database. DatabaseName holds the path of file and personal
    ''' geodatabases.
    ''' </summary>
    <Serializable()> _
    Public Class EsriGeodatabaseConnection
        Inherits DatabaseConnection

        ''' <summary>
        ''' The kind of geodatabase. The shorter names are the same values under the names other
        ''' callers use.
        ''' </summary>
        Public Enum ConnectionSource
            FileGeodatabase
            PersonalGeodatabase
            SDEConnection
            File = FileGeodatabase
            Path = FileGeodatabase
            Personal = PersonalGeodatabase
            Mdb = PersonalGeodatabase
            SDE = SDEConnection
        End Enum

        Private _geodatabaseType As ConnectionSource

        Public Sub New()
        End Sub

        ''' <summary>A file geodatabase, held in the folder.</summary>
        Public Sub New(ByVal fileGeodatabase As System.IO.DirectoryInfo)
            _geodatabaseType = ConnectionSource.FileGeodatabase
            DatabaseName = fileGeodatabase.FullName
        End Sub

        ''' <summary>A personal geodatabase, held in the .mdb file.</summary>
        Public Sub New(ByVal personalGeodatabase As System.IO.FileInfo)
            _geodatabaseType = ConnectionSource.PersonalGeodatabase
            DatabaseName = personalGeodatabase.FullName
        End Sub

        ''' <summary>An ArcSDE database.</summary>
        Public Sub New(ByVal serverName As String, ByVal instanceName As String, ByVal databaseName As String, _
                       ByVal userName As String, ByVal password As String, ByVal version As String)
            _geodatabaseType = ConnectionSource.SDEConnection
            Me.ServerName = serverName
            Me.InstanceName = instanceName
            Me.DatabaseName = databaseName
            Me.UserName = userName
            Me.Password = password
            Me.Version = version
        End Sub

        Public ReadOnly Property GeodatabaseType As ConnectionSource
            Get
                Return _geodatabaseType
            End Get
        End Property

        ''' <summary>The ArcSDE authentication mode passed on with the connection properties.</summary>
        Public Property OSA As String = String.Empty
    End Class
End Namespace
