' Stand-in for ArcObjects (ArcGIS Engine) shapefile data: a shapefile workspace, its feature classes
' and feature layers over them. Features and attributes are read with NetTopologySuite's shapefile
' reader; geometry is handed between the stand-in's shapes and NetTopologySuite's. It is not the engine.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>
    ''' One shapefile: its shape type, extent, coordinate system (.prj) and features.
    ''' </summary>
    Public Class ShapefileFeatureClass
        Implements IFeatureClass, IGeoDataset

        Private mFeatures As NetTopologySuite.Features.Feature()

        Public Sub New(shapefilePath As String)
            Me.Path = IO.Path.GetFullPath(shapefilePath)
            If Not IO.File.Exists(Me.Path) Then Throw New IO.FileNotFoundException("No shapefile at " & Me.Path, Me.Path)
        End Sub

        Public ReadOnly Property Path As String

        Public ReadOnly Property AliasName As String
            Get
                Return IO.Path.GetFileNameWithoutExtension(Path)
            End Get
        End Property

        ''' <summary>
        ''' The features, with their geometry and attributes, read once.
        ''' </summary>
        Public ReadOnly Property Features As NetTopologySuite.Features.Feature()
            Get
                If mFeatures Is Nothing Then mFeatures = Shapefile.ReadAllFeatures(Path)
                Return mFeatures
            End Get
        End Property

        Public ReadOnly Property FeatureType As esriFeatureType Implements IFeatureClass.FeatureType
            Get
                Return esriFeatureType.esriFTSimple
            End Get
        End Property

        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Select Case Shapefile.GetShapeType(Path)
                    Case NetTopologySuite.IO.Esri.ShapeType.Point, NetTopologySuite.IO.Esri.ShapeType.PointM, NetTopologySuite.IO.Esri.ShapeType.PointZM
                        Return esriGeometryType.esriGeometryPoint
                    Case NetTopologySuite.IO.Esri.ShapeType.MultiPoint, NetTopologySuite.IO.Esri.ShapeType.MultiPointM, NetTopologySuite.IO.Esri.ShapeType.MultiPointZM
                        Return esriGeometryType.esriGeometryMultipoint
                    Case NetTopologySuite.IO.Esri.ShapeType.PolyLine, NetTopologySuite.IO.Esri.ShapeType.PolyLineM, NetTopologySuite.IO.Esri.ShapeType.PolyLineZM
                        Return esriGeometryType.esriGeometryPolyline
                    Case NetTopologySuite.IO.Esri.ShapeType.Polygon, NetTopologySuite.IO.Esri.ShapeType.PolygonM, NetTopologySuite.IO.Esri.ShapeType.PolygonZM
                        Return esriGeometryType.esriGeometryPolygon
                End Select
                Return esriGeometryType.esriGeometryNull
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return SpatialReferences.FromPrj(Path)
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim box As New Envelope With {.SpatialReference = SpatialReference}
                For Each feature In Features
                    If feature.Geometry IsNot Nothing AndAlso Not feature.Geometry.IsEmpty Then
                        Dim part = feature.Geometry.EnvelopeInternal
                        box.Union(New Envelope With {.XMin = part.MinX, .YMin = part.MinY, .XMax = part.MaxX, .YMax = part.MaxY})
                    End If
                Next
                Return box
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A folder of shapefiles.
    ''' </summary>
    Public Class ShapefileWorkspace
        Implements IWorkspace, IFeatureWorkspace

        Public Sub New(folder As String)
            Me.PathName = IO.Path.GetFullPath(folder)
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName

        Public ReadOnly Property Type As esriWorkspaceType Implements IWorkspace.Type
            Get
                Return esriWorkspaceType.esriFileSystemWorkspace
            End Get
        End Property

        Public Function OpenFeatureClass(name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            If Not name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then name &= ".shp"
            Return New ShapefileFeatureClass(IO.Path.Combine(PathName, name))
        End Function

        ' Its datasets are those of the stand-in's shapefile folder workspace (stubs/Workspaces.vb).
        Public ReadOnly Property DatasetNames(datasetType As esriDatasetType) As IEnumDatasetName Implements IWorkspace.DatasetNames
            Get
                Return New FolderWorkspace("Shapefiles", PathName, PathName, Type).DatasetNames(datasetType)
            End Get
        End Property

        Public ReadOnly Property Datasets(datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                Return New FolderWorkspace("Shapefiles", PathName, PathName, Type).Datasets(datasetType)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The selected features of a layer, by their index in the feature class.
    ''' </summary>
    Public Class SelectionSetClass
        Implements ISelectionSet

        Public ReadOnly Property IDs As New List(Of Integer)

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return IDs.Count
            End Get
        End Property
    End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class ShapefileWorkspaceFactoryClass
        Implements IWorkspaceFactory

        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not IO.Directory.Exists(fileName) Then Throw New IO.DirectoryNotFoundException("No folder at " & fileName)
            Return New ShapefileWorkspace(fileName)
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.Carto

    ''' <summary>
    ''' A layer drawing one feature class, with its selection.
    ''' </summary>
    Public Class FeatureLayer
        Implements IFeatureLayer, IGeoDataset, IFeatureSelection

        Private mName As String

        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable
        Public Property Visible As Boolean = True Implements ILayer.Visible

        ' The feature class's name until one is given.
        Public Property Name As String Implements ILayer.Name
            Get
                If mName Is Nothing AndAlso TypeOf FeatureClass Is ShapefileFeatureClass Then Return CType(FeatureClass, ShapefileFeatureClass).AliasName
                Return mName
            End Get
            Set(value As String)
                mName = value
            End Set
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return CType(FeatureClass, IGeoDataset).Extent
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return CType(FeatureClass, IGeoDataset).SpatialReference
            End Get
        End Property

        Public ReadOnly Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                Return Selection
            End Get
        End Property

        Public ReadOnly Property Selection As New SelectionSetClass
        Public Property SelectionSymbol As ISymbol Implements IFeatureSelection.SelectionSymbol
        Public Property SetSelectionSymbol As Boolean Implements IFeatureSelection.SetSelectionSymbol

        Public Sub Clear() Implements IFeatureSelection.Clear
            Selection.IDs.Clear()
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>
    ''' Hands shapes between the stand-in's geometry and NetTopologySuite's.
    ''' </summary>
    Public Module GeometryConversion

        Private ReadOnly Factory As New Nts.GeometryFactory

        Public Function ToNts(shape As IGeometry) As Nts.Geometry
            If TypeOf shape Is IPoint Then
                Dim p As IPoint = CType(shape, IPoint)
                Return Factory.CreatePoint(New Nts.Coordinate(p.X, p.Y))
            ElseIf TypeOf shape Is IEnvelope Then
                Dim e As IEnvelope = CType(shape, IEnvelope)
                Return Factory.ToGeometry(New Nts.Envelope(e.XMin, e.XMax, e.YMin, e.YMax))
            End If
            Dim points As IPointCollection = CType(shape, IPointCollection)
            Dim coordinates As New List(Of Nts.Coordinate)
            For i As Integer = 0 To points.PointCount - 1
                coordinates.Add(New Nts.Coordinate(points.Point(i).X, points.Point(i).Y))
            Next
            If TypeOf shape Is IPolygon Then
                If Not coordinates(0).Equals2D(coordinates(coordinates.Count - 1)) Then coordinates.Add(coordinates(0).Copy())
                Return Factory.CreatePolygon(coordinates.ToArray())
            End If
            Return Factory.CreateLineString(coordinates.ToArray())
        End Function

        ''' <summary>
        ''' A point, polyline or polygon (its outer rings' vertices) in the given reference.
        ''' </summary>
        Public Function FromNts(shape As Nts.Geometry, reference As ISpatialReference) As IGeometry
            Dim result As IGeometry
            If TypeOf shape Is Nts.Point Then
                Dim p As New Point
                p.PutCoords(shape.Coordinate.X, shape.Coordinate.Y)
                result = p
            Else
                Dim collection As PointCollectionGeometry
                If shape.Dimension = 2 Then collection = New Polygon Else collection = New Polyline
                For Each c In shape.Coordinates
                    Dim p As New Point
                    p.PutCoords(c.X, c.Y)
                    collection.AddPoint(p)
                Next
                result = collection
            End If
            result.SpatialReference = reference
            Return result
        End Function

    End Module

End Namespace
