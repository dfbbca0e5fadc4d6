' Tests how the plug-in's map control handles coordinate systems, using controls built behind the
' licence check. MapOf writes a one-layer shapefile, puts the layer on the embedded AxMapControl
' and runs the add-layer dialog's last step, so the map takes that layer's reference and extent.
' Ax and View reach that embedded control and its current extent for checks the wrapper does not
' expose. The tests check projection names and units, view extents set and read in WGS 84, the
' mouse readout, and switching the reference through the projection dialog.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.BusinessLayer.Spatial

Public Class CoordinateSystemTests

    ' A map after the add-layer dialog's last step, its one layer a square near 15°E 45°N: 10 km in
    ' UTM zone 33N, or 1° in WGS 84.
    Private Shared Function MapOf(ByVal projected As Boolean) As Tools.MapControl
        Dim shp As String = If(projected,
            TestData.MakeShapefile(TestData.NewFolder(), "utm", TestData.Utm33Wkt, TestData.Box(500000, 5000000, 510000, 5010000)),
            TestData.MakeShapefile(TestData.NewFolder(), "wgs", TestData.Wgs84Wkt, TestData.Box(15, 45, 16, 46)))
        Dim control = BehindLicence.CreateMapControl()
        ' The layer goes straight onto the embedded control; ActivateAddLayerDialog then takes the
        ' map's reference and extent from it, as the first test checks.
        Ax(control).AddLayer(New FeatureLayer With {.FeatureClass = New ShapefileFeatureClass(shp)})
        control.UseNativeInterface = False
        control.ActivateAddLayerDialog()
        Return control
    End Function

    Private Shared Function Ax(ByVal control As Tools.MapControl) As AxMapControl
        ' Single throws unless the wrapper holds exactly one AxMapControl among its direct child
        ' controls.
        Return control.Controls.OfType(Of AxMapControl)().Single()
    End Function

    Private Shared Function View(ByVal control As Tools.MapControl) As ESRI.ArcGIS.Geometry.IEnvelope
        Return Ax(control).Extent
    End Function

    <Fact>
    Public Sub AddLayerDialogGivesTheMapTheTopLayersReferenceAndExtent()
        Using control = MapOf(True)
            Assert.Equal("WGS 84 / UTM zone 33N", Ax(control).SpatialReference.Name)
            ' The layer's extent with a tenth of its size added on each side.
            Dim extent = View(control)
            ' The layer is 10000 m wide, so 1000 m is added on each side: 500000 - 1000 = 499000
            ' and 510000 + 1000 = 511000, and the same in Y.
            Assert.Equal({499000.0, 4999000, 511000, 5011000}, {extent.XMin, extent.YMin, extent.XMax, extent.YMax})
        End Using
    End Sub

    <Fact>
    Public Sub ProjectionNameTypeAndUnitsOfBothMaps()
        Using utm = MapOf(True), wgs = MapOf(False)
            Assert.Equal("WGS 84 / UTM zone 33N", utm.ProjectionName)
            Assert.True(utm.IsProjected)
            Assert.Equal(CoordinateSystemType.Projected, utm.GetCoordinateSystem())
            Assert.Equal(Unit.UnitTypes.Meters, utm.GetCoordinateUnits())
            Assert.Equal("WGS 84", wgs.ProjectionName)
            Assert.False(wgs.IsProjected)
            Assert.Equal(CoordinateSystemType.Unprojected, wgs.GetCoordinateSystem())
            Assert.Equal(Unit.UnitTypes.DecimalDegrees, wgs.GetCoordinateUnits())
        End Using
    End Sub

    <Fact>
    Public Sub ViewExtentsAreGotAndSetInWgs84()
        Using utm = MapOf(True), wgs = MapOf(False)
            Dim extents = utm.GetViewExtents()
            ' The third argument is the number of decimal places compared: the UTM view centre
            ' (505000, 5005000) comes back in degrees as about 15.06, 45.2.
            Assert.Equal(15.06, (extents.MinX + extents.MaxX) / 2, 2)
            Assert.Equal(45.2, (extents.MinY + extents.MaxY) / 2, 2)

            ' The WGS 84 box is converted to UTM; 16°E is 1° east of the zone's 15°E central
            ' meridian, about 77 km at 46°N, so XMin falls near 577000.
            Assert.True(utm.SetViewExtents(New Extent With {.MinX = 16, .MinY = 46, .MaxX = 16.1, .MaxY = 46.1}))
            Assert.InRange(View(utm).XMin, 577000, 579000)
            extents = utm.GetViewExtents()
            ' Reading the extent back after setting it gives the requested centre to three places,
            ' so the conversion round-trips.
            Assert.Equal(16.05, (extents.MinX + extents.MaxX) / 2, 3)
            Assert.Equal(46.05, (extents.MinY + extents.MaxY) / 2, 3)

            ' Same centre, other size: the view stays.
            wgs.SetViewExtents(New Extent With {.MinX = 15, .MinY = 45, .MaxX = 16, .MaxY = 46})
            ' The add-layer step left this view at 14.9 to 16.1, centre 15.5; the requested box
            ' has the same centre but is 1° wide, and the width stays 1.2.
            Assert.Equal(1.2, View(wgs).Width, 6)
        End Using
    End Sub

    <Fact>
    Public Sub MouseMoveSetsTheReadout()
        Using utm = MapOf(True), wgs = MapOf(False)
            Dim readouts As New List(Of String)
            AddHandler utm.CoordinateReadoutChanged, Sub(sender, readout) readouts.Add(readout)
            AddHandler wgs.CoordinateReadoutChanged, Sub(sender, readout) readouts.Add(readout)
            ' The top left corner of the view.
            BehindLicence.Run(Ax(utm), "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
            BehindLicence.Run(Ax(wgs), "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
            ' The UTM readout carries its unit name, the degree readout has none: 499000, 5011000
            ' from the first test's extent, and 14.9, 46.1 for the WGS view.
            Assert.Equal({"499000, 5011000 Meters", "14.9, 46.1"}, readouts)
        End Using
    End Sub

    <Fact>
    Public Sub ProjectionDialogChangesTheMapsReference()
        Using utm = MapOf(True)
            ' The modal dialog is answered from a timer while ActivateProjectionManagerDialog waits.
            Dim preselected As Object = Nothing
            ' This must be set up before the dialog call below, since that call does not return
            ' until the modal dialog is closed; the handler fails unless the dialog holds exactly
            ' one ListBox.
            WhenShown(Of ProjectionManagerDialog)(Sub(dialog)
                                       Dim list = dialog.Controls.OfType(Of ListBox)().Single()
                                       preselected = list.SelectedItem
                                       list.SelectedItem = "WGS 84"
                                       dialog.AcceptButton.PerformClick()
                                   End Sub)
            utm.ActivateProjectionManagerDialog()
            ' The dialog opens with the map's current reference already selected.
            Assert.Equal("WGS 84 / UTM zone 33N", preselected)
            Assert.Equal("WGS 84", utm.ProjectionName)
            Assert.False(utm.IsProjected)
            ' The view stays on the same area, now in degrees.
            Assert.Equal(15.06, (View(utm).XMin + View(utm).XMax) / 2, 2)
        End Using
    End Sub

End Class
