Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Galrono.Compass.BusinessLayer.Spatial

Namespace Global.Galrono.Compass.Map.Arccommon.SpatialSearch
    ''' <summary>
    ''' A geodatabase a spatial search runs in.
    ''' </summary>
    Public Interface IGeoDatabaseSearch
        ''' <summary>Whether the two shapes meet, tested by the geodatabase.</summary>
        Function Meets(ByVal shape As ESRI.ArcGIS.Geometry.IGeometry, ByVal area As ESRI.ArcGIS.Geometry.IGeometry) As Boolean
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

        Public Function Meets(ByVal shape As ESRI.ArcGIS.Geometry.IGeometry, ByVal area As ESRI.ArcGIS.Geometry.IGeometry) As Boolean Implements IGeoDatabaseSearch.Meets
            If Workspace Is Nothing Then Throw New InvalidOperationException("The database " & Database & " on " & Server & " could not be opened.")
            Return Not CType(shape, IRelationalOperator).Disjoint(area)
        End Function
    End Class

    ''' <summary>
    ''' Runs spatial searches of geodatabase data sources.
    ''' </summary>
    Public Class DatabaseSearch

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Whether any geometry of the reference meets any geometry of the search area (both in
        ''' WGS 84), as the geodatabase tests it.
        ''' </summary>
        Public Function Search(ByVal geodatabase As IGeoDatabaseSearch, ByVal reference As IReference, ByVal compassSearch As Global.Galrono.Compass.BusinessLayer.Spatial.Search) As Boolean
            Dim areas = Shapes(compassSearch.Reference)
            For Each shape In Shapes(reference)
                For Each area In areas
                    If geodatabase.Meets(shape, area) Then Return True
                Next
            Next
            Return False
        End Function

        Private Shared Function Shapes(ByVal reference As IReference) As List(Of ESRI.ArcGIS.Geometry.IGeometry)
            Dim found As New List(Of ESRI.ArcGIS.Geometry.IGeometry)
            For Each geometry As Global.Galrono.Compass.BusinessLayer.Spatial.Geometry In reference.GeometryCollection
                Dim shape = Global.Galrono.Compass.Map.Arccommon.SpatialReference.DisplaySpatialReference.ToShape(geometry)
                If shape IsNot Nothing Then found.Add(shape)
            Next
            Return found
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
