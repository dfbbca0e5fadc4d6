Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace Global.Galrono.Compass.Map.Arccommon.Layers
    ''' <summary>
    ''' Checks the coordinate systems of a map's layers.
    ''' </summary>
    Public NotInheritable Class CoordinateSystem

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A map left without a coordinate system (as RemoveAllLayers leaves it) gets the unknown
        ''' one, so that its readout and the steps after a drop see a system.
        ''' </summary>
        Public Shared Sub Check(ByVal map As IMap)
            If map.SpatialReference Is Nothing Then
                map.SpatialReference = New UnknownCoordinateSystemClass
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Lists the datasets of a folder workspace.
    ''' </summary>
    Public Class Directory

        Public Function GetDirectoryDatasets(ByVal directory As DirectoryInfo, ByVal factory As IWorkspaceFactory) As IEnumDatasetName
            Return factory.OpenFromFile(directory.FullName, 0).DatasetNames(esriDatasetType.esriDTAny)
        End Function
    End Class

    ''' <summary>
    ''' Adds data sources to a map control as layers, one method per format.
    ''' </summary>
    Public Class Preview

        Private ReadOnly MapControl As IMapControl2

        Public Sub New(ByVal mapControl As IMapControl2)
            Me.MapControl = mapControl
        End Sub

        Public Sub CadDatasetLayer(ByVal file As FileInfo)
            MapControl.AddLayer(CadDataset(file))
        End Sub

        Public Sub CadDrawingFile(ByVal file As FileInfo)
            AddLayers(file.FullName)
        End Sub

        Public Sub CoverageFeatureDataset(ByVal directory As DirectoryInfo, ByVal map As IMap)
            For Each layer As ILayer In PathLayers(directory.FullName)
                map.AddLayer(layer)
            Next
        End Sub

        Public Sub Grid(ByVal directory As DirectoryInfo)
            AddLayers(directory.FullName)
        End Sub

        Public Sub LayerFile(ByVal file As FileInfo)
            AddLayers(file.FullName)
        End Sub

        Public Sub File(ByVal file As FileInfo)
            AddLayers(file.FullName)
        End Sub

        Public Sub Tin(ByVal directory As DirectoryInfo)
            AddLayers(directory.FullName)
        End Sub

        ''' <summary>
        ''' The VPF coverage of that name: the subfolder of the VPF folder.
        ''' </summary>
        Public Sub VPF(ByVal directory As DirectoryInfo, ByVal map As IMap, ByVal name As String)
            For Each layer As ILayer In PathLayers(Path.Combine(directory.FullName, name))
                map.AddLayer(layer)
            Next
        End Sub

        Public Sub FeatureClass(ByVal workspace As IWorkspace, ByVal name As String, ByVal layerName As String)
            Dim layer As ILayer = DatasetLayer(workspace, name, esriDatasetType.esriDTFeatureClass)
            layer.Name = layerName
            MapControl.AddLayer(layer)
        End Sub

        Public Sub FeatureDataset(ByVal workspace As IWorkspace, ByVal name As String)
            MapControl.AddLayer(DatasetLayer(workspace, name, esriDatasetType.esriDTFeatureDataset))
        End Sub

        Public Sub RasterCatalog(ByVal workspace As IWorkspace, ByVal name As String)
            MapControl.AddLayer(DatasetLayer(workspace, name, esriDatasetType.esriDTRasterCatalog))
        End Sub

        Public Sub RasterDataset(ByVal workspace As IWorkspace, ByVal name As String)
            MapControl.AddLayer(DatasetLayer(workspace, name, esriDatasetType.esriDTRasterDataset))
        End Sub

        ''' <summary>
        ''' The RPF dataset whose table of contents is the named file in the folder.
        ''' </summary>
        Public Sub RpfDataset(ByVal directory As DirectoryInfo, ByVal name As String)
            AddLayers(Path.Combine(directory.FullName, name))
        End Sub

        ''' <summary>
        ''' Adds the layers of a file or folder, the first on top.
        ''' </summary>
        Private Sub AddLayers(ByVal path As String)
            Dim layers As List(Of ILayer) = PathLayers(path)
            For index As Integer = layers.Count - 1 To 0 Step -1
                MapControl.AddLayer(layers(index))
            Next
        End Sub

        ''' <summary>
        ''' The layers the layer factory makes from a file or folder.
        ''' </summary>
        Friend Shared Function PathLayers(ByVal path As String) As List(Of ILayer)
            Dim fileName As IFileName = New FileNameClass
            fileName.Path = path
            Return NameLayers(CType(fileName, IName))
        End Function

        Friend Shared Function NameLayers(ByVal name As IName) As List(Of ILayer)
            Dim layers As New List(Of ILayer)
            Dim factory As ILayerFactoryHelper = New LayerFactoryHelperClass
            Dim enumLayer As IEnumLayer = factory.CreateLayersFromName(name)
            enumLayer.Reset()
            Dim layer As ILayer = enumLayer.Next()
            Do While layer IsNot Nothing
                layers.Add(layer)
                layer = enumLayer.Next()
            Loop
            Return layers
        End Function

        ''' <summary>
        ''' A CAD drawing as a feature dataset: a group layer named for the file, holding its layers.
        ''' </summary>
        Friend Shared Function CadDataset(ByVal file As FileInfo) As ILayer
            Dim group As New GroupLayer With {.Name = Path.GetFileNameWithoutExtension(file.Name)}
            group.Layers.AddRange(PathLayers(file.FullName))
            Return group
        End Function

        ''' <summary>
        ''' The one layer of a geodatabase dataset: a feature class (also inside a feature dataset)
        ''' opened by name, else the dataset of that name and type at the top of the workspace.
        ''' </summary>
        Friend Shared Function DatasetLayer(ByVal workspace As IWorkspace, ByVal name As String, ByVal type As esriDatasetType) As ILayer
            If workspace Is Nothing Then Throw New ArgumentNullException("workspace", "No workspace for " & name)
            If type = esriDatasetType.esriDTFeatureClass Then
                Dim featureLayer As IFeatureLayer = New FeatureLayer
                featureLayer.FeatureClass = CType(workspace, IFeatureWorkspace).OpenFeatureClass(name)
                featureLayer.Name = name
                Return featureLayer
            End If
            Dim names As IEnumDatasetName = workspace.DatasetNames(type)
            names.Reset()
            Dim datasetName As IDatasetName = names.Next()
            Do While datasetName IsNot Nothing
                If String.Equals(datasetName.Name, name, StringComparison.OrdinalIgnoreCase) Then Return NameLayers(CType(datasetName, IName))(0)
                datasetName = names.Next()
            Loop
            Throw New ArgumentException("No dataset " & name & " in " & workspace.PathName)
        End Function
    End Class
End Namespace
