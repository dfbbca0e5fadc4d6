' Lets the user select features on the map by dragging a rectangle or clicking a point. Each
' selectable feature layer that ends up with selected features then gets a red selection symbol.
' The constructor sets the cursor and colour, and OnCreate binds the map control from the hook.
' OnMouseDown performs the selection, walks the layer tree through SetSymbol and redraws only the
' selection.
Namespace Tools
    Friend Class SelectSpatialReference
        Inherits ArcEngine

        ''' <summary>
        ''' Colour used for the selection symbol; the constructor sets only its red channel, to 255.
        ''' </summary>
        Private SelectionColour As ESRI.ArcGIS.Display.IRgbColor
        Private CurrentTransformation As Galrono.Compass.Map.Arccommon.Transformation

        Sub New(ByVal Transformation As Arccommon.Transformation)
            ' The cursor is read from the embedded resource whose name is ArcEngineRootNamespace
            ' followed by "Select.cur".
            ActionCursor = New System.Windows.Forms.Cursor(Me.GetType().Assembly.GetManifestResourceStream(ArcEngineRootNamespace & "Select.cur"))
            SelectionColour = New ESRI.ArcGIS.Display.RgbColor
            SelectionColour.Red = 255
            CurrentTransformation = Transformation
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            MyBase.OnCreate(hook)

            Try
                ' CType throws InvalidCastException when the hook is not an IMapControl2, so this
                ' tool only works when a map control hosts it.
                MapControl = CType(hook, ESRI.ArcGIS.Controls.IMapControl2)
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Try
                Dim ActiveView As ESRI.ArcGIS.Carto.IActiveView = MapControl.ActiveView
                Dim Point As ESRI.ArcGIS.Geometry.IPoint
                Dim Geometry As ESRI.ArcGIS.Geometry.IGeometry
                Dim i As Integer
                Dim thisMap As ESRI.ArcGIS.Carto.IMap = ActiveView.FocusMap
                Dim SelectionEnv As ESRI.ArcGIS.Carto.ISelectionEnvironment = New ESRI.ArcGIS.Carto.SelectionEnvironment

                ' With this method each selection replaces whatever was selected before instead of
                ' adding to it.
                SelectionEnv.CombinationMethod = ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew

                Dim Envelope As ESRI.ArcGIS.Geometry.IEnvelope = MapControl.TrackRectangle()

                ' A rectangle that is empty or has zero height, such as one from a drag along a
                ' horizontal line only, is handled as a click at X, Y.
                If Not Envelope.IsEmpty AndAlso Envelope.Height > 0 Then
                    Geometry = Envelope
                    SelectionEnv.AreaSelectionMethod = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects
                Else
                    ' Screen pixels are converted to map coordinates so the point can be tested
                    ' against feature geometry.
                    Point = ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
                    Geometry = Point
                    SelectionEnv.AreaSelectionMethod = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
                End If

                ' Passing False for justOne selects every feature that meets the spatial relation,
                ' not just the first.
                thisMap.SelectByShape(Geometry, SelectionEnv, False)

                Dim SelectionSymbol As ESRI.ArcGIS.Display.ISymbol = Arccommon.GraphicOperations.SelectionSymbol(SelectionColour)

                For i = 0 To thisMap.LayerCount - 1
                    SetSymbol(SelectionSymbol, thisMap.Layer(i))
                Next

                ' Redraws only the geo-selection phase, which is enough to show the new highlights
                ' without a full refresh.
                MapControl.ActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Recurses depth-first through composite layers and applies symbol to each selectable
        ''' feature layer that holds at least one selected feature. Layers whose SelectionSet is
        ''' Nothing or empty keep their current symbol settings.
        ''' </summary>
        Private Sub SetSymbol(ByVal symbol As ESRI.ArcGIS.Display.ISymbol, ByVal layer As ESRI.ArcGIS.Carto.ILayer)
            If TypeOf layer Is ESRI.ArcGIS.Carto.ICompositeLayer Then
                Dim ComLay As ESRI.ArcGIS.Carto.ICompositeLayer = CType(layer, ESRI.ArcGIS.Carto.ICompositeLayer)
                Dim i As Integer
                For i = 0 To ComLay.Count - 1
                    SetSymbol(symbol, ComLay.Layer(i))
                Next
            ElseIf TypeOf layer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                Dim FeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer = CType(layer, ESRI.ArcGIS.Carto.IFeatureLayer)
                If FeatureLayer.Selectable Then
                    Dim featureSelection As ESRI.ArcGIS.Carto.IFeatureSelection = CType(FeatureLayer, ESRI.ArcGIS.Carto.IFeatureSelection)
                    If Not featureSelection.SelectionSet Is Nothing Then
                        If featureSelection.SelectionSet.Count > 0 Then
                            featureSelection.SelectionSymbol = symbol
                            ' Without this flag the layer ignores SelectionSymbol and draws its
                            ' selection with the default symbol.
                            featureSelection.SetSelectionSymbol = True
                        End If
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
