' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.Geodatabase: a small working substitute
' with only the members the plug-in calls. It is not the engine.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriDatasetType
        esriDTAny = 1
        esriDTContainer = 3
        esriDTFeatureDataset = 5
        esriDTFeatureClass = 6
        esriDTPlanarGraph = 7
        esriDTGeometricNetwork = 8
        esriDTTopology = 9
        esriDTText = 10
        esriDTTable = 11
        esriDTRelationshipClass = 12
        esriDTRasterDataset = 13
        esriDTRasterBand = 14
        esriDTTin = 15
        esriDTCadDrawing = 16
        esriDTRasterCatalog = 17
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
        esriFTAnnotation = 2
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
    End Enum

    Public Enum esriWorkspaceType
        esriFileSystemWorkspace = 0
        esriLocalDatabaseWorkspace = 1
        esriRemoteDatabaseWorkspace = 2
    End Enum

    Public Interface IGeoDataset
        ReadOnly Property Extent As IEnvelope
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property Type As esriWorkspaceType
        ReadOnly Property DatasetNames(datasetType As esriDatasetType) As IEnumDatasetName
        ReadOnly Property Datasets(datasetType As esriDatasetType) As IEnumDataset
    End Interface

    Public Interface IWorkspace2
        ReadOnly Property NameExists(datasetType As esriDatasetType, name As String) As Boolean
    End Interface

    Public Interface IWorkspaceName
        ReadOnly Property Category As String
        ReadOnly Property ConnectionProperties As IPropertySet
        ReadOnly Property PathName As String
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(name As String) As IFeatureClass
    End Interface

    Public Interface IDataset
        ReadOnly Property BrowseName As String
        ReadOnly Property FullName As IName
        ReadOnly Property Type As esriDatasetType
        ReadOnly Property Workspace As IWorkspace
    End Interface

    Public Interface IDatasetName
        ReadOnly Property Name As String
        ReadOnly Property Type As esriDatasetType
        ReadOnly Property WorkspaceName As IWorkspaceName
    End Interface

    Public Interface IEnumDataset
        Function [Next]() As IDataset
        Sub Reset()
    End Interface

    Public Interface IEnumDatasetName
        Function [Next]() As IDatasetName
        Sub Reset()
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property FeatureType As esriFeatureType
        ReadOnly Property ShapeType As esriGeometryType
    End Interface

    Public Interface IFeatureClassName
        ReadOnly Property FeatureType As esriFeatureType
        ReadOnly Property ShapeType As esriGeometryType
    End Interface

    Public Interface IFeatureDatasetName
        ReadOnly Property FeatureClassNames As IEnumDatasetName
    End Interface

    Public Interface IRasterDataset
        ReadOnly Property CompressionType As String
        ReadOnly Property Format As String
    End Interface

    Public Interface IRasterDatasetName
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
    End Interface

End Namespace
