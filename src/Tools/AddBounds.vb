Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports Galrono.Compass.Map.Arccommon

Namespace Tools
    ''' <summary>
    ''' Draws one red envelope around the combined extent of every geodataset layer, replacing the
    ''' previous bounds graphic.
    ''' </summary>
    Friend Class AddBounds
        Inherits ArcEngine

        Private UnionEnvelope As IEnvelope

#Region "Overloads"

        ''' <summary>
        ''' On click
        ''' 1)deletegraphics selection graphics
        ''' 2)Find the union of objects
        ''' 3) Add an envelope innr a layer.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub OnClick()
            Dim selectionColour As IRgbColor
            selectionColour = New RgbColor
            selectionColour.Red = 255
            'delete all bounds graphics
            GraphicOperations.DeleteGraphics(SpatialRefGraphicsBounds, Me.MapControl.ActiveView)
            'create a new empty envelope.
            Me.UnionEnvelope = New Envelope
            'Iterate layers and find the union of objects
            Dim index As Integer
            For index = 0 To Me.MapControl.Map.LayerCount - 1
                Me.ProcessLayer(Me.MapControl.Map.Layer(index))
            Next
            AxControlMapMethods.CreateSpatialReferences(Me.UnionEnvelope, Me.MapControl, SpatialRefGraphicsBounds, selectionColour)
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Recurses into groups; other layers count only if they are geodatasets. Example: extents
        ''' (0,0)-(10,10) and (5,5)-(20,15) give (0,0)-(20,15).
        ''' </summary>
        Private Sub ProcessLayer(ByVal layer As ILayer)
            Dim compositeLayer As ICompositeLayer
            Dim index As Integer
            Dim geodataset As IGeoDataset

            Try
                'If group, then go into group
                If TypeOf layer Is IGroupLayer Then
                    compositeLayer = DirectCast(layer, ICompositeLayer)
                    For index = 0 To compositeLayer.Count - 1
                        Me.ProcessLayer(compositeLayer.Layer(index))
                    Next
                ElseIf TypeOf layer Is IGeoDataset Then
                    geodataset = DirectCast(layer, IGeoDataset)
                    Me.UnionEnvelope.Union(geodataset.Extent)
                End If
                Return
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region
    End Class
End Namespace
