' Describes datasets reached through a geodatabase connection as serializable data sources, and
' turns raw ArcObjects enumeration codes into the application's own feature, geometry and coverage
' kinds. Each dataset class passes its name to DataSource and its connection to
' EsriGeodatabaseDataset. The base keeps the connection and lets every subclass pick a resource
' string for DataType by the connection's geodatabase kind. The GetValue converters turn integer
' codes into the enum values EsriFeatureClass stores. Unknown codes fall to a default instead of
' failing.
Imports Galrono.Compass.BusinessLayer.Common.Connection
Imports Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Types
Imports Res = Galrono.Compass.Map.ArcEngine.My.Resources.Resources

Namespace Global.Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Esri
    ''' <summary>A data source held in a geodatabase.</summary>
    Public Interface IEsriGeodatabase
        ReadOnly Property GeodatabaseConnection As EsriGeodatabaseConnection
    End Interface

    ''' <summary>A geodatabase dataset of a known kind.</summary>
    Public Interface IEsriDataset
        ''' <summary>The kind of dataset for its kind of geodatabase, for example a file geodatabase feature class.</summary>
        ReadOnly Property DataType As String
    End Interface

    ''' <summary>
    ''' The base of the geodatabase datasets: a named dataset behind a geodatabase connection.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class EsriGeodatabaseDataset
        Inherits DataSource
        Implements IEsriGeodatabase, IEsriDataset

        ''' <summary>
        ''' Held for the dataset's lifetime and read on every DataType request, so the connection's
        ''' current geodatabase kind decides the string each time. Because the classes are marked
        ''' Serializable, binary serialization of a dataset also serializes this connection, so its
        ''' type must be serializable too.
        ''' </summary>
        Private ReadOnly _connection As EsriGeodatabaseConnection

        ''' <summary>
        ''' Protected so only the dataset subclasses construct it. The connection is stored as
        ''' given, with no check for Nothing, so a Nothing connection first surfaces when DataType
        ''' calls ByGeodatabaseType.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal connection As EsriGeodatabaseConnection)
            MyBase.New(name)
            _connection = connection
        End Sub

        Public ReadOnly Property GeodatabaseConnection As EsriGeodatabaseConnection Implements IEsriGeodatabase.GeodatabaseConnection
            Get
                Return _connection
            End Get
        End Property

        ''' <summary>
        ''' Each subclass answers through ByGeodatabaseType with its own three resource strings, one
        ''' per geodatabase kind.
        ''' </summary>
        Public MustOverride ReadOnly Property DataType As String Implements IEsriDataset.DataType

        ''' <summary>Picks the value that goes with the kind of geodatabase connected to.</summary>
        Protected Function ByGeodatabaseType(ByVal fileGeodatabase As String, ByVal personalGeodatabase As String, ByVal sde As String) As String
            ' Personal and SDE connections get their own value. The file geodatabase value covers
            ' file geodatabases and any other connection source. For example, an EsriRasterCatalog
            ' on an SDE connection reports Res.SDERasterCatalog, while one on a file geodatabase
            ' reports Res.FileGeodatabaseRasterCatalog.
            Select Case _connection.GeodatabaseType
                Case EsriGeodatabaseConnection.ConnectionSource.PersonalGeodatabase
                    Return personalGeodatabase
                Case EsriGeodatabaseConnection.ConnectionSource.SDEConnection
                    Return sde
                Case Else
                    Return fileGeodatabase
            End Select
        End Function
    End Class

    ''' <summary>
    ''' A feature class also carries its feature and geometry kinds, both fixed at construction.
    ''' </summary>
    <Serializable()> _
    Public Class EsriFeatureClass
        Inherits EsriGeodatabaseDataset

        Private ReadOnly _featureType As EsriFeatureType.FeatureTypes
        Private ReadOnly _geometryType As EsriGeometryType.GeometryTypes

        Public Sub New(ByVal name As String, ByVal connection As EsriGeodatabaseConnection, ByVal featureType As EsriFeatureType.FeatureTypes, ByVal geometryType As EsriGeometryType.GeometryTypes)
            MyBase.New(name, connection)
            _featureType = featureType
            _geometryType = geometryType
        End Sub

        ''' <summary>
        ''' FormatName is the same for every geodatabase kind; the kind-specific wording comes from
        ''' DataType.
        ''' </summary>
        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI Feature Class"
            End Get
        End Property

        Public Overrides ReadOnly Property DataType As String
            Get
                Return ByGeodatabaseType(Res.FileGeodatabaseFeatureClass, Res.PersonalGeodatabaseFeatureClass, Res.SDEFeatureClass)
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

    ''' <summary>
    ''' A feature dataset carries nothing beyond its name and connection.
    ''' </summary>
    <Serializable()> _
    Public Class EsriFeatureDataset
        Inherits EsriGeodatabaseDataset

        Public Sub New(ByVal name As String, ByVal connection As EsriGeodatabaseConnection)
            MyBase.New(name, connection)
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI Feature Dataset"
            End Get
        End Property

        Public Overrides ReadOnly Property DataType As String
            Get
                Return ByGeodatabaseType(Res.FileGeodatabaseFeatureDataset, Res.PersonalGeodatabaseFeatureDataset, Res.SDEFeatureDataset)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A raster dataset may also record a compression type and a format, both plain strings taken
    ''' without validation.
    ''' </summary>
    <Serializable()> _
    Public Class EsriRasterDataset
        Inherits EsriGeodatabaseDataset

        ''' <summary>
        ''' Both start as empty strings, so the two-argument constructor leaves them empty rather
        ''' than Nothing.
        ''' </summary>
        Private ReadOnly _compressionType As String = String.Empty
        Private ReadOnly _format As String = String.Empty

        Public Sub New(ByVal name As String, ByVal connection As EsriGeodatabaseConnection)
            MyBase.New(name, connection)
        End Sub

        ''' <summary>
        ''' Values are stored as passed, so a caller passing Nothing here gets Nothing back from
        ''' CompressionType or Format.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal connection As EsriGeodatabaseConnection, ByVal compressionType As String, ByVal format As String)
            MyBase.New(name, connection)
            _compressionType = compressionType
            _format = format
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI Raster Dataset"
            End Get
        End Property

        Public Overrides ReadOnly Property DataType As String
            Get
                Return ByGeodatabaseType(Res.FileGeodatabaseRasterDataset, Res.PersonalGeodatabaseRasterDataset, Res.SDERasterDataset)
            End Get
        End Property

        Public ReadOnly Property CompressionType As String
            Get
                Return _compressionType
            End Get
        End Property

        Public ReadOnly Property Format As String
            Get
                Return _format
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A raster catalog, like a feature dataset, adds nothing but its DataType and FormatName.
    ''' </summary>
    <Serializable()> _
    Public Class EsriRasterCatalog
        Inherits EsriGeodatabaseDataset

        Public Sub New(ByVal name As String, ByVal connection As EsriGeodatabaseConnection)
            MyBase.New(name, connection)
        End Sub

        Public Overrides ReadOnly Property FormatName As String
            Get
                Return "ESRI Raster Catalog"
            End Get
        End Property

        Public Overrides ReadOnly Property DataType As String
            Get
                Return ByGeodatabaseType(Res.FileGeodatabaseRasterCatalog, Res.PersonalGeodatabaseRasterCatalog, Res.SDERasterCatalog)
            End Get
        End Property
    End Class
End Namespace

Namespace Global.Galrono.Compass.BusinessLayer.DataSources.SpatialDatabase.Types
    ''' <summary>The kind of features a feature class holds.</summary>
    Public Class EsriFeatureType
        Public Enum FeatureTypes
            Simple
            Annotation
        End Enum

        ''' <summary>The feature type for an ArcObjects esriFeatureType value.</summary>
        Public Shared Function GetValue(ByVal value As Integer) As FeatureTypes
            ' The integer is cast straight to the ArcObjects enumeration without a range check, so
            ' only the annotation code maps to Annotation. Every other code, including integers
            ' the enumeration does not define, becomes Simple.
            Select Case CType(value, Global.ESRI.ArcGIS.Geodatabase.esriFeatureType)
                Case Global.ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTAnnotation
                    Return FeatureTypes.Annotation
                Case Else
                    Return FeatureTypes.Simple
            End Select
        End Function
    End Class

    ''' <summary>The shape of the features a feature class holds.</summary>
    Public Class EsriGeometryType
        Public Enum GeometryTypes
            Null
            Point
            Multipoint
            Polyline
            Polygon
        End Enum

        ''' <summary>The geometry type for an ArcObjects esriGeometryType value; any other shape is Null.</summary>
        Public Shared Function GetValue(ByVal value As Integer) As GeometryTypes
            ' Only the four basic shapes are recognized. Any other ArcObjects geometry code, such
            ' as an envelope or a multipatch, or an undefined integer, yields Null, so Null means
            ' unrecognized as well as no geometry.
            Select Case CType(value, Global.ESRI.ArcGIS.Geometry.esriGeometryType)
                Case Global.ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
                    Return GeometryTypes.Point
                Case Global.ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint
                    Return GeometryTypes.Multipoint
                Case Global.ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                    Return GeometryTypes.Polyline
                Case Global.ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                    Return GeometryTypes.Polygon
                Case Else
                    Return GeometryTypes.Null
            End Select
        End Function
    End Class

    ''' <summary>The kind of an ArcInfo coverage.</summary>
    Public Class EsriCoverageType
        Public Enum CoverageTypes
            ArcInfoCoverage
            PCArcInfoCoverage
        End Enum

        ''' <summary>The coverage type for an ArcObjects esriCoverageType value.</summary>
        Public Shared Function GetValue(ByVal value As Integer) As CoverageTypes
            ' Only the PC coverage code is singled out; every other value, defined or not, is
            ' treated as an ArcInfo coverage.
            Select Case CType(value, Global.ESRI.ArcGIS.DataSourcesFile.esriCoverageType)
                Case Global.ESRI.ArcGIS.DataSourcesFile.esriCoverageType.esriPCArcInfoCoverage
                    Return CoverageTypes.PCArcInfoCoverage
                Case Else
                    Return CoverageTypes.ArcInfoCoverage
            End Select
        End Function
    End Class
End Namespace
