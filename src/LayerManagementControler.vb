' Drives a layer-management form that lets the user choose which feature layers of a map are
' selectable. The constructor binds the form's buttons, tree view and selection menu to WithEvents
' fields, then fills the tree from the map. Each feature layer gets one node, checked to mirror
' its Selectable flag and nested under its group layer's node. Checking nodes or using the
' select/unselect menu changes only the tree and enables Apply. Apply writes the leaf check states
' back to the layers and disables itself again.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Public Class LayerManagementControler
    Private WithEvents LayerManagementForm As LayerManagement
    Private WithEvents ButtonCancel As Button
    Private WithEvents ButtonApply As Button
    Private WithEvents TreeView As TreeView
    Private WithEvents UnselectAllToolStripMenuItem As ToolStripMenuItem
    Private WithEvents SelectAllToolStripMenuItem As ToolStripMenuItem

    Private map As IMap
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="view"></param>
    ''' <param name="mapcontrol"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal view As LayerManagement, ByVal mapcontrol As ESRI.ArcGIS.Controls.IMapControl2)
        Me.LayerManagementForm = view
        ' The form's CancelButton and AcceptButton must be Button instances, or DirectCast throws.
        Me.ButtonCancel = DirectCast(Me.LayerManagementForm.CancelButton, Button)
        Me.ButtonApply = DirectCast(Me.LayerManagementForm.AcceptButton, Button)
        Me.TreeView = Me.LayerManagementForm.Treeview
        ' Menu order matters: item 0 is bound as select-all and item 1 as unselect-all, so
        ' reordering the form's menu swaps their handlers.
        Me.UnselectAllToolStripMenuItem = DirectCast(Me.LayerManagementForm.SelectionMenu.Items(1), ToolStripMenuItem)
        Me.SelectAllToolStripMenuItem = DirectCast(Me.LayerManagementForm.SelectionMenu.Items(0), ToolStripMenuItem)
        Me.LoadTreeView(mapcontrol)
    End Sub

    ''' <summary>
    ''' Load the tree view with all layers
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadTreeView(ByVal mapcontrol As ESRI.ArcGIS.Controls.IMapControl2)
        ' The map is kept in a field; a map control with no map leaves the tree empty.
        Me.map = mapcontrol.Map
        If Not Me.map Is Nothing Then
            Dim index As Integer
            For index = 0 To Me.map.LayerCount - 1
                Me.PopulateTreeView(Me.map.Layer(index), Nothing)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the tree depth first. A group layer's children are added to its new node before that
    ''' node is attached to the parent, or to the tree root when node is Nothing. Only feature
    ''' layers get a Tag and a check state. A group node carries no Tag, and other layer types, such
    ''' as raster layers, are skipped.
    ''' </summary>
    Private Sub PopulateTreeView(ByVal layer As ILayer, ByVal node As TreeNode)
        If TypeOf layer Is IGroupLayer Then
            Dim newnode As New TreeNode(layer.Name)
            Dim compositelayer As ICompositeLayer = DirectCast(layer, ICompositeLayer)
            Dim index As Integer
            For index = 0 To compositelayer.Count - 1
                Me.PopulateTreeView(compositelayer.Layer(index), newnode)
            Next
            If Not node Is Nothing Then
                node.Nodes.Add(newnode)
            Else
                Me.TreeView.Nodes.Add(newnode)
            End If
        ElseIf TypeOf layer Is IFeatureLayer Then
            Dim featurelayer As IFeatureLayer = DirectCast(layer, IFeatureLayer)
            Dim newnode As New TreeNode(featurelayer.Name)
            ' The Tag holds the layer itself so SetSelectable can later write the check state back
            ' to it.
            newnode.Tag = featurelayer
            newnode.Checked = featurelayer.Selectable
            If Not node Is Nothing Then
                node.Nodes.Add(newnode)
            Else
                Me.TreeView.Nodes.Add(newnode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enable the apply button to update selections
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterCheck
        ' Fires for every check change, including those made by SetChecked, so the select/unselect
        ' menu items also enable Apply.
        Me.ButtonApply.Enabled = True
    End Sub

    ''' <summary>
    '''  Sets the Selectable property of each layer from its node.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
        ' Layers are changed only here; until Apply is clicked, check changes exist only in the
        ' tree.
        Me.LayerManagementForm.UseWaitCursor = True
        'iterate the nodes
        Dim node As TreeNode
        For Each node In Me.TreeView.Nodes
            Me.SetSelectable(node)
        Next
        Me.LayerManagementForm.UseWaitCursor = False
        'Disable the apply button
        Me.ButtonApply.Enabled = False
    End Sub


    Private Sub SetSelectable(ByVal node As TreeNode)

        ' Only leaves are written back, so a group node's own check box has no effect. A leaf
        ' whose Tag is not a feature layer, such as an empty group, is skipped.
        If node.Nodes.Count > 0 Then
            Dim i As Integer
            For i = 0 To node.Nodes.Count - 1
                Me.SetSelectable(node.Nodes(i))
            Next
        Else
            If Not node.Tag Is Nothing AndAlso TypeOf node.Tag Is IFeatureLayer Then
                Dim Featurelayer As IFeatureLayer = DirectCast(node.Tag, IFeatureLayer)
                Featurelayer.Selectable = node.Checked
            End If
        End If
    End Sub

    ''' <summary>
    ''' Select all sites in the treeview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        Me.LayerManagementForm.UseWaitCursor = True
        Dim node As TreeNode
        For Each node In Me.TreeView.Nodes
            Me.SetChecked(node, True)
        Next
        Me.LayerManagementForm.UseWaitCursor = False
    End Sub

    Private Sub SetChecked(ByVal node As TreeNode, ByVal [select] As Boolean)
        ' Like SetSelectable, this sets only leaf nodes. For example, a group holding two feature
        ' layers gets both children set while the group node keeps its own check state.
        If node.Nodes.Count > 0 Then
            Dim i As Integer
            For i = 0 To node.Nodes.Count - 1
                Me.SetChecked(node.Nodes(i), [select])
            Next
        Else
            node.Checked = [select]
        End If

    End Sub

    ''' <summary>
    ''' unselect all layer
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UnselectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnselectAllToolStripMenuItem.Click
        Me.LayerManagementForm.UseWaitCursor = True
        Dim node As TreeNode
        For Each node In Me.TreeView.Nodes
            Me.SetChecked(node, False)
        Next
        Me.LayerManagementForm.UseWaitCursor = False
    End Sub
End Class
