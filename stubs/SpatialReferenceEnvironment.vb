' Stand-in for ArcObjects (ArcGIS Engine) spatial reference factory: makes the coordinate systems
' the plug-in asks for by code (WGS 84 and its UTM zones) through ProjNET. It is not the engine.
Imports ProjNet.CoordinateSystems

Namespace ESRI.ArcGIS.Geometry

    ' Values are EPSG codes.
    Public Enum esriSRGeoCSType
        esriSRGeoCS_WGS1984 = 4326
    End Enum

    ' Values are EPSG codes; the other UTM zones follow their first one (zone 1 + n - 1).
    Public Enum esriSRProjCSType
        esriSRProjCS_WGS1984UTM_1N = 32601
        esriSRProjCS_WGS1984UTM_1S = 32701
    End Enum

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem
        Function CreateProjectedCoordinateSystem(pcsType As Integer) As IProjectedCoordinateSystem
    End Interface

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory

        Public Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            If gcsType <> esriSRGeoCSType.esriSRGeoCS_WGS1984 Then Throw New ArgumentException("No geographic coordinate system " & gcsType)
            Return New GeographicCoordinateSystemClass(GeographicCoordinateSystem.WGS84)
        End Function

        Public Function CreateProjectedCoordinateSystem(pcsType As Integer) As IProjectedCoordinateSystem Implements ISpatialReferenceFactory.CreateProjectedCoordinateSystem
            Dim zone As Integer = pcsType Mod 100
            Dim hemisphere As Integer = pcsType - zone
            If zone < 1 OrElse zone > 60 OrElse (hemisphere <> 32600 AndAlso hemisphere <> 32700) Then
                Throw New ArgumentException("No projected coordinate system " & pcsType)
            End If
            Return New ProjectedCoordinateSystemClass(ProjectedCoordinateSystem.WGS84_UTM(zone, hemisphere = 32600))
        End Function
    End Class

End Namespace
