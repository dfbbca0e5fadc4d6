Imports Galrono.Compass.BusinessLayer.Spatial

Namespace Global.Galrono.Compass.BusinessLayer.DataSources
    ''' <summary>
    ''' A data source the application can list, load, drag, search or take offline.
    ''' </summary>
    Public Interface IDataSource
        ''' <summary>The name of the data format, for example "ESRI Shapefile".</summary>
        ReadOnly Property FormatName As String
        ReadOnly Property Name As String
        ReadOnly Property DisplayName As String
        ReadOnly Property Reference As IReference
    End Interface

    ''' <summary>
    ''' The base of every data source: a name, a format and the spatial reference that goes with it.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class DataSource
        Implements IDataSource

        Private ReadOnly _name As String
        Private _reference As IReference = New Spatial.Reference()

        Protected Sub New(ByVal name As String)
            _name = name
        End Sub

        Public MustOverride ReadOnly Property FormatName As String Implements IDataSource.FormatName

        Public ReadOnly Property Name As String Implements IDataSource.Name
            Get
                Return _name
            End Get
        End Property

        Public Overridable ReadOnly Property DisplayName As String Implements IDataSource.DisplayName
            Get
                Return _name
            End Get
        End Property

        Public Property Reference As IReference Implements IDataSource.Reference
            Get
                Return _reference
            End Get
            Set(ByVal value As IReference)
                _reference = value
            End Set
        End Property
    End Class

    Public Class DataSourceCollection
        Inherits List(Of IDataSource)
    End Class

    <Serializable()> _
    Public Class DataSourceCollectionSerializable
        Inherits List(Of DataSource)
    End Class
End Namespace

Namespace Global.Galrono.Compass.BusinessLayer.DataSources.Operations
    ''' <summary>
    ''' The outcome of taking a data source offline: the path of the copy, or the error.
    ''' </summary>
    Public Class OfflineDataSource
        Public Property Path As String = String.Empty
        Public Property HasError As Boolean
        Public Property ErrorMessage As String = String.Empty
    End Class
End Namespace
