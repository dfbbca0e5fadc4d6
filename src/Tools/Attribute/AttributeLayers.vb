Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace Tools.Attribute
    ''' <summary>
    ''' The layers whose features an identify found, with the feature layers that were visible when
    ''' it ran.
    ''' </summary>
    Public Class AttributeLayers
        Inherits List(Of ILayer)

        Public ReadOnly PreserveToolList As New List(Of IFeatureLayer)
    End Class

    ''' <summary>
    ''' The attribute records one layer returned.
    ''' </summary>
    Public Class QueryResults
        Public Property LayerName() As String
        Public ReadOnly Property Records() As New List(Of String)
    End Class

    ''' <summary>
    ''' The map's support tables (the site information, fields and protected areas layers).
    ''' </summary>
    Public Class SupportTables
        Inherits List(Of ILayer)
    End Class

    ''' <summary>
    ''' Finds the features of the map's layers within an envelope.
    ''' </summary>
    Public Class AttributeSelector
        Private ReadOnly MapControl As ESRI.ArcGIS.Controls.IMapControl2

        Public Sub New(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2)
            Me.MapControl = mapControl
        End Sub

        ''' <summary>
        ''' Selects, in every feature layer of the map (hidden ones too), the features the envelope
        ''' meets, and returns for each layer with a hit a selection layer of the same name holding
        ''' those features; PreserveToolList holds the map's visible feature layers.
        ''' </summary>
        Public Function SelectAttributes(ByVal envelope As ESRI.ArcGIS.Geometry.IEnvelope) As AttributeLayers
            Dim found As New AttributeLayers
            Dim mapLayers As AttributeLayers = SelectSites.GetEsriLayers(Me.MapControl)
            Dim filter As ISpatialFilter = New SpatialFilterClass
            filter.Geometry = envelope
            filter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

            found.PreserveToolList.AddRange(mapLayers.PreserveToolList)
            For Each layer As ILayer In mapLayers
                Dim selection As IFeatureSelection = TryCast(layer, IFeatureSelection)
                If selection Is Nothing Then Continue For
                selection.SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultNew, False)
                If selection.SelectionSet.Count > 0 Then
                    found.Add(DirectCast(layer, IFeatureLayerDefinition).CreateSelectionLayer(layer.Name, True, Nothing, Nothing))
                End If
            Next
            Me.MapControl.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            Return found
        End Function

        Public Sub ClearSelected()
            Me.MapControl.Map.ClearSelection()
            Me.MapControl.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
        End Sub
    End Class

End Namespace
