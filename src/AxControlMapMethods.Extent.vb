Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry

Partial Public Class AxControlMapMethods

    ''' <summary>
    ''' The extent that shows everything the identify tool has drawn or selected on the map: the
    ''' visible extent, grown to take in the graphics of the map's graphics layers (where
    ''' SelectSites draws the hit shape).
    ''' </summary>
    Public Shared Function GetMaximumExtent(ByVal mapControl As IMapControl2) As IEnvelope
        Dim extent As IEnvelope = mapControl.Extent
        For index As Integer = 0 To mapControl.LayerCount - 1
            Dim container As IGraphicsContainer = TryCast(mapControl.Layer(index), IGraphicsContainer)
            If container Is Nothing OrElse Not TypeOf container Is IGraphicsLayer Then Continue For
            container.Reset()
            Dim element As IElement = container.Next
            While element IsNot Nothing
                If element.Geometry IsNot Nothing Then extent.Union(element.Geometry.Envelope)
                element = container.Next
            End While
        Next
        Return extent
    End Function

End Class
