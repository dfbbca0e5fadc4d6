''' <summary>
''' The layer manager dialog: the map's feature layers as a checked tree, with a context menu to
''' check or uncheck them all. LayerManagementControler binds it to the map.
''' </summary>
Public Class LayerManagement
    Inherits Form

    Public ReadOnly Treeview As New TreeView
    Public ReadOnly SelectionMenu As New ContextMenuStrip

    Public Sub New()
        Dim buttonApply As New Button With {.Text = "Apply", .Enabled = False, .Dock = DockStyle.Right}
        Dim buttonCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        buttons.Controls.Add(buttonApply)
        buttons.Controls.Add(buttonCancel)

        SelectionMenu.Items.Add(New ToolStripMenuItem("Select all"))
        SelectionMenu.Items.Add(New ToolStripMenuItem("Unselect all"))
        Treeview.CheckBoxes = True
        Treeview.Dock = DockStyle.Fill
        Treeview.ContextMenuStrip = SelectionMenu

        Me.Text = "Layer Manager"
        Me.Size = New Size(320, 400)
        Me.Controls.Add(Treeview)
        Me.Controls.Add(buttons)
        Me.AcceptButton = buttonApply
        Me.CancelButton = buttonCancel
    End Sub

End Class
