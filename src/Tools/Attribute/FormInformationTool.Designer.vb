Namespace Tools.Attribute

Partial Class FormInformationTool
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblSiteID As System.Windows.Forms.Label
    Friend WithEvents trvSites As System.Windows.Forms.TreeView
    Friend WithEvents lvwAttributes As System.Windows.Forms.ListView
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormInformationTool))
        Me.lblSiteID = New System.Windows.Forms.Label()
        Me.trvSites = New System.Windows.Forms.TreeView()
        Me.lvwAttributes = New System.Windows.Forms.ListView()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.SuspendLayout()
        '
        'lblSiteID
        '
        resources.ApplyResources(Me.lblSiteID, "lblSiteID")
        Me.lblSiteID.Name = "lblSiteID"
        '
        'trvSites
        '
        resources.ApplyResources(Me.trvSites, "trvSites")
        Me.trvSites.Name = "trvSites"
        '
        'lvwAttributes
        '
        resources.ApplyResources(Me.lvwAttributes, "lvwAttributes")
        Me.lvwAttributes.Name = "lvwAttributes"
        Me.lvwAttributes.UseCompatibleStateImageBehavior = False
        Me.lvwAttributes.View = System.Windows.Forms.View.Details
        '
        'Splitter1
        '
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = False
        '
        'FormInformationTool
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.lvwAttributes)
        Me.Controls.Add(Me.trvSites)
        Me.Controls.Add(Me.lblSiteID)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "FormInformationTool"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
