Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Collections
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace Tools.Attribute
    Partial Public Class SelectSites

#Region "Events"
        'Flash Shape
        ''' <summary>
        ''' flash shape event
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <remarks></remarks>
        Public Delegate Sub FlashShapeEventHandler(ByVal shape As IGeometry)
        ''' <summary>
        ''' This event is shared, so every subscriber receives it and stays referenced until
        ''' removed. IdentifyTool removes its handler in Deactivate.
        ''' </summary>
        Public Shared Event FlashShape As FlashShapeEventHandler
        Private Shared Sub OnFlashShape(ByVal shape As IGeometry)
            RaiseEvent FlashShape(shape)
        End Sub
#End Region

#Region "Class methods"

        ''' <summary>
        ''' Identify all sites using a hit envelopes geometry
        ''' </summary>
        ''' <param name="mapcontrol"></param>
        ''' <param name="layers"></param>
        ''' <param name="hitEnvelope"></param>
        ''' <remarks></remarks>
        Public Shared Sub IdentifySites(ByVal mapcontrol As ESRI.ArcGIS.Controls.IMapControl2, ByVal layers As AttributeLayers, ByVal hitEnvelope As IEnvelope)
            ' For each query result, the hit envelope is either drawn as a graphic (layer in the
            ' tool's list) or flashed. Layers missing from PreserveToolList are shown again. The
            ' map is then zoomed once.
            Dim layer As ILayer
            Dim esriLayers As AttributeLayers
            Dim querySites As New Collection(Of String())
            Dim queryResults As ICollection(Of QueryResults)
            Dim supportLayers As SupportTables

            Try

                'Get All the query results
                queryResults = SelectSites.GetLayerResults(layers, querySites)
                'Get access to the ESRI Layers and support tables.
                esriLayers = SelectSites.GetEsriLayers(mapcontrol)
                supportLayers = SelectSites.GetSupportLayers(mapcontrol)



                For Each result As QueryResults In queryResults
                    'Add the graphic to the layer
                    layer = SelectSites.GetLayer(esriLayers, result)
                    If SelectSites.IsVisibleOnMap(layers, layer) Then
                        'Add a graphic to the feature Layer
                        SelectSites.AddGraphicToLayer(hitEnvelope, mapcontrol)
                    Else
                        'Flash the shape that is selected on the selection tool.
                        If Not hitEnvelope Is Nothing Then
                            SelectSites.OnFlashShape(hitEnvelope)
                        End If
                    End If
                    'Select a layer which is hidden.
                    If layer IsNot Nothing AndAlso SelectSites.IsHiddenLayer(layers, layer) Then
                        SelectSites.ReloadLayer(mapcontrol.Map, layer)
                    End If
                Next

                'Zoom to the extent of the selected graphics. 
                mapcontrol.Extent = AxControlMapMethods.GetMaximumExtent(mapcontrol)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Get the layer
        ''' </summary>
        ''' <param name="layers"></param>
        ''' <param name="result"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function GetLayer(ByVal layers As AttributeLayers, ByVal result As QueryResults) As ILayer
            Dim layer As ILayer = Nothing
            ' Matching is by name only, so with duplicate names the first feature layer in the
            ' list wins.
            For Each candidateLayer As ILayer In layers
                Dim featureLayer As ESRI.ArcGIS.Carto.IFeatureLayer = TryCast(candidateLayer, ESRI.ArcGIS.Carto.IFeatureLayer)
                If Not featureLayer Is Nothing Then
                    If featureLayer.Name = result.LayerName Then
                        layer = featureLayer
                        Exit For
                    End If
                End If
            Next

            Return layer
        End Function

        ''' <summary>
        ''' Find out if we are visible on the map
        ''' </summary>
        ''' <param name="layerArrayList"></param>
        ''' <param name="layer"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function IsVisibleOnMap(ByVal layerArrayList As AttributeLayers, ByVal layer As ILayer) As Boolean
            Return layerArrayList.Contains(DirectCast(layer, ILayer))
        End Function

        ''' <summary>
        ''' Reload the layer
        ''' </summary>
        ''' <param name="map"></param>
        ''' <param name="layer"></param>
        ''' <remarks></remarks>
        Private Shared Sub ReloadLayer(ByVal map As IMap, ByVal layer As ILayer)
            Try
                If Not map Is Nothing Then
                    ' A Nothing map does nothing. Otherwise the layer is made visible.
                    layer.Visible = True
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        ''' <summary>
        ''' Check whether the layer is not kept in the tool list
        ''' </summary>
        ''' <param name="layerArrayList"></param>
        ''' <param name="layer"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function IsHiddenLayer(ByVal layerArrayList As AttributeLayers, ByVal layer As ILayer) As Boolean
            If layerArrayList Is Nothing Then Throw New ArgumentNullException("layers cannot be missing.")
            If layer Is Nothing Then Throw New ArgumentNullException("layer cannot be null.")
            Dim featureLayer As IFeatureLayer = TryCast(layer, IFeatureLayer)
            ' if this layer is not visible then you cannot select a feature.
            Return Not layerArrayList.PreserveToolList.Contains(featureLayer)
        End Function

#Region "Add Graphic"

        ''' <summary>
        ''' Add a graphic tot he top of the layerstack.
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <param name="mapcontrol"></param>
        ''' <remarks></remarks>
        Private Shared Sub AddGraphicToLayer(ByVal shape As IGeometry, ByVal mapcontrol As ESRI.ArcGIS.Controls.IMapControl2)
            SelectSites.AttachGraphicsToLayer(shape, mapcontrol)
        End Sub

        ''' <summary>
        ''' AttachGraphicsToLayer
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <remarks></remarks>
        Private Shared Sub AttachGraphicsToLayer(ByVal shape As IGeometry, ByVal mapcontrol As ESRI.ArcGIS.Controls.IMapControl2)
            Dim graphicLayer As IGraphicsLayer
            Dim graphicContainer As IGraphicsContainer
            Dim element As ESRI.ArcGIS.Carto.IElement
            Dim markerElement As ESRI.ArcGIS.Carto.IMarkerElement
            Dim lineElement As ESRI.ArcGIS.Carto.ILineElement
            Dim polygonElement As ESRI.ArcGIS.Carto.IPolygonElement

            Dim simpleLineSymbol As ESRI.ArcGIS.Display.ISimpleLineSymbol
            Dim simpleFillSymbol As ESRI.ArcGIS.Display.ISimpleFillSymbol

            element = Nothing
            graphicLayer = Nothing
            graphicContainer = Nothing
            markerElement = Nothing
            lineElement = Nothing
            polygonElement = Nothing

            Try

                ' A null shape throws. An empty shape returns before the graphics layer is
                ' touched, so existing graphics survive.
                If shape Is Nothing Then Throw New ArgumentNullException("shape cannot be null.")

                'Canot add an empty shape to the graphics container
                If shape.IsEmpty Then Return
                'A graphic cannot be on the bottom of the layer
                graphicLayer = SelectSites.GetGraphicsLayer(mapcontrol.Map)
                If graphicLayer Is Nothing Then Throw New ArgumentNullException("graphicsLayer cannot be null")
                graphicContainer = DirectCast(graphicLayer, IGraphicsContainer)
                ' Every element in the graphics layer is removed, not only earlier shapes from
                ' this tool.
                graphicContainer.DeleteAllElements()

                ' Tested in order point, polyline, polygon (an envelope counts as a polygon). Any
                ' other geometry throws IndexOutOfRangeException after the container has already
                ' been cleared.
                If SelectSites.IsPoint(shape) Then

                    'Marker Element
                    markerElement = New MarkerElement
                    element = DirectCast(markerElement, ESRI.ArcGIS.Carto.IElement)
                    element.Geometry = shape
                    ' The second argument is the z-order.
                    graphicContainer.AddElement(element, 0)

                ElseIf SelectSites.IsLine(shape) Then
                    ' Create a red colour.
                    Dim red As ESRI.ArcGIS.Display.IRgbColor = New ESRI.ArcGIS.Display.RgbColorClass
                    red.Red = 255

                    'Line Element
                    lineElement = New LineElement
                    element = DirectCast(lineElement, ESRI.ArcGIS.Carto.IElement)
                    element.Geometry = shape
                    simpleLineSymbol = New ESRI.ArcGIS.Display.SimpleLineSymbolClass
                    simpleLineSymbol.Color = red
                    lineElement.Symbol = simpleLineSymbol

                    graphicContainer.AddElement(element, 0)

                ElseIf SelectSites.IsRegion(shape) Then
                    ' Create a green colour.
                    Dim green As ESRI.ArcGIS.Display.IRgbColor = New ESRI.ArcGIS.Display.RgbColorClass
                    green.Green = 255

                    'PolygonElement
                    polygonElement = New PolygonElement
                    element = DirectCast(polygonElement, ESRI.ArcGIS.Carto.IElement)
                    element.Geometry = shape

                    'Set simple fill symbol properties.
                    simpleFillSymbol = DirectCast(polygonElement, IFillShapeElement).Symbol
                    simpleFillSymbol.Color = green
                    DirectCast(polygonElement, IFillShapeElement).Symbol = simpleFillSymbol

                    graphicContainer.AddElement(element, 0)

                Else
                    Throw New IndexOutOfRangeException("shape")
                End If

                ' Refresh so the new element is drawn.
                mapcontrol.Refresh()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' check if shape is a point
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function IsPoint(ByVal shape As IGeometry) As Boolean
            If shape Is Nothing Then Throw New ArgumentNullException("shape")
            ' The test is on the implemented interface, not on GeometryType.
            Dim point As IPoint = TryCast(shape, IPoint)
            If Not point Is Nothing Then Return True
            Return False
        End Function

        ''' <summary>
        ''' check if shape is a line 
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function IsLine(ByVal shape As IGeometry) As Boolean
            If shape Is Nothing Then Throw New ArgumentNullException("shape")
            Dim polyline As IPolyline = TryCast(shape, IPolyline)
            If Not polyline Is Nothing Then Return True
            Return False
        End Function

        ''' <summary>
        ''' check if object is a region
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function IsRegion(ByVal shape As IGeometry) As Boolean
            If shape Is Nothing Then Throw New ArgumentNullException("shape")
            Dim polygon As IPolygon = TryCast(shape, IPolygon)
            If Not polygon Is Nothing OrElse TypeOf shape Is IEnvelope Then Return True
            Return False
        End Function


        ''' <summary>
        ''' Find the first graphics layer of the map.
        ''' </summary>
        ''' <param name="map"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function GetGraphicsLayer(ByVal map As IMap) As IGraphicsLayer
            If map Is Nothing Then Throw New ArgumentNullException("map cannot be null")
            Dim layer As ILayer
            Dim graphicsLayer As IGraphicsLayer
            Dim index As Integer

            'initialise objects
            graphicsLayer = Nothing
            layer = Nothing

            ' Only top-level layers are searched, not layers inside groups. If none is a graphics
            ' layer, Nothing is returned and the caller throws.
            For index = 0 To map.LayerCount - 1
                layer = map.Layer(index)
                graphicsLayer = TryCast(layer, ESRI.ArcGIS.Carto.IGraphicsLayer)
                If Not graphicsLayer Is Nothing Then
                    Exit For
                End If
            Next

            Return graphicsLayer
        End Function


#End Region


#End Region
    End Class
End Namespace
