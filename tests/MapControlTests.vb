' Checks that the map control and Operations refuse to be built normally, failing with a licence
' message, and that a control made through BehindLicence has its map, events and drop support set
' up.
Imports ESRI.ArcGIS.Controls

Public Class MapControlTests

    <Fact>
    Public Sub LicenceCheckStopsTheControlAndTheOperations()
        Dim control = Assert.ThrowsAny(Of Exception)(Function() New Tools.MapControl())
        ' Lowercasing and matching "licen" accepts both spellings, licence and license.
        Assert.Contains("licen", control.Message.ToLower())
        Dim operations = Assert.ThrowsAny(Of Exception)(Function() New External.Operations())
        Assert.Contains("licen", operations.Message.ToLower())
    End Sub

    <Fact>
    Public Sub CreateControlSetsUpTheMap()
        Using control = BehindLicence.CreateMapControl()
            Dim axMapControl = control.Controls.OfType(Of AxMapControl)().Single()
            Assert.Same(axMapControl.Map, CType(axMapControl.Object, IMapControl2).ActiveView)
            Assert.Same(axMapControl.Map, BehindLicence.GetField(control, "CurrentMap"))
            Assert.Equal("ArcEngine", control.Text)
            Assert.NotNull(control.Icon)
            Assert.True(axMapControl.OleDropEnabled)
            Assert.NotNull(BehindLicence.GetField(control, "AxmapControlEvents"))
        End Using
    End Sub

End Class
