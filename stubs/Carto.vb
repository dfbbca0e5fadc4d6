' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.Carto: a small working substitute
' with only the members the plug-in calls. It is not the engine.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    <Flags>
    Public Enum esriViewDrawPhase
        esriViewGeoSelection = 4
        esriViewGraphics = 8
        esriViewGraphicSelection = 16
        esriViewForeground = 64
    End Enum

    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
    End Enum

#Region "Layers"

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Property Selectable As Boolean
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IRasterLayer
        Inherits ILayer
    End Interface

    Public Interface IGroupLayer
        Inherits ILayer
    End Interface

    Public Interface ICompositeLayer
        ReadOnly Property Count As Integer
        ReadOnly Property Layer(index As Integer) As ILayer
    End Interface

    Public Interface IGraphicsLayer
    End Interface

    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet As ISelectionSet
        Property SelectionSymbol As ISymbol
        Property SetSelectionSymbol As Boolean
        Sub Clear()
        Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean)
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
        Sub Reset()
    End Interface

    Public Interface ILayerFactoryHelper
        Function CreateLayersFromName(name As IName) As IEnumLayer
    End Interface

    Public Class LayerFactoryHelperClass
        Implements ILayerFactoryHelper

        ' The layers of a file name (a data file or folder) or a dataset name (DataLayers.vb).
        Public Function CreateLayersFromName(name As IName) As IEnumLayer Implements ILayerFactoryHelper.CreateLayersFromName
            Return New EnumLayer(DataLayers.FromName(name))
        End Function
    End Class

#End Region

#Region "Elements"

    Public Interface IElement
        Property Geometry As IGeometry
    End Interface

    Public Interface IElementProperties
        Property Name As String
    End Interface

    Public Interface IGraphicElement
    End Interface

    Public Interface IMarkerElement
    End Interface

    Public Interface ILineElement
        Property Symbol As ILineSymbol
    End Interface

    Public Interface IPolygonElement
    End Interface

    Public Interface IFillShapeElement
        Property Symbol As IFillSymbol
    End Interface

    Public Interface IElementCollection
        ReadOnly Property Count As Integer
        Sub Add(element As IElement, Optional data As Object = Nothing)
        Sub QueryItem(index As Integer, ByRef element As IElement, ByRef data As Object)
    End Interface

    ' Shared part of the graphic elements: a geometry and a name.
    Public MustInherit Class GraphicElement
        Implements IElement, IElementProperties, IGraphicElement

        Public Property Geometry As IGeometry Implements IElement.Geometry
        Public Property Name As String Implements IElementProperties.Name
    End Class

    Public Class MarkerElement
        Inherits GraphicElement
        Implements IMarkerElement
    End Class

    Public Class LineElement
        Inherits GraphicElement
        Implements ILineElement

        Public Property Symbol As ILineSymbol = New SimpleLineSymbolClass Implements ILineElement.Symbol
    End Class

    Public Class PolygonElement
        Inherits GraphicElement
        Implements IPolygonElement, IFillShapeElement

        Public Property Symbol As IFillSymbol = New SimpleFillSymbolClass Implements IFillShapeElement.Symbol
    End Class

    Public Class ElementCollectionClass
        Implements IElementCollection

        Private ReadOnly Elements As New List(Of IElement)
        Private ReadOnly Data As New List(Of Object)

        Public ReadOnly Property Count As Integer Implements IElementCollection.Count
            Get
                Return Elements.Count
            End Get
        End Property

        Public Sub Add(element As IElement, Optional data As Object = Nothing) Implements IElementCollection.Add
            Elements.Add(element)
            Me.Data.Add(data)
        End Sub

        Public Sub QueryItem(index As Integer, ByRef element As IElement, ByRef data As Object) Implements IElementCollection.QueryItem
            element = Elements(index)
            data = Me.Data(index)
        End Sub
    End Class

#End Region

#Region "Selection"

    Public Interface ISelectionEnvironment
        Property AreaSelectionMethod As esriSpatialRelEnum
        Property CombinationMethod As esriSelectionResultEnum
    End Interface

    Public Class SelectionEnvironment
        Implements ISelectionEnvironment

        Public Property AreaSelectionMethod As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISelectionEnvironment.AreaSelectionMethod
        Public Property CombinationMethod As esriSelectionResultEnum = esriSelectionResultEnum.esriSelectionResultNew Implements ISelectionEnvironment.CombinationMethod
    End Class

#End Region

#Region "Map"

    Public Interface IMap
        Property Name As String
        ReadOnly Property Layer(index As Integer) As ILayer
        ReadOnly Property LayerCount As Integer
        ReadOnly Property SelectionCount As Integer
        Property SpatialReference As ISpatialReference
        Sub AddLayer(layer As ILayer)
        Sub ClearLayers()
        Sub ClearSelection()
        Sub MoveLayer(layer As ILayer, toIndex As Integer)
        Sub SelectByShape(shape As IGeometry, env As ISelectionEnvironment, justOne As Boolean)
    End Interface

    Public Interface IActiveView
        Property Extent As IEnvelope
        ReadOnly Property FocusMap As IMap
        Property FullExtent As IEnvelope
        ReadOnly Property ScreenDisplay As IScreenDisplay
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope)
        Sub Refresh()
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(element As IElement, zorder As Integer)
        Sub DeleteElement(element As IElement)
        Sub DeleteAllElements()
        ' Walks the elements in the order added: Reset, then Next until Nothing.
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Delegate Sub IActiveViewEvents_ItemAddedEventHandler(Item As Object)
    Public Delegate Sub IActiveViewEvents_SpatialReferenceChangedEventHandler()

    Public Interface IActiveViewEvents_Event
        Event ItemAdded As IActiveViewEvents_ItemAddedEventHandler
        Event SpatialReferenceChanged As IActiveViewEvents_SpatialReferenceChangedEventHandler
    End Interface

    ' The map: its layers (index 0 on top), spatial reference, visible extent and graphics.
    Public Class Map
        Implements IMap, IActiveView, IGraphicsContainer, IActiveViewEvents_Event

        Public Event ItemAdded As IActiveViewEvents_ItemAddedEventHandler Implements IActiveViewEvents_Event.ItemAdded
        Public Event SpatialReferenceChanged As IActiveViewEvents_SpatialReferenceChangedEventHandler Implements IActiveViewEvents_Event.SpatialReferenceChanged

        Private ReadOnly Layers As New List(Of ILayer)
        Private ReadOnly GraphicElements As New List(Of IElement)
        Private mSpatialReference As ISpatialReference = New UnknownCoordinateSystemClass
        Private mExtent As IEnvelope = New Envelope
        Private mFullExtent As IEnvelope
        Private ReadOnly mScreenDisplay As ScreenDisplay

        ' The control that shows the map; it is repainted on Refresh.
        Friend Property Host As Control

        Public Sub New()
            Transformation = New Global.ESRI.ArcGIS.Display.DisplayTransformation(Function() mExtent)
            mScreenDisplay = New ScreenDisplay(Transformation)
        End Sub

        Friend ReadOnly Property Transformation As Global.ESRI.ArcGIS.Display.DisplayTransformation

        Public Property Name As String = "Map" Implements IMap.Name

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements IMap.Layer
            Get
                Return Layers(index)
            End Get
        End Property

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return Layers.Count
            End Get
        End Property

        Public Sub AddLayer(layer As ILayer) Implements IMap.AddLayer
            InsertLayer(layer, 0)
        End Sub

        ' The first layer of an empty map gives the map its spatial reference and the view its extent.
        Friend Sub InsertLayer(layer As ILayer, index As Integer)
            If Layers.Count = 0 AndAlso TypeOf layer Is IGeoDataset Then
                SpatialReference = CType(layer, IGeoDataset).SpatialReference
                Extent = CType(layer, IGeoDataset).Extent
            End If
            Layers.Insert(Math.Max(0, Math.Min(index, Layers.Count)), layer)
            mFullExtent = Nothing
            RaiseEvent ItemAdded(layer)
        End Sub

        Public Sub ClearLayers() Implements IMap.ClearLayers
            Layers.Clear()
            mFullExtent = Nothing
        End Sub

        Public Sub MoveLayer(layer As ILayer, toIndex As Integer) Implements IMap.MoveLayer
            If Not Layers.Remove(layer) Then Return
            Layers.Insert(Math.Max(0, Math.Min(toIndex, Layers.Count)), layer)
        End Sub

        ' Feature selections of every layer, group layers included.
        Private Iterator Function SelectionLayers(items As IEnumerable(Of ILayer)) As IEnumerable(Of IFeatureSelection)
            For Each item As ILayer In items
                If TypeOf item Is ICompositeLayer Then
                    Dim composite As ICompositeLayer = CType(item, ICompositeLayer)
                    Dim children As New List(Of ILayer)
                    For i As Integer = 0 To composite.Count - 1
                        children.Add(composite.Layer(i))
                    Next
                    For Each child As IFeatureSelection In SelectionLayers(children)
                        Yield child
                    Next
                ElseIf TypeOf item Is IFeatureSelection Then
                    Yield CType(item, IFeatureSelection)
                End If
            Next
        End Function

        Public ReadOnly Property SelectionCount As Integer Implements IMap.SelectionCount
            Get
                Dim count As Integer = 0
                For Each selection As IFeatureSelection In SelectionLayers(Layers)
                    If selection.SelectionSet IsNot Nothing Then count += selection.SelectionSet.Count
                Next
                Return count
            End Get
        End Property

        Public Sub ClearSelection() Implements IMap.ClearSelection
            For Each selection As IFeatureSelection In SelectionLayers(Layers)
                selection.Clear()
            Next
        End Sub

        ' A new selection: in each selectable, visible feature layer over a shapefile, the features
        ' the shape meets (with esriSpatialRelEnvelopeIntersects, whose box it meets); justOne
        ' stops at the first.
        Public Sub SelectByShape(shape As IGeometry, env As ISelectionEnvironment, justOne As Boolean) Implements IMap.SelectByShape
            ' The environment's CombinationMethod is ignored and every call starts a new
            ' selection, unlike the engine, which combines the result with the current selection
            ' as that method says.
            ClearSelection()
            Dim area As NetTopologySuite.Geometries.Geometry = ToNts(shape)
            For Each selection As IFeatureSelection In SelectionLayers(Layers)
                Dim layer As FeatureLayer = TryCast(selection, FeatureLayer)
                ' Only layers over a ShapefileFeatureClass are searched, unlike the engine, which
                ' selects in any selectable feature layer.
                If layer Is Nothing OrElse Not layer.Selectable OrElse Not layer.Visible OrElse Not TypeOf layer.FeatureClass Is ShapefileFeatureClass Then Continue For
                Dim features = CType(layer.FeatureClass, ShapefileFeatureClass).Features
                For i As Integer = 0 To features.Length - 1
                    Dim target As NetTopologySuite.Geometries.Geometry = features(i).Geometry
                    If target Is Nothing OrElse target.IsEmpty Then Continue For
                    ' Every AreaSelectionMethod other than envelope intersects is treated as plain
                    ' intersects, unlike the engine, which applies the chosen relation such as
                    ' contains or within.
                    If env.AreaSelectionMethod = esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects Then target = target.Envelope
                    If area.Intersects(target) Then
                        layer.Selection.IDs.Add(i)
                        If justOne Then Return
                    End If
                Next
            Next
        End Sub

        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference
            Get
                Return mSpatialReference
            End Get
            Set(value As ISpatialReference)
                mSpatialReference = value
                mExtent.SpatialReference = value
                mFullExtent = Nothing
                RaiseEvent SpatialReferenceChanged()
            End Set
        End Property

        ' A copy of the visible extent, in the map's spatial reference; setting it copies the
        ' given envelope.
        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return mExtent.Envelope
            End Get
            Set(value As IEnvelope)
                If value IsNot Nothing Then mExtent = value.Envelope
                mExtent.SpatialReference = mSpatialReference
            End Set
        End Property

        ' The union of the extents of the layers that are geodatasets, in the map's reference (else
        ' the visible extent), kept until the layers or the reference change, so changes made to it stay.
        Public Property FullExtent As IEnvelope Implements IActiveView.FullExtent
            Get
                If mFullExtent Is Nothing Then
                    Dim union As New Envelope
                    For Each item As ILayer In Layers
                        If TypeOf item Is IGeoDataset Then
                            Dim part As IEnvelope = CType(item, IGeoDataset).Extent
                            part.Project(mSpatialReference)
                            union.Union(part)
                        End If
                    Next
                    If union.IsEmpty Then union.Union(mExtent)
                    mFullExtent = union
                End If
                Return mFullExtent
            End Get
            Set(value As IEnvelope)
                mFullExtent = value
            End Set
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return mScreenDisplay
            End Get
        End Property

        ''' <summary>
        ''' The phase, data and envelope are ignored and the whole host control is invalidated,
        ''' unlike the engine, whose PartialRefresh redraws only the given phase within the given
        ''' envelope.
        ''' </summary>
        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope) Implements IActiveView.PartialRefresh
            Refresh()
        End Sub

        Public Sub Refresh() Implements IActiveView.Refresh
            If Host IsNot Nothing Then Host.Invalidate()
        End Sub

        Public Sub AddElement(element As IElement, zorder As Integer) Implements IGraphicsContainer.AddElement
            GraphicElements.Add(element)
        End Sub

        Public Sub DeleteElement(element As IElement) Implements IGraphicsContainer.DeleteElement
            GraphicElements.Remove(element)
        End Sub

        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            GraphicElements.Clear()
        End Sub

        Private ElementPosition As Integer

        Public Sub Reset() Implements IGraphicsContainer.Reset
            ElementPosition = 0
        End Sub

        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If ElementPosition >= GraphicElements.Count Then Return Nothing
            ElementPosition += 1
            Return GraphicElements(ElementPosition - 1)
        End Function
    End Class

#End Region

End Namespace
