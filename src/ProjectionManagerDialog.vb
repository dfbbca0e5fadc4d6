' Builds a list of 121 coordinate systems: WGS 84 geographic, then 60 northern and 60 southern UTM
' zones. It preselects the one whose name matches the map's current system. On OK it reprojects
' the map's visible extent into the pick before switching the map to it.
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Lets the user pick the map's coordinate system from those the engine offers: WGS 84 and its UTM
''' zones. On OK the map takes the pick, its view kept on the same area.
''' </summary>
Public Class ProjectionManagerDialog
    Inherits Form

    Private ReadOnly MapControl As IMapControl2
    Private ReadOnly Systems As New List(Of ISpatialReference)
    Private ReadOnly SystemList As New ListBox With {.Dock = DockStyle.Fill}
    Private WithEvents ButtonOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}

    Public Sub New(ByVal mapControl As IMapControl2)
        Me.MapControl = mapControl

        Dim factory As ISpatialReferenceFactory = New SpatialReferenceEnvironment
        Systems.Add(factory.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984))
        For zone As Integer = 0 To 59
            ' Each zone's code is the zone 1 North code plus the offset, so this relies on the
            ' zone codes running consecutively; the southern loop does the same from zone 1 South.
            Systems.Add(factory.CreateProjectedCoordinateSystem(esriSRProjCSType.esriSRProjCS_WGS1984UTM_1N + zone))
        Next
        For zone As Integer = 0 To 59
            Systems.Add(factory.CreateProjectedCoordinateSystem(esriSRProjCSType.esriSRProjCS_WGS1984UTM_1S + zone))
        Next
        For Each system As ISpatialReference In Systems
            SystemList.Items.Add(system.Name)
            ' Selection is by name, and the index is that of the item just added. With no map
            ' system nothing is selected, and OK then changes nothing.
            If mapControl.SpatialReference IsNot Nothing AndAlso system.Name = mapControl.SpatialReference.Name Then
                SystemList.SelectedIndex = SystemList.Items.Count - 1
            End If
        Next

        Dim buttonCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        buttons.Controls.Add(ButtonOK)
        buttons.Controls.Add(buttonCancel)

        Me.Text = "Projection"
        Me.Size = New Size(320, 400)
        Me.Controls.Add(SystemList)
        Me.Controls.Add(buttons)
        Me.AcceptButton = ButtonOK
        Me.CancelButton = buttonCancel
    End Sub

    Public Overloads Shared Sub Show(ByVal mapControl As IMapControl2)
        Using dialog As New ProjectionManagerDialog(mapControl)
            dialog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The map takes the picked system; its view is projected into it.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        ' With nothing picked the handler returns, yet the dialog still closes because the button
        ' carries DialogResult.OK.
        If SystemList.SelectedIndex < 0 Then Return
        Dim picked As ISpatialReference = Systems(SystemList.SelectedIndex)
        Dim extent As IEnvelope = MapControl.Extent
        ' The extent is labelled with the map's current system first so Project knows what it
        ' converts from. The map then takes the new system before the converted extent is
        ' assigned.
        extent.SpatialReference = MapControl.SpatialReference
        extent.Project(picked)
        MapControl.SpatialReference = picked
        MapControl.Extent = extent
        MapControl.Refresh()
    End Sub

End Class
