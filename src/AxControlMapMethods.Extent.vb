Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry

Partial Public Class AxControlMapMethods

    ''' <summary>
    ''' The extent that shows everything the identify tool has drawn or selected on the map.
    ''' </summary>
    Public Shared Function GetMaximumExtent(ByVal mapControl As IMapControl2) As IEnvelope
        Throw New NotImplementedException("issue 7")
    End Function

End Class
