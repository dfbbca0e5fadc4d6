' Drives the map control's reference tools with synthetic mouse events and checks the graphics
' they leave on the map. UtmMap or Show sizes the control to 100 by 100 pixels, adds one feature
' layer per shapefile, and takes the spatial reference and extent from the first. Click sends a
' mouse-down then a mouse-up through BehindLicence.Run. Graphics walks the map's graphics
' container, and References reads the reference back in degrees or map units. Each test works
' inside one control that its Using block disposes.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports Spatial = Galrono.Compass.BusinessLayer.Spatial

Public Class ReferenceGraphicsTests

    ' UTM 33N boxes near 15°E 45°N on a 100 x 100 pixel map: a pixel is 100 m.
    Private Shared Function UtmMap(control As Tools.MapControl) As AxMapControl
        Dim folder = TestData.NewFolder()
        ' Box a spans 500000..510000 by 5000000..5010000 and box b 505000..520000 by
        ' 5005000..5012000, so they overlap and together span 500000..520000 by 5000000..5012000.
        Return Show(control, TestData.MakeShapefile(folder, "a", TestData.Utm33Wkt, TestData.Box(500000, 5000000, 510000, 5010000)),
                    TestData.MakeShapefile(folder, "b", TestData.Utm33Wkt, TestData.Box(505000, 5005000, 520000, 5012000)))
    End Function

    Private Shared Function Show(control As Tools.MapControl, ParamArray shapefiles() As String) As AxMapControl
        control.ClientSize = New Drawing.Size(100, 100)
        ' Single expects exactly one AxMapControl among the control's direct children.
        Dim ax = control.Controls.OfType(Of AxMapControl)().Single()
        For Each shapefile In shapefiles
            ax.AddLayer(New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(shapefile)})
        Next
        Dim first As IGeoDataset = New ShapefileFeatureClass(shapefiles(0))
        ' The map's spatial reference and view come from the first shapefile only; later layers
        ' are drawn in its units.
        ax.Map.SpatialReference = first.SpatialReference
        ax.Extent = first.Extent
        Return ax
    End Function

    ''' <summary>
    ''' clicks = 2 makes the event a double-click, which the line and area tests use to end a shape.
    ''' </summary>
    Private Shared Sub Click(ax As AxMapControl, x As Integer, y As Integer, Optional clicks As Integer = 1)
        Dim e As New MouseEventArgs(MouseButtons.Left, clicks, x, y, 0)
        BehindLicence.Run(ax, "OnMouseDown", e)
        BehindLicence.Run(ax, "OnMouseUp", e)
    End Sub

    Private Shared Iterator Function Graphics(ax As AxMapControl) As IEnumerable(Of IElement)
        Dim elements = CType(ax.Map, IGraphicsContainer)
        ' Reset runs each time the sequence is enumerated, so a result enumerated twice restarts
        ' from the first element both times.
        elements.Reset()
        Dim e = elements.Next()
        Do Until e Is Nothing
            Yield e
            e = elements.Next()
        Loop
    End Function

    ' GetSpatialReference after its licence check.
    Private Shared Function References(ax As AxMapControl, inWgs84 As Boolean) As Spatial.GeometryCollection
        ' inWgs84 picks degrees (True) or map units (False) for the returned coordinates.
        Return AxControlMapMethods.GetSpatialReferences(CType(ax.Object, IMapControl2), New Spatial.Reference, inWgs84).GeometryCollection
    End Function

    <Fact>
    Public Sub DrawPointLineAndAreaAddDigitisedGraphics()
        Using control = BehindLicence.CreateMapControl()
            Dim ax = UtmMap(control)
            control.ActivateDrawPointTool() : Click(ax, 50, 50)
            control.ActivateDrawLineTool()
            ' Two points, then a double-click on the last one ends the line; the area gets three
            ' points the same way.
            Click(ax, 10, 10) : Click(ax, 90, 10) : Click(ax, 90, 10, 2)
            control.ActivateDrawAreaTool()
            Click(ax, 10, 10) : Click(ax, 90, 10) : Click(ax, 50, 90) : Click(ax, 50, 90, 2)

            Dim drawn = Graphics(ax)
            Assert.All(drawn, Sub(e) Assert.Equal("SpatialReferenceGraphicsDigitised", CType(e, IElementProperties).Name))
            ' Graphics are expected in drawing order, one per tool.
            Assert.Equal({"Point", "Polyline", "Polygon"}, drawn.Select(Function(e) e.Geometry.GetType().Name))
        End Using
    End Sub

    <Fact>
    Public Sub DatasetBoundsReplaceThePrevious()
        Using control = BehindLicence.CreateMapControl()
            Dim ax = UtmMap(control)
            control.ActivateDrawDatasetBounds()
            ' Called twice, yet Single requires one graphic: the second bounds replace the first.
            control.ActivateDrawDatasetBounds()

            Dim bounds = Graphics(ax).Single()
            Assert.Equal("SpatialReferenceGraphicsBounds", CType(bounds, IElementProperties).Name)
            Dim box = bounds.Geometry.Envelope
            ' The box is the union of both layers' extents, not just the view of box a.
            Assert.Equal({500000.0, 5000000, 520000, 5012000}, {box.XMin, box.YMin, box.XMax, box.YMax})
        End Using
    End Sub

    <Fact>
    Public Sub ClearRemovesGraphicsAndSelection()
        Using control = BehindLicence.CreateMapControl()
            Dim ax = UtmMap(control)
            control.ActivateDrawPointTool() : Click(ax, 50, 50)
            control.ActivateDrawDatasetBounds()
            ' Selects feature 0 of layer 0 so the clear must also empty the map's selection.
            CType(ax.Map.Layer(0), FeatureLayer).Selection.IDs.Add(0)
            Assert.True(control.HasSpatialReference)

            control.ActivateClearSpatialReference()
            Assert.Empty(Graphics(ax))
            Assert.Equal(0, ax.Map.SelectionCount)
            Assert.False(control.HasSpatialReference)
        End Using
    End Sub

    <Fact>
    Public Sub SetAndGetSpatialReferenceInDegreesOrMapUnits()
        Using control = BehindLicence.CreateMapControl()
            Dim ax = UtmMap(control)
            ' Nothing drawn: the view, in map units.
            Assert.Equal(500000.0, References(ax, False).Single().CoordinateCollection(0).X)
            Dim reference As New Spatial.Reference
            reference.GeometryCollection.Add(New Spatial.Geometry(Spatial.SpatialReferenceType.Ring))
            ' Three coordinates in degrees; the ring is not closed.
            reference.GeometryCollection(0).CoordinateCollection.AddRange({New Spatial.Coordinate(15, 45.1), New Spatial.Coordinate(15.1, 45.1), New Spatial.Coordinate(15.1, 45.2)})

            Assert.True(control.SetSpatialReference(reference))
            Dim drawn = Graphics(ax).Single()
            Assert.Equal("SpatialReferenceGraphics", CType(drawn, IElementProperties).Name)
            Assert.True(control.HasSpatialReference)
            Dim back = References(ax, True).Single().CoordinateCollection(2)
            Assert.Equal({15.1, 45.2}, {Math.Round(back.X, 6), Math.Round(back.Y, 6)})
            Dim inMap = References(ax, False).Single().CoordinateCollection(0)
            ' 15°E is the central meridian of UTM zone 33, so longitude 15 projects to easting
            ' 500000; 45.1°N gives northing 4994059 once rounded.
            Assert.Equal({500000.0, 4994059}, {Math.Round(inMap.X), Math.Round(inMap.Y)})

            ' Given in map units, drawn where they are.
            reference.GeometryCollection(0).CoordinateCollection(0) = New Spatial.Coordinate(505000, 5005000)
            Assert.True(control.SetSpatialReference(reference, False))
            inMap = References(ax, False).Single().CoordinateCollection(0)
            ' With False the coordinate is taken as map units and comes back unchanged.
            Assert.Equal({505000.0, 5005000}, {Math.Round(inMap.X), Math.Round(inMap.Y)})
        End Using
    End Sub

    <Fact>
    Public Sub SpatialSearchIsTheDrawnReferenceElseTheView()
        Using control = BehindLicence.CreateMapControl()
            ' A WGS84 box 10..20 by 40..50 on a view 100 pixels wide, so one pixel spans 0.1
            ' degree.
            Dim ax = Show(control, TestData.MakeShapefile(TestData.NewFolder(), "w", TestData.Wgs84Wkt, TestData.Box(10, 40, 20, 50)))
            Dim view = control.GetSpatialSearch(False).Reference.GeometryCollection.Single()
            Assert.Equal(Spatial.SpatialReferenceType.Ring, view.GeometryType)
            ' With nothing drawn, the search is the view as a ring from the lower-left corner,
            ' anticlockwise.
            Assert.Equal({10.0, 40, 20, 40, 20, 50, 10, 50}, view.CoordinateCollection.SelectMany(Function(c) {c.X, c.Y}))

            control.ActivateDrawPointTool() : Click(ax, 50, 50)
            Dim drawn = control.GetSpatialSearch().Reference.GeometryCollection.Single()
            ' The point clicked at pixel 50 lies halfway across 10..20, at X 15, and takes the
            ' place of the view as the search.
            Assert.Equal(15.0, drawn.CoordinateCollection.Single().X)
        End Using
    End Sub

End Class
