Imports Galrono.Compass.Map.Arccommon
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports System.Windows.Forms
Imports Galrono.Compass.Map.Arccommon.Proxy

Namespace Tools.Attribute
''' <summary>
''' Declares no members.
''' </summary>
Public Class IdentifyAttributes

End Class
End Namespace
