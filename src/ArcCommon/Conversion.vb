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
            ' A copy, so the caller's envelope is not projected.
            envelope = envelope.Envelope
            envelope.SpatialReference = mapControl.SpatialReference
            If inWGS84 Then
                envelope.Project(Wgs84())
            End If

            Dim extents As New Extent()
            extents.MinX = envelope.XMin
            extents.MinY = envelope.YMin
            extents.MaxX = envelope.XMax
            extents.MaxY = envelope.YMax
            Return extents
        End Function

        Public Shared Function ToEnvelope(ByVal extents As Extent, ByVal mapControl As IMapControl2, ByVal inWGS84 As Boolean) As IEnvelope
            Dim envelope As IEnvelope = New Envelope
            envelope.PutCoords(extents.MinX, extents.MinY, extents.MaxX, extents.MaxY)
            If inWGS84 Then
                envelope.SpatialReference = Wgs84()
                envelope.Project(mapControl.SpatialReference)
            End If
            envelope.SpatialReference = mapControl.SpatialReference
            Return envelope
        End Function

        ''' <summary>
        ''' WGS 84, which the extents are in when inWGS84 is set. A map of unknown system takes them
        ''' as they are.
        ''' </summary>
        Friend Shared Function Wgs84() As ISpatialReference
            Dim factory As ISpatialReferenceFactory = New SpatialReferenceEnvironment
            Return factory.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
        End Function
    End Class
End Namespace
