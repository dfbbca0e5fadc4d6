Imports System.Collections.ObjectModel
Imports ESRI.ArcGIS.Carto

Namespace Tools.Attribute
    Partial Public Class SelectSites

        Public Sub New(ByVal layers As AttributeLayers, ByVal sites As TreeView, ByVal attributes As ListView)
            Throw New NotImplementedException("issue 7")
        End Sub

        Public Shared Function GetLayerResults(ByVal layers As AttributeLayers, ByVal querySites As Collection(Of String())) As ICollection(Of QueryResults)
            Throw New NotImplementedException("issue 7")
        End Function

        Public Shared Function GetEsriLayers(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2) As AttributeLayers
            Throw New NotImplementedException("issue 7")
        End Function

        Public Shared Function GetSupportLayers(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2) As SupportTables
            Throw New NotImplementedException("issue 7")
        End Function

    End Class
End Namespace
