Imports Galrono.Compass.Map.Arccommon
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports System.Windows.Forms
Imports Galrono.Compass.Map.Arccommon.Proxy

Namespace Tools.Attribute
''' <summary>
''' Identifies the features under a click and shows them in the information form.
''' </summary>
Public Class Identify

    Private ReadOnly MapControl As ESRI.ArcGIS.Controls.IMapControl2

    Public Sub New(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2)
        Me.MapControl = mapControl
    End Sub

    ''' <summary>
    ''' Finds the features in a ten-pixel box around the click, draws or flashes the box and shows
    ''' the features in the information form; their selection is cleared when it closes.
    ''' </summary>
    Public Sub IdentifyFeatures(ByVal x As Integer, ByVal y As Integer)
        Dim hitEnvelope As IEnvelope = CreateHitEnvelope(x, y)
        Dim selector As New AttributeSelector(Me.MapControl)
        Dim layers As AttributeLayers = selector.SelectAttributes(hitEnvelope)
        SelectSites.IdentifySites(Me.MapControl, layers, hitEnvelope)
        Using information As New FormInformationTool(layers)
            information.ShowDialog()
        End Using
        selector.ClearSelected()
    End Sub

    ''' <summary>
    ''' The map box of pixels (x - 5, y - 5) to (x + 5, y + 5).
    ''' </summary>
    Private Function CreateHitEnvelope(ByVal x As Integer, ByVal y As Integer) As IEnvelope
        Dim transformation As ESRI.ArcGIS.Display.IDisplayTransformation = Me.MapControl.ActiveView.ScreenDisplay.DisplayTransformation
        Dim hitEnvelope As IEnvelope = New Envelope
        hitEnvelope.LowerLeft = transformation.ToMapPoint(x - 5, y + 5)
        hitEnvelope.UpperRight = transformation.ToMapPoint(x + 5, y - 5)
        hitEnvelope.SpatialReference = Me.MapControl.SpatialReference
        Return hitEnvelope
    End Function

End Class
End Namespace
