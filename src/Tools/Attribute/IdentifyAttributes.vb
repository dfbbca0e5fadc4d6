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

    Public Sub IdentifyFeatures(ByVal x As Integer, ByVal y As Integer)
        Throw New NotImplementedException("issue 7")
    End Sub

End Class
End Namespace
