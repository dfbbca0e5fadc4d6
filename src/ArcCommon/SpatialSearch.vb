Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Spatial

Namespace Global.Galrono.Compass.Map.Arccommon.SpatialSearch
    ''' <summary>
    ''' A geodatabase a spatial search runs in.
    ''' </summary>
    Public Interface IGeoDatabaseSearch
    End Interface

    ''' <summary>
    ''' An ArcSDE geodatabase to search: its opened workspace, server and database.
    ''' </summary>
    Public Class SDEDatabaseSearch
        Implements IGeoDatabaseSearch

        Private ReadOnly Workspace As IWorkspace
        Private ReadOnly Server As String
        Private ReadOnly Database As String

        Public Sub New(ByVal workspace As IWorkspace, ByVal server As String, ByVal database As String)
            Me.Workspace = workspace
            Me.Server = server
            Me.Database = database
        End Sub
    End Class

    ''' <summary>
    ''' Runs spatial searches of geodatabase data sources.
    ''' </summary>
    Public Class DatabaseSearch

        Friend Sub New()
        End Sub

        Public Function Search(ByVal geodatabase As IGeoDatabaseSearch, ByVal reference As IReference, ByVal compassSearch As Global.Galrono.Compass.BusinessLayer.Spatial.Search) As Boolean
            Throw New NotImplementedException("issue 11")
        End Function
    End Class

    ''' <summary>
    ''' The one DatabaseSearch of the process.
    ''' </summary>
    Public NotInheritable Class DatabaseSearchSingleton

        Private Shared ReadOnly Instance As New DatabaseSearch()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DatabaseSearch() As DatabaseSearch
            Get
                Return Instance
            End Get
        End Property
    End Class
End Namespace
