Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports System.Windows.Forms

''' <summary>
''' Sets the map control's spatial reference from the first layer so the map is drawn in its data's
''' reference.
''' </summary>
Public Class SetMapSpatialReference

    Private ArcMapMapControl As IMapControl2
    ''' <summary>
    ''' Constructor - as arcengine is always datum aware, it is therefore necessary to ensure
    ''' that the spatialreference of the map is set to the underlying data.
    ''' </summary>
    ''' <param name="mapControl"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2)
        Me.ArcMapMapControl = mapControl
        'initially set the spatial reference to the firstLayer
        If Me.ArcMapMapControl.LayerCount > 0 Then
            Me.SetSpatialReferenceFromLayer(Me.ArcMapMapControl.Layer(0))
        End If
    End Sub


    ''' <summary>
    ''' Returns True only for a feature layer. A raster sets the reference but returns False, so
    ''' within a group a later feature layer replaces it. A group always returns False, so an
    ''' enclosing group keeps searching.
    ''' </summary>
    Private Function SetSpatialReferenceFromLayer(ByVal layer As ILayer) As Boolean
        Dim featureLayer As IFeatureLayer
        Dim featureClass As IFeatureClass
        Dim compositeLayer As ICompositeLayer
        Dim index As Integer
        Dim geodataset As IGeoDataset

        If TypeOf layer Is IFeatureLayer Then
            featureLayer = DirectCast(layer, IFeatureLayer)

            featureClass = featureLayer.FeatureClass
            geodataset = DirectCast(featureClass, IGeoDataset)
            Me.ArcMapMapControl.SpatialReference = geodataset.SpatialReference
            ' The extent is reset only for feature layers, not rasters.
            Me.ArcMapMapControl.Extent = Me.ArcMapMapControl.FullExtent

            Return True
        ElseIf TypeOf layer Is IGroupLayer Then
            compositeLayer = DirectCast(layer, ICompositeLayer)
            For index = 0 To compositeLayer.Count - 1
                If Me.SetSpatialReferenceFromLayer(compositeLayer.Layer(index)) Then
                    Exit For
                End If
            Next
        ElseIf TypeOf layer Is IRasterLayer Then
            geodataset = DirectCast(layer, IGeoDataset)
            Me.ArcMapMapControl.SpatialReference = geodataset.SpatialReference
        End If

    End Function

End Class
