Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry
Imports Galrono.Compass.BusinessLayer.Spatial

Namespace Global.Galrono.Compass.Map.Arccommon.Conversion
    ''' <summary>
    ''' Converts between ArcObjects envelopes and Compass extents. With inWGS84 the extent is in
    ''' WGS 84 degrees; otherwise it is in the map's own coordinates.
    ''' </summary>
    Public NotInheritable Class Extents

        Private Sub New()
        End Sub

        Public Shared Function ToExtents(ByVal envelope As IEnvelope, ByVal mapControl As IMapControl2, ByVal inWGS84 As Boolean) As Extent
            CheckUnprojected(mapControl, inWGS84)

            Dim extents As New Extent()
            extents.MinX = envelope.XMin
            extents.MinY = envelope.YMin
            extents.MaxX = envelope.XMax
            extents.MaxY = envelope.YMax
            Return extents
        End Function

        Public Shared Function ToEnvelope(ByVal extents As Extent, ByVal mapControl As IMapControl2, ByVal inWGS84 As Boolean) As IEnvelope
            CheckUnprojected(mapControl, inWGS84)

            Dim envelope As IEnvelope = New Envelope
            envelope.PutCoords(extents.MinX, extents.MinY, extents.MaxX, extents.MaxY)
            envelope.SpatialReference = mapControl.SpatialReference
            Return envelope
        End Function

        ''' <summary>
        ''' WGS 84 extents of a projected map need projecting, which is not done yet.
        ''' </summary>
        Private Shared Sub CheckUnprojected(ByVal mapControl As IMapControl2, ByVal inWGS84 As Boolean)
            If inWGS84 AndAlso TypeOf mapControl.SpatialReference Is IProjectedCoordinateSystem Then
                Throw New NotImplementedException("issue 8")
            End If
        End Sub
    End Class
End Namespace
