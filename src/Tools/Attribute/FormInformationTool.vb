' Keeps the AttributeLayers given to its constructor and, when the form loads, passes them to a
' new SelectSites together with the site tree view and the attribute list view.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto

Namespace Tools.Attribute

Public Class FormInformationTool
    Public Event FormInformationToolClosing()
    Dim m_activated As Boolean = False
    Dim AttrLayers As AttributeLayers

    Public Sub New(ByVal attributeLayers As AttributeLayers)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        AttrLayers = attributeLayers
    End Sub

  
    Private Sub FormInformationTool_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Dim tool = New SelectSites(AttrLayers, Me.trvSites, Me.lvwAttributes)

    End Sub

End Class

End Namespace
