Imports System.Collections.Generic
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Controls

Imports Galrono.Compass.Map
Imports Galrono.Compass.Map.Arccommon
Imports Galrono.Compass.Map.Arccommon.SpatialReference
Imports Galrono.Compass.BusinessLayer.Spatial

Imports Galrono.Compass.Map.ArcEngine.ArcMapScreenEnumerators.ScreenFunction


Public Class AxControlMapMethods

#Region "Spatial Reference Methods "

    ''' <summary>
    ''' Returns a new Reference holding the geometries built from the envelope.
    ''' </summary>
    Public Shared Function MapExtentToReference(ByVal envelope As IEnvelope) As Reference
        Dim Reference As Reference = New Reference()
        Reference.GeometryCollection.AddRange(MapExtentToGeometries(envelope))

        Return Reference
    End Function

    Public Shared Function MapExtentToGeometries(ByVal envelope As IEnvelope, Optional ByVal inWGS84 As Boolean = True) As GeometryCollection
        ' - Create an AO Polygon 
        ' - Translate AO res Geom 2 Geometry 
        ' Uses the default transformation for the envelope's own spatial reference.
        Dim ESRITransformations As New ESRITransformations(envelope.SpatialReference)

        Dim PolygonConverter As New AOGeometriesToSpatialReference(envelope, ESRITransformations.DefaultTransformation, inWGS84)
        Return PolygonConverter.CompassGeometries
    End Function

    Public Shared Function GetSpatialReferences(ByVal map As IMapControl2, ByVal reference As IReference, ByVal InWGS84 As Boolean) As IReference

        Return GetSpatialReferences(map.Map, reference, InWGS84)

    End Function

    ''' <summary>
    ''' True when the SpatialReferenceGraphics graphics yield at least one geometry. Any exception
    ''' during the lookup counts as no references.
    ''' </summary>
    Public Shared Function HasReferences(ByVal map As IMap) As Boolean

        Dim bRes As Boolean

        Dim Reference As IReference = New Reference()

        bRes = False

        Try
            GetSelectedSpatialReferences(map, Reference, True)

            If Reference.GeometryCollection.Count > 0 Then
                bRes = True
            End If


        Catch ex As Exception
            bRes = False
        End Try

        Return bRes
    End Function


    ''' <summary>
    ''' Fills reference from the tagged graphics on the map. When they give none, the visible map
    ''' extent is used instead.
    ''' </summary>
    Public Shared Function GetSpatialReferences(ByVal map As IMap, ByVal reference As IReference, ByVal InWGS84 As Boolean) As IReference
        Dim GeometryCollectionProj As GeometryCollection = New GeometryCollection()
        Dim GeometryCollection As GeometryCollection = New GeometryCollection()

        GetSelectedSpatialReferences(map, reference, InWGS84)

        ' If a spatial referenc is not generted, creat one from the whoel screne.
        If reference.GeometryCollection.Count = 0 Then

            ' The map must also implement IActiveView, or this cast fails.
            GeometryCollection = MapExtentToGeometries(CType(map, IActiveView).Extent)

            If InWGS84 Then
                reference.GeometryCollection = GeometryCollection
            Else
                GeometryCollectionProj = MapExtentToGeometries(CType(map, IActiveView).Extent, False)
                reference.GeometryCollection = GeometryCollectionProj
            End If

        End If
        Return reference
    End Function

    Public Shared Sub GetSelectedSpatialReferences(ByVal map As IMap, ByVal reference As IReference, ByVal InWGS84 As Boolean)

        ' Default lookup uses graphics tagged SpatialReferenceGraphics, of every graphics type,
        ' with selected False.
        GetSelectedSpatialReferences(map, reference, InWGS84, SpatialRefGraphics, Arccommon.SpatialReference.Elements.Graphics.All, False)

    End Sub

    Public Shared Sub GetSelectedSpatialReferences(ByVal map As IMap, ByVal reference As IReference, ByVal InWGS84 As Boolean _
        , ByVal graphictag As String, ByVal type As Arccommon.SpatialReference.Elements.Graphics, ByVal selected As Boolean)

        Dim gConLayerGraphics As ESRI.ArcGIS.Carto.IElementCollection
        Dim SelectedGraphicElements As New Arccommon.SpatialReference.Elements
        Dim ModelGeometries As New GeometryCollection()
        Dim ESRITransformations As New ESRITransformations(map.SpatialReference)
        Dim Transformation As Transformation = ESRITransformations.DefaultTransformation

        ' When no graphics match, reference is left as it was passed in.
        gConLayerGraphics = SelectedGraphicElements.SpatialReferences(graphictag, map, type, selected)

        ' Verify if any graphics have been selectted / digitised,  
        If gConLayerGraphics.Count > 0 Then

            ' We need to poulate a Geometry Collection in the Map SR for the selected graphics on the
            '   map, if the display spatial reference is not in GCS: WGS 84 
            If TypeOf (map.SpatialReference) Is IProjectedCoordinateSystem Or Not (InWGS84) Then
                ' Send them to the parser to determine the geometries.
                Dim SelectedConvertor2MapRef As New AOGeometriesToSpatialReference(gConLayerGraphics, map.SpatialReference, Transformation, False)

                ModelGeometries = SelectedConvertor2MapRef.CompassGeometries

            End If

            ' The WGS 84 conversion always runs, even when only the map-SR result is returned.
            Dim SelectedConvertor2Ref84 As New AOGeometriesToSpatialReference(gConLayerGraphics)

            ' Send them to the parser to determine the geometries.
            Dim SelectedGeometries As GeometryCollection = SelectedConvertor2Ref84.CompassGeometries


            If InWGS84 Then
                reference.GeometryCollection = SelectedGeometries
            Else
                reference.GeometryCollection = ModelGeometries
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds the geometry as a named graphic at index 0 of the map's graphics container and redraws
    ''' only its envelope. Nothing is added when no element is built.
    ''' </summary>
    Friend Shared Sub CreateSpatialReferences(ByVal geometry As ESRI.ArcGIS.Geometry.IGeometry, ByVal mapControl As IMapControl2, ByVal tag As String, ByVal SelectionColour As ESRI.ArcGIS.Display.IRgbColor)

        Dim geometryConverter As New Arccommon.SpatialReference.GeometryToGraphicElement()

        Try
            Dim graphicsContainer = CType(mapControl.Map, IGraphicsContainer)
            ' The element is built with the Digitised tag. Its Name is then set to the caller's
            ' tag.
            Dim graphicElement As ESRI.ArcGIS.Carto.IGraphicElement = geometryConverter.GetGraphicElement(geometry, SpatialRefGraphicsDigitised, SelectionColour)

            'Get the element's properties and add the tag to the element.
            If graphicElement IsNot Nothing Then
                Dim elementProperties As ESRI.ArcGIS.Carto.IElementProperties = CType(graphicElement, IElementProperties)
                elementProperties.Name = tag
                graphicsContainer.AddElement(CType(graphicElement, ESRI.ArcGIS.Carto.IElement), 0)

                'This is essential refresh the map so that the selected geometry will appear.
                mapControl.ActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGraphics, Nothing, CType(graphicElement, ESRI.ArcGIS.Carto.IElement).Geometry.Envelope)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

End Class
