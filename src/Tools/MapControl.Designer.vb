Namespace Tools
Partial Public Class MapControl

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ESRI.ArcGIS.ADF.COMSupport.AOUninitialize.Shutdown()
    BusinessLayer.Common.Memory.Memory.FreeUnusedLibraries()

    If disposing AndAlso Not components Is Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  Friend WithEvents AxMapControl As ESRI.ArcGIS.Controls.AxMapControl

  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MapControl))
    Me.AxMapControl = New ESRI.ArcGIS.Controls.AxMapControl()
    CType(Me.AxMapControl, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'AxMapControl
    '
    Me.AxMapControl.Dock = System.Windows.Forms.DockStyle.Fill
    Me.AxMapControl.Location = New System.Drawing.Point(0, 0)
    Me.AxMapControl.Name = "AxMapControl"
    Me.AxMapControl.Size = New System.Drawing.Size(616, 376)
    Me.AxMapControl.TabIndex = 0
    '
    'MapControl
    '
    Me.Controls.Add(Me.AxMapControl)
    Me.Name = "MapControl"
    CType(Me.AxMapControl, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
End Namespace
