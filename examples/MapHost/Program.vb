' Builds a single window around the plug-in's map control: a tool strip whose buttons each switch
' on one of the control's tools or dialogs, and a status strip that shows the control's coordinate
' readout. If creating the control throws, the window still opens and shows the error text where
' the map would be.
Imports Galrono.Compass.Map.ArcEngine

''' <summary>
''' A short host: puts the plug-in's map control on a form, with a tool strip whose buttons call the
''' control's Activate members.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Dim form As New Form With {.Text = "Compass map host", .Size = New Size(800, 600)}
        ' Created before the Try so that both the readout handler and the failure path write to
        ' the same label.
        Dim status As New StatusStrip
        Dim statusText As New ToolStripStatusLabel
        status.Items.Add(statusText)

        Try
            Dim mapControl As New Tools.MapControl With {.Dock = DockStyle.Fill}
            Dim tools As New ToolStrip
            tools.Items.Add("Zoom in", Nothing, Sub() mapControl.ActivateZoomInTool())
            tools.Items.Add("Zoom out", Nothing, Sub() mapControl.ActivateZoomOutTool())
            tools.Items.Add("Full extent", Nothing, Sub() mapControl.ActivateZoomExtentsTool())
            tools.Items.Add("Pan", Nothing, Sub() mapControl.ActivatePanTool())
            tools.Items.Add("Identify", Nothing, Sub() mapControl.ActivateInformationTool())
            tools.Items.Add("Select", Nothing, Sub() mapControl.ActivateSelectionTool())
            tools.Items.Add("Point", Nothing, Sub() mapControl.ActivateDrawPointTool())
            tools.Items.Add("Line", Nothing, Sub() mapControl.ActivateDrawLineTool())
            tools.Items.Add("Area", Nothing, Sub() mapControl.ActivateDrawAreaTool())
            tools.Items.Add("Bounds", Nothing, Sub() mapControl.ActivateDrawDatasetBounds())
            tools.Items.Add("Clear", Nothing, Sub() mapControl.ActivateClearSpatialReference())
            tools.Items.Add("Add data", Nothing, Sub() mapControl.ActivateAddLayerDialog())
            tools.Items.Add("Layers", Nothing, Sub() mapControl.ActivateLayerManagerDialog())
            tools.Items.Add("Projection", Nothing, Sub() mapControl.ActivateProjectionManagerDialog())
            tools.Items.Add("Index map", Nothing, Sub() mapControl.ActivateLoadIndexMapDialog())
            ' Each readout the control raises replaces the status text.
            AddHandler mapControl.CoordinateReadoutChanged, Sub(sender, readout) statusText.Text = readout
            ' The fill-docked control is added before the strips because Windows Forms lays out
            ' docked controls from the last added to the first. The strips claim their edges
            ' first, and the map fills what is left.
            form.Controls.Add(mapControl)
            form.Controls.Add(tools)
        Catch ex As Exception
            ' On a machine without an ArcGIS Engine licence the control stops at its licence check.
            Dim message As String = "The map control could not start: " & ex.Message
            statusText.Text = message
            form.Controls.Add(New Label With {.Text = message, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
            Console.Error.WriteLine(message)
        End Try

        ' Added last, so it takes the bottom edge before the map or the error label is sized.
        form.Controls.Add(status)
        Application.Run(form)
    End Sub

End Module
