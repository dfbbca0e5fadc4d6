Imports Galrono.Compass.BusinessLayer.Spatial
Imports Galrono.Compass.BusinessLayer.DataSources

Namespace Global.Galrono.Compass.Map
    ''' <summary>
    ''' The application's base map control. A map plug-in inherits it and the host calls these
    ''' members from its toolbar and menus.
    ''' </summary>
    Public MustInherit Class MapControl
        Inherits UserControl

        ''' <summary>
        ''' Raised when the coordinates under the mouse change, with the text the host shows.
        ''' </summary>
        Public Event CoordinateReadoutChanged(ByVal sender As Object, ByVal readout As String)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The image the host shows for this map control.
        ''' </summary>
        Public Property Icon() As System.Drawing.Image

        ''' <summary>
        ''' Shows the map coordinates under the mouse to the host. Projected coordinates carry their
        ''' unit; unprojected ones none.
        ''' </summary>
        Protected Sub SetCoordinateReadout(ByVal x As Double, ByVal y As Double, ByVal coordinateSystem As CoordinateSystemType, Optional ByVal units As Unit.UnitTypes = Unit.UnitTypes.DecimalDegrees)
            Dim readout As String = x.ToString("0.######") & ", " & y.ToString("0.######")
            If coordinateSystem = CoordinateSystemType.Projected Then
                readout &= " " & units.ToString()
            End If
            RaiseEvent CoordinateReadoutChanged(Me, readout)
        End Sub

        ''' <summary>
        ''' Asks the user for a file of the given extension; an empty string when cancelled.
        ''' </summary>
        Protected Function ShowLoadIndexMapDialog(ByVal extension As String) As String
            Using dialog As New OpenFileDialog
                dialog.Filter = extension.ToUpper() & " files (*." & extension & ")|*." & extension
                dialog.DefaultExt = extension
                If dialog.ShowDialog() = DialogResult.OK Then
                    Return dialog.FileName
                End If
            End Using
            Return String.Empty
        End Function

        Public MustOverride ReadOnly Property ProjectionName() As String
        Public MustOverride Property UseNativeInterface() As Boolean
        Public MustOverride ReadOnly Property HasSpatialReference() As Boolean
        Public MustOverride ReadOnly Property IsProjected() As Boolean

        Public MustOverride Sub ActivateInformationTool()
        Public MustOverride Sub ActivateZoomInTool()
        Public MustOverride Sub ActivateZoomOutTool()
        Public MustOverride Sub ActivateZoomExtentsTool()
        Public MustOverride Sub ActivatePanTool()
        Public MustOverride Sub ActivateSelectionTool()
        Public MustOverride Sub ActivateDrawPointTool()
        Public MustOverride Sub ActivateDrawLineTool()
        Public MustOverride Sub ActivateDrawAreaTool()
        Public MustOverride Sub ActivateDrawDatasetBounds()
        Public MustOverride Sub ActivateClearSpatialReference()
        Public MustOverride Sub ActivateAddLayerDialog()
        Public MustOverride Sub ActivateLayerManagerDialog()
        Public MustOverride Sub ActivateProjectionManagerDialog()
        Public MustOverride Sub ActivateLoadIndexMapDialog()
        Public MustOverride Sub ActivateSaveIndexMapDialog()

        Public MustOverride Function DragDataSource(ByVal dataSources As DataSourceCollection) As IDataObject
        Public MustOverride Function DragDataSource(ByVal dataSource As IDataSource) As IDataObject
        Public MustOverride Function DataSourceExists(ByVal datasource As IDataSource) As Boolean
        Public MustOverride Function AddLayer(ByVal dataSource As IDataSource) As Boolean
        Public MustOverride Function GetThumbnail(ByVal dataSource As IDataSource) As Byte()
        Public MustOverride Function RemoveAllLayers() As Boolean
        Public MustOverride Function GetCoordinateSystem() As CoordinateSystemType
        Public MustOverride Function GetCoordinateUnits() As Unit.UnitTypes
        Public MustOverride Function GetViewExtents() As Extent
        Public MustOverride Function SetViewExtents(ByVal extents As Extent) As Boolean
        Public MustOverride Function GetSpatialReference(Optional ByVal InWGS84 As Boolean = True) As IReference
        Public MustOverride Function SetSpatialReference(ByVal spatialReference As IReference, Optional ByVal FromWGS84 As Boolean = True) As Boolean
        Public MustOverride Function GetSpatialSearch(Optional ByVal InWGS84 As Boolean = True) As Search
        Public MustOverride Function GetLayerInfo(ByVal dataSource As IDataSource) As ILayerInfo

    End Class
End Namespace
