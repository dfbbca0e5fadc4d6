' Wraps an ArcGIS Engine map control behind the application's generic map control, turning its
' tool, dialog, layer, extent and spatial-reference requests into ArcObjects calls. The
' constructor licenses the runtime, builds the designer components and wires ArcMapControl and
' CurrentMap; the other members rely on those fields being set. Tool activations share one
' pattern: a command is stored in Command, bound to the control with OnCreate and made the current
' tool, with UseNativeInterface choosing between tool variants. Graphics drawn into
' SpatialRefGraphics by SetSpatialReference are read back by GetSpatialReference and
' GetSpatialSearch and removed by the clear and remove methods. Each item added to CurrentMap
' raises ItemAdded, which runs ReorderLayers on the top layer.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Galrono.Compass.Map.ArcEngine.External
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports Galrono.Compass.Map
Imports Galrono.Compass.Map.ArcEngine.Tools
Imports Galrono.Compass.Map.ArcEngine.DataSources
Imports Galrono.Compass.Map.ArcMap.Dialogs
Imports Galrono.Compass.Map.Arccommon
Imports Galrono.Compass.Map.Arccommon.Layers
Imports Galrono.Compass.Map.Arccommon.SpatialReference
Imports Galrono.Compass.Map.Arccommon.Workspace
Imports Galrono.Compass.BusinessLayer.Common.ExceptionManagement


Namespace Tools
Partial Public Class MapControl : Inherits Map.MapControl

#Region "private members"

  ''' <summary>
  ''' Declared as the concrete Map class with WithEvents so the ItemAdded and
  ''' SpatialReferenceChanged handlers below receive map events; assigned in SetupArcMap from the
  ''' control's active view.
  ''' </summary>
  Private WithEvents CurrentMap As ESRI.ArcGIS.Carto.Map
  ''' <summary>
  ''' Interface view of the hosted AxMapControl that is passed to every command's OnCreate and to
  ''' the helper classes; it stays Nothing when the constructor skips setup.
  ''' </summary>
  Private ArcMapControl As ESRI.ArcGIS.Controls.IMapControl2

#End Region

  Public Sub New()
    MyBase.New()

    ' HasArcMapValue is already set here, because VB runs field initializers after MyBase.New and
    ' before the rest of the constructor body. When it is False, no designer components, map
    ' fields, spatial-reference list or native-interface flag are set up.
    If HasArcMapValue Then
      LicenseSingleton.LicenseApplication()

      InitializeComponent()
      ' Must follow InitializeComponent, since SetupArcMap reads AxMapControl, which the designer
      ' code creates.
      Setup()
      ' Native tool variants are the default whenever the ArcMap check passes; callers may switch
      ' them off later through UseNativeInterface.
      UseNativeInterface = HasArcMapValue
      MapSpatialReferences = New Arccommon.SpatialReference.ArcMapSpatialReferences
    End If

  End Sub

#Region "public properties"

  ''' <summary>
  ''' Returns the coordinate system's name only for geographic or projected references; a missing
  ''' reference or any other kind, such as an unknown coordinate system, yields an empty string.
  ''' </summary>
  Public Overrides ReadOnly Property ProjectionName() As String
    Get
      Dim projection As String = String.Empty
      Dim spatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = CurrentMap.SpatialReference
      If spatialReference IsNot Nothing Then
        If TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem Then
          Dim geographicCoordinateSystem As ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem = TryCast(spatialReference, ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem)

          projection = geographicCoordinateSystem.Name
        End If
        If TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem Then
          Dim projectedCoordinateSystem As ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem = TryCast(spatialReference, ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem)

          projection = projectedCoordinateSystem.Name
        End If
      End If
      Return projection
    End Get
  End Property

  ''' <summary>
  ''' Only stores the flag; it takes effect the next time a tool or dialog is activated, where it
  ''' selects between the native and alternative command classes.
  ''' </summary>
  Public Overrides Property UseNativeInterface() As Boolean
    Get
      Return Me.UseNativeInterfaceValue
    End Get
    Set(ByVal value As Boolean)
      Me.UseNativeInterfaceValue = value
    End Set
  End Property

  Public Overrides ReadOnly Property HasSpatialReference() As Boolean
    Get
      Return AxControlMapMethods.HasReferences(Me.ArcMapControl.Map)
    End Get
  End Property

  ''' <summary>
  ''' Any exception while reading the map's spatial reference is swallowed and reported as not
  ''' projected, so the property never throws.
  ''' </summary>
  Public Overrides ReadOnly Property IsProjected() As Boolean
    Get
      Dim projected As Boolean = False

      Try
        Dim spatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = Me.ArcMapControl.Map.SpatialReference
        If TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem Then
          projected = True
        End If
      Catch ex As Exception
        projected = False
      End Try

      Return projected
    End Get
  End Property

  ''' <summary>
  ''' Reflects the ArcMap check taken once when the control was created, unlike
  ''' ActivateInformationTool, which queries ArcMap.HasArcMap again at call time.
  ''' </summary>
  Private ReadOnly Property HasArcMap() As Boolean
    Get
      Return HasArcMapValue
    End Get
  End Property

#End Region

#Region "public methods"

  Private Sub Setup()
    LicenseSingleton.LicenseApplication()
    Me.Icon = Resources.GetImageResource(ArcMapImage)
    Me.Text = ControlName

    ' Arc common classes
    SetupArcMap()

    ' workspace
    WorkspaceConnections = SDEConnectionCollection.Connections
  End Sub

  Private Sub SetupArcMap()
    ' The ActiveX wrapper exposes the underlying COM control only through Object, so it is cast to
    ' IMapControl2 before any ArcObjects calls can be made.
    ArcMapControl = CType(Me.AxMapControl.Object, ESRI.ArcGIS.Controls.IMapControl2)

    ' Casting the active view to the Map class is what lets the WithEvents field hook the map's
    ' events; this holds for the map that is active at setup time.
    Me.CurrentMap = CType(ArcMapControl.ActiveView, ESRI.ArcGIS.Carto.Map)

    ' The wrapper object is kept in a field so it stays referenced for the lifetime of the
    ' control.
    AxmapControlEvents = New AxmapControlEvents(Me.AxMapControl)

    ' presentation
    With Me.AxMapControl
      .Show()

      .OleDropEnabled = True
      .BorderStyle = esriControlsBorderStyle.esriNoBorder
      .ShowScrollbars = False
    End With
  End Sub

  ''' <summary>
  ''' Chooses the Identify command only when native tools are on and the ArcMap check passes at call
  ''' time; otherwise it falls back to IdentifyTool.
  ''' </summary>
  Public Overrides Sub ActivateInformationTool()
    If UseNativeInterface AndAlso ArcMap.HasArcMap Then
      Me.Command = New Global.Galrono.Compass.Map.ArcMap.Tools.Identify
    Else
      Me.Command = New IdentifyTool
    End If
    ' OnCreate binds the command to this map control and must run before it becomes the current
    ' tool; the CType that follows throws if the command does not implement ITool.
    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  Public Overrides Sub ActivateZoomInTool()
    Select Case UseNativeInterface
      Case False
        Me.Command = New ZoomInCadCorp
      Case True
        Me.Command = New ZoomInESRI
    End Select

    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  Public Overrides Sub ActivateZoomOutTool()
    Select Case UseNativeInterface
      Case False
        Me.Command = New ZoomOutCadCorp
      Case True
        Me.Command = New ZoomOutESRI
    End Select

    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  ''' <summary>
  ''' Runs no command: it just sets the visible extent to the full extent of all layers.
  ''' </summary>
  Public Overrides Sub ActivateZoomExtentsTool()
    With Me.AxMapControl
      .Extent = .FullExtent
    End With
  End Sub

  Public Overrides Sub ActivatePanTool()
    Me.Command = New Pan
    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  Public Overrides Sub ActivateSelectionTool()
    ' Refreshes Transformation from the control's current spatial reference first, so the
    ' selection tool is built with the default transformation for the map as it is now.
    SetTransformation()
    Me.Command = New SelectSpatialReference(Me.Transformation)
    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  Public Overrides Sub ActivateDrawPointTool()
    Me.Command = New AddPoint
    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  Public Overrides Sub ActivateDrawLineTool()
    Me.Command = New AddLine
    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  Public Overrides Sub ActivateDrawAreaTool()
    Me.Command = New AddRegion
    Me.Command.OnCreate(Me.ArcMapControl)
    Me.AxMapControl.CurrentTool = CType(Me.Command, ITool)
  End Sub

  ''' <summary>
  ''' Unlike the drawing tools, this command is run once through OnClick and is not installed as the
  ''' current tool, so the user's active tool is unchanged.
  ''' </summary>
  Public Overrides Sub ActivateDrawDatasetBounds()
    Me.Command = New AddBounds
    Me.Command.OnCreate(Me.ArcMapControl)
    Me.Command.OnClick()
  End Sub

  Public Overrides Sub ActivateClearSpatialReference()
    GraphicOperations.DeleteGraphics(SpatialRefGraphics, Me.ArcMapControl)
    GraphicOperations.DeleteGraphics(SpatialRefGraphics, Me.ArcMapControl)

    ' Empties the in-memory list of spatial references as well as the drawn graphics.
    Me.MapSpatialReferences.Clear()

    ' The view is partially refreshed both before and after ClearSelection, so the areas of the
    ' old selection are invalidated and then redrawn without it; the step is skipped when nothing
    ' is selected.
    If Me.ArcMapControl.Map.SelectionCount > 0 Then
      Me.ArcMapControl.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection Or esriViewDrawPhase.esriViewGraphics Or esriViewDrawPhase.esriViewGraphicSelection, Nothing, Nothing)
      Me.ArcMapControl.Map.ClearSelection()
      Me.ArcMapControl.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection Or esriViewDrawPhase.esriViewGraphics Or esriViewDrawPhase.esriViewGraphicSelection, Nothing, Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Created only in the constructor, so it is Nothing when ArcMap was not detected at
  ''' construction.
  ''' </summary>
  Private MapSpatialReferences As Arccommon.SpatialReference.ArcMapSpatialReferences


#End Region

#Region "private members"

  Private WorkspaceConnections As SDEConnectionCollection
  ''' <summary>
  ''' Holds the most recently activated command so the same instance that received OnCreate stays
  ''' referenced while it is the current tool.
  ''' </summary>
  Private Command As ICommand
  ''' <summary>
  ''' Set by SetTransformation and read only by ActivateSelectionTool.
  ''' </summary>
  Private Transformation As Arccommon.Transformation

#End Region

#Region "image resources"

  Private Const ArcMapImage As String = "imgArcMap.png"

#End Region

  Private UseNativeInterfaceValue As Boolean

  ''' <summary>
  ''' Evaluated once per instance, after the base constructor and before the constructor body tests
  ''' it.
  ''' </summary>
  Private HasArcMapValue As Boolean = ArcMap.HasArcMap
  Private AxmapControlEvents As AxmapControlEvents

  ''' <summary>
  ''' Whether or not the dialog was shown, the map then takes its spatial reference and extent from
  ''' the top layer (index 0), provided any layer exists.
  ''' </summary>
  Public Overrides Sub ActivateAddLayerDialog()

    If UseNativeInterface AndAlso HasArcMap Then
      LayerDialog.AddLayerDialog(Me.ArcMapControl)
    End If

    If CurrentMap.LayerCount > 0 Then
      SetMapSpatialReference(CurrentMap, CurrentMap.Layer(0))
    End If
  End Sub

  Public Overrides Sub ActivateLayerManagerDialog()
    Dim view As New LayerManagement
    ' The controller is created against the view before the modal dialog opens; the view is
    ' disposed once ShowDialog returns.
    Dim controler As New LayerManagementControler(view, ArcMapControl)
    view.ShowDialog()
    view.Dispose()
  End Sub

  Public Overrides Sub ActivateProjectionManagerDialog()
    If HasArcMap Then
      ProjectionManagerDialog.Show(ArcMapControl)
    End If
  End Sub

  Public Overrides Sub ActivateLoadIndexMapDialog()
    ' The "mxd" argument is passed to the base dialog helper, and the path it returns is handed
    ' straight to LoadMxFile.
    AxMapControl.LoadMxFile(ShowLoadIndexMapDialog("mxd"))
  End Sub

  Public Overrides Sub ActivateSaveIndexMapDialog()
  End Sub

  Public Overrides Function DragDataSource(ByVal dataSources As BusinessLayer.DataSources.DataSourceCollection) As IDataObject
    Dim operations As New External.Operations

    Dim dataObject As IDataObject
    dataObject = operations.CreateCustomDragDataObject(dataSources)
    Return dataObject
  End Function

  ''' <summary>
  ''' Wraps the single source in a one-item collection so both overloads build the drag object
  ''' through the same Operations call.
  ''' </summary>
  Public Overrides Function DragDataSource(ByVal dataSource As BusinessLayer.DataSources.IDataSource) As IDataObject
    Dim dataSources As New BusinessLayer.DataSources.DataSourceCollection
    dataSources.Add(dataSource)

    Return Me.DragDataSource(dataSources)
  End Function

  Public Overrides Function DataSourceExists(ByVal datasource As BusinessLayer.DataSources.IDataSource) As Boolean
    Dim operations As New External.Operations
    Return operations.DataSourceExists(datasource)
  End Function

  ''' <summary>
  ''' Dispatches on the lower-cased format name, so "ESRI Shapefile" and "esri shapefile" both reach
  ''' the shapefile branch. File-based formats cast the source to IFileSystem for its path, wrapped
  ''' as a file or a directory according to the format; a source that lacks that interface throws an
  ''' InvalidCastException, which the Catch turns into a message and a False result.
  ''' </summary>
  Public Overrides Function AddLayer(ByVal dataSource As BusinessLayer.DataSources.IDataSource) As Boolean
    Dim success As Boolean = True

    Dim layerPreview As New Arccommon.Layers.Preview(Me.ArcMapControl)
    Try
      ' And read from disk
      Select Case dataSource.FormatName.ToLower()
        Case "esri cad dataset"
          layerPreview.CadDatasetLayer(New IO.FileInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri cad drawing"
          layerPreview.CadDrawingFile(New IO.FileInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri coverage"
          layerPreview.CoverageFeatureDataset(New IO.DirectoryInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName), CurrentMap)
        Case "esri grid dataset"
          layerPreview.Grid(New IO.DirectoryInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri layer file"
          layerPreview.LayerFile(New IO.FileInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri map document"
          layerPreview.File(New IO.FileInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri shapefile"
          layerPreview.File(New IO.FileInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri sdc dataset"
          layerPreview.File(New IO.FileInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri tin dataset"
          layerPreview.Tin(New IO.DirectoryInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))
        Case "esri vpf dataset"
          layerPreview.VPF(New IO.DirectoryInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName), CurrentMap, dataSource.Name)


          ''''''''''''''''''''''''''
          ' database data sources '
          ''''''''''''''''''''''''''
        Case "esri feature class", "esri feature dataset", "esri raster catalog", "esri raster dataset"
          ' Database formats are resolved to an IWorkspace once and then dispatched again on the
          ' same format name; the source must implement IEsriGeodatabase or the cast throws into
          ' the Catch below.
          Dim geodatabase As BusinessLayer.DataSources.SpatialDatabase.Esri.IEsriGeodatabase = CType(dataSource, BusinessLayer.DataSources.SpatialDatabase.Esri.IEsriGeodatabase)
          Dim workspace As IWorkspace = DataSourceWorkspace.GetWorkspace(geodatabase)
          Select Case dataSource.FormatName.ToLower()
            Case "esri feature class"
              ' The data source name is passed twice, as both the feature class to open and the
              ' second name argument the preview method takes.
              layerPreview.FeatureClass(workspace, dataSource.Name, dataSource.Name)
            Case "esri feature dataset"
              layerPreview.FeatureDataset(workspace, dataSource.Name)
            Case "esri raster catalog"
              layerPreview.RasterCatalog(workspace, dataSource.Name)
            Case "esri raster dataset"
              layerPreview.RasterDataset(workspace, dataSource.Name)
          End Select

        Case "esri rpf dataset"
          layerPreview.RpfDataset(New IO.DirectoryInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName), dataSource.Name)
        Case Else
          ' Any unrecognised format is treated as a plain file and handed to the generic File
          ' loader.
          layerPreview.File(New IO.FileInfo(CType(dataSource, BusinessLayer.DataSources.FileSystem.IFileSystem).FullName))

      End Select

    Catch exception As Exception
      ' Failures are shown to the user and reported as False.
      MessageBox.Show("An error has occurred in MapControl:AddLayer " & exception.Message)
      success = False
    End Try

    Return success
  End Function

  Public Overrides Function GetThumbnail(ByVal dataSource As BusinessLayer.DataSources.IDataSource) As Byte()
    Dim thumbnail As Byte() = Nothing
    ' Export the active view to PNG for the thumbnail
    Try
      LicenseSingleton.LicenseApplication()
      ' Invalid filename characters are replaced with underscores; a null or empty result falls
      ' back to the fixed name "ArcThumbnail".
      Dim thumbnailName As String = BusinessLayer.Common.String.StringFunctions.ReplaceInvalidCharacters(dataSource.DisplayName, "_")
      If String.IsNullOrEmpty(thumbnailName) Then
        thumbnailName = "ArcThumbnail"
      End If
      Dim exportTool As New ExportActiveView
      ' Exports the current active view, not the given data source, so the caller must have that
      ' source displayed first; any export failure yields Nothing.
      thumbnail = exportTool.ExportMapToBytes(thumbnailName, Me.ArcMapControl.ActiveView, "PNG", 100, 3, False)
    Catch exp As System.Exception
      thumbnail = Nothing
    End Try

    Return thumbnail
  End Function

  Public Overrides Function RemoveAllLayers() As Boolean
    LicenseSingleton.LicenseApplication()
    With Me.AxMapControl
    ' With no layers, Exit Function returns the Boolean default, so the caller gets False and
    ' nothing is cleared.
    If .LayerCount = 0 Then Exit Function

    GraphicOperations.DeleteGraphics(SpatialRefGraphics, Me.ArcMapControl.ActiveView)

    ' Remove all layers in order to
    ' set the spatial reference on the
    ' control
      .ClearLayers()
      ' Clearing the control's spatial reference after removing the layers lets the next layer
      ' added set a new one.
      .SpatialReference = Nothing
    .Refresh()

    End With
    Return True
  End Function


  Public Overrides Function GetCoordinateSystem() As BusinessLayer.Spatial.CoordinateSystemType
    ' Set the spatial reference on the control
    Dim spatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = Me.ArcMapControl.Map.SpatialReference
    ' Geographic and unknown coordinate systems both count as unprojected; only a projected
    ' coordinate system maps to Projected.
    If TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem Then
      Return BusinessLayer.Spatial.CoordinateSystemType.Projected
    End If
    If TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem Or _
       TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IUnknownCoordinateSystem Then
      Return BusinessLayer.Spatial.CoordinateSystemType.Unprojected
    End If
  End Function

  Public Overrides Function GetCoordinateUnits() As BusinessLayer.Spatial.Unit.UnitTypes
    Dim spatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = Me.ArcMapControl.Map.SpatialReference
    Dim Unit As ESRI.ArcGIS.Geometry.IUnit = Nothing
    If TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem Then
      Dim projectedCoordinateSystem As ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem = _
           CType(spatialReference, ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem)
      Unit = projectedCoordinateSystem.CoordinateUnit
    ElseIf TypeOf spatialReference Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem Then
      Dim geographicCoordinateSystem As ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem = _
          CType(spatialReference, ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem)
      Unit = geographicCoordinateSystem.CoordinateUnit
    End If
    If Unit IsNot Nothing Then
      ' The unit's factory code is cast to esriSRUnitType and translated into the application's
      ' unit enumeration.
      Return ArcMapUnitConversions.ArcMapUnit2GalronoUnit(CType(Unit.FactoryCode, ESRI.ArcGIS.Geometry.esriSRUnitType))
    End If
  End Function

  ''' <summary>
  ''' The active view's extent is converted through the shared Extents helper using the same True
  ''' flag that SetViewExtents passes back in.
  ''' </summary>
  Public Overrides Function GetViewExtents() As BusinessLayer.Spatial.Extent
    Return Arccommon.Conversion.Extents.ToExtents(Me.ArcMapControl.ActiveView.Extent, Me.ArcMapControl, True)
  End Function

  Public Overrides Function SetViewExtents(ByVal extents As BusinessLayer.Spatial.Extent) As Boolean
    ' The test compares only the centres of the requested and current extents. For example, an
    ' envelope with XMin 0 and Width 10 and a view with XMin 2 and Width 6 both centre at X 5, so
    ' if their Y centres also match, no change is made even though the widths differ.
    Dim envelope As IEnvelope = Arccommon.Conversion.Extents.ToEnvelope(extents, Me.ArcMapControl, True)
    ' Testing is to prevent setting the extents of a loaded extents
    ' if the viewExtents are EXACTLY the same initiated by the updating
    ' of the view extents in a SetSptial call.
    Dim refresh As Boolean = (Not ((envelope.XMin + envelope.Width / 2) = (Me.ArcMapControl.ActiveView.Extent.XMin + Me.ArcMapControl.ActiveView.Extent.Width / 2)) Or
                              Not ((envelope.YMin + envelope.Height / 2) = (Me.ArcMapControl.ActiveView.Extent.YMin + Me.ArcMapControl.ActiveView.Extent.Height / 2)))
    If refresh Then
      With Me.ArcMapControl.ActiveView
        ' The envelope is converted a second time rather than reusing the one built for the centre
        ' test.
        .Extent = Arccommon.Conversion.Extents.ToEnvelope(extents, Me.ArcMapControl, True)
        .Refresh()
      End With
    End If

    Return True
  End Function

  Public Overrides Function GetSpatialReference(Optional ByVal InWGS84 As Boolean = True) As BusinessLayer.Spatial.IReference
    Dim reference As BusinessLayer.Spatial.IReference = New BusinessLayer.Spatial.Reference

    LicenseSingleton.LicenseApplication()
    Return AxControlMapMethods.GetSpatialReferences(Me.ArcMapControl, reference, InWGS84)
  End Function

  Public Overrides Function SetSpatialReference(ByVal spatialReference As BusinessLayer.Spatial.IReference, Optional ByVal FromWGS84 As Boolean = True) As Boolean
    ' Old spatial-reference graphics are removed before the new reference is drawn, so the map
    ' shows only the latest one.
    GraphicOperations.DeleteGraphics(SpatialRefGraphics, Me.ArcMapControl.ActiveView)

    Arccommon.SpatialReference.DisplaySpatialReference.Display(spatialReference, Me.ArcMapControl, SpatialRefGraphics, FromWGS84)

    ' Only the envelope of the geometry that Display recorded is redrawn; if it recorded none, no
    ' refresh is requested here.
    If Arccommon.SpatialReference.DisplaySpatialReference.RefreshGeometry IsNot Nothing Then
      Me.ArcMapControl.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Arccommon.SpatialReference.DisplaySpatialReference.RefreshGeometry.Envelope)
    End If

    Return True
  End Function

  Public Overrides Function GetSpatialSearch(Optional ByVal InWGS84 As Boolean = True) As BusinessLayer.Spatial.Search
    Dim spatialSearch As New BusinessLayer.Spatial.Search
    AxControlMapMethods.GetSpatialReferences(Me.ArcMapControl, spatialSearch.Reference, InWGS84)

    ' When no geometries are drawn on the map, the search is rebuilt from scratch as the visible
    ' view rectangle. For example, extents of 0 to 10 in X and 0 to 5 in Y give the ring (0,0),
    ' (10,0), (10,5), (0,5), listed in that order without repeating the first point.
    If spatialSearch.Reference.GeometryCollection.Count = 0 Then
      Dim extents As BusinessLayer.Spatial.Extent = Me.GetViewExtents
      ' A fresh Search replaces the one just filled, so nothing from the empty lookup carries
      ' over.
      spatialSearch = New BusinessLayer.Spatial.Search
      spatialSearch.Reference.CoordinateSystem = BusinessLayer.Spatial.CoordinateSystemType.Unprojected

      Dim geometry As New BusinessLayer.Spatial.Geometry(BusinessLayer.Spatial.SpatialReferenceType.Ring)
      With geometry.CoordinateCollection
        .Add(New BusinessLayer.Spatial.Coordinate(extents.MinX, extents.MinY))
        .Add(New BusinessLayer.Spatial.Coordinate(extents.MaxX, extents.MinY))
        .Add(New BusinessLayer.Spatial.Coordinate(extents.MaxX, extents.MaxY))
        .Add(New BusinessLayer.Spatial.Coordinate(extents.MinX, extents.MaxY))
      End With
      spatialSearch.Reference.GeometryCollection.Add(geometry)
    End If

    Return spatialSearch
  End Function

  Private Sub CheckMaplayers()
    ' The coordinate system check runs first; the extent reset below applies only when the
    ' control's reference is still unknown and at least one layer is loaded.
    Arccommon.Layers.CoordinateSystem.Check(AxMapControl.Map)

    If TypeOf AxMapControl.SpatialReference Is IUnknownCoordinateSystem And
       AxMapControl.LayerCount > 0 Then
      Dim mapSpatialReferenceSetter As New SetMapSpatialReference(Me.ArcMapControl)

      ' Set the extent to actually see
      ' the layers
      Me.ArcMapControl.ActiveView.Extent = Me.ArcMapControl.FullExtent
      Me.ArcMapControl.ActiveView.Refresh()
    End If

  End Sub

  ''' <summary>
  ''' Only the top layer (index 0) is moved. Raster layers go to the bottom index and feature layers
  ''' are placed by shape type; any other layer type leaves toMove at 0.
  ''' </summary>
  Private Sub ReorderLayers()
    ' Can only be tested here
    ' if the layers are loaded
    ' from an existing map
    If Me.ArcMapControl.LayerCount > 1 Then
      Dim toMove As Integer
      ' Set the display order of the layers
      ' so all raster layers are at the bottom
      ' The polygon's the next layer up, then lines and points.
      Dim layer As ILayer = Me.ArcMapControl.Map.Layer(0)
      If TypeOf layer Is IFeatureLayer Then

        Dim featureLayer As IFeatureLayer = TryCast(layer, IFeatureLayer)
        Dim featureClass As IFeatureClass = featureLayer.FeatureClass

        With Me.ArcMapControl
          ' The loop walks from the bottom up and stops at the first feature layer whose shape
          ' type is less than or equal to the top layer's, so the layer moves just below it. If
          ' nothing matches, toMove stays 0 and MoveLayer leaves the layer on top.
          For c As Integer = (.LayerCount - 1) To 1 Step -1
            Dim nextLayer As ILayer = .Map.Layer(c)
            If TypeOf nextLayer Is IFeatureLayer Then
              Dim nextFeatureLayer As IFeatureLayer = TryCast(nextLayer, IFeatureLayer)
              Dim nextFeatureClass As IFeatureClass = nextFeatureLayer.FeatureClass
              ' Comparison uses the library's esriGeometryType values (point 1, multipoint 2,
              ' polyline 3, polygon 4). For example, with a polygon layer on top and a point layer
              ' at 1, a polyline layer at 2 and a raster layer at 3, the loop skips index 3 and
              ' stops at 2 because 4 >= 3, so the polygon layer moves to index 2.
              If featureClass.ShapeType >= nextFeatureClass.ShapeType Then
                toMove = c
                Exit For
              End If
            End If
          Next

        End With
      ElseIf TypeOf layer Is IRasterLayer Then
        ' A raster on top is sent straight to the last index, below every other layer.
        toMove = (Me.ArcMapControl.LayerCount - 1)
      End If

      Me.ArcMapControl.Map.MoveLayer(layer, toMove)
    End If

  End Sub

  Private Sub SetTransformation()
    ' The default transformation is derived from the control's spatial reference at the time of
    ' the call, so it must be recomputed after the map's reference changes.
    Dim transformations As New Arccommon.ESRITransformations(Me.ArcMapControl.SpatialReference)
    Transformation = transformations.DefaultTransformation
  End Sub

  Private Sub CurrentMap_SpatialReferenceChanged() Handles CurrentMap.SpatialReferenceChanged

  End Sub

  Private Sub CurrentMap_ItemAdded(ByVal Item As Object) Handles CurrentMap.ItemAdded
    ' Runs on every item added to the current map, including each layer from the add-layer dialog.
    ReorderLayers()
  End Sub

  ''' <summary>
  ''' Geographic and unknown coordinate systems are reported as unprojected without a unit;
  ''' projected systems also pass their coordinate unit. With no spatial reference, or any other
  ''' kind, the readout is not updated.
  ''' </summary>
  Private Sub ArcMap_OnMouseMove(ByVal sender As Object, ByVal e As ESRI.ArcGIS.Controls.IMapControlEvents2_OnMouseMoveEvent) Handles AxMapControl.OnMouseMove
    Dim spatialreference As ESRI.ArcGIS.Geometry.ISpatialReference = Me.AxMapControl.SpatialReference

    Try
      If TypeOf spatialreference Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem Then

        Me.SetCoordinateReadout(e.mapX, e.mapY, BusinessLayer.Spatial.CoordinateSystemType.Unprojected)
      ElseIf TypeOf spatialreference Is ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem Then

        Dim projCoordSystem As ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem = CType(spatialreference, ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem)
        Dim unit As BusinessLayer.Spatial.Unit.UnitTypes = ArcMapUnitConversions.ArcMapUnit2GalronoUnit(CType(projCoordSystem.CoordinateUnit.FactoryCode, ESRI.ArcGIS.Geometry.esriSRUnitType))
        Me.SetCoordinateReadout(e.mapX, e.mapY, BusinessLayer.Spatial.CoordinateSystemType.Projected, unit)

      ElseIf TypeOf spatialreference Is ESRI.ArcGIS.Geometry.IUnknownCoordinateSystem Then

        Me.SetCoordinateReadout(e.mapX, e.mapY, BusinessLayer.Spatial.CoordinateSystemType.Unprojected)
      End If
    Catch ex As Exception
      ' Rethrows the original exception unchanged, keeping its stack trace.
      Throw

    End Try

  End Sub

  ''' <summary>
  ''' Acts only on layers that implement IGeoDataset; the map's spatial reference is replaced only
  ''' when the dataset has one, but its extent is applied either way.
  ''' </summary>
  Private Sub SetMapSpatialReference(ByVal map As ESRI.ArcGIS.Carto.IMap, ByVal layer As ESRI.ArcGIS.Carto.ILayer)
    Dim activeView As IActiveView = CType(map, IActiveView)
    If TypeOf layer Is IGeoDataset Then
      Dim geoDataSet As IGeoDataset = CType(layer, IGeoDataset)

      If geoDataSet.SpatialReference IsNot Nothing Then
        map.SpatialReference = geoDataSet.SpatialReference
      End If

      activeView.Extent = geoDataSet.Extent
      ' Expansion is absolute rather than a ratio because asRatio is False: a view 1000 units wide
      ' and 400 high uses amounts of 100 and 40.
      activeView.FullExtent.Expand(activeView.Extent.Width / 10, activeView.Extent.Height / 10, False)
      activeView.Extent = activeView.FullExtent
      activeView.Refresh()
    End If
  End Sub

  Public Overrides Function GetLayerInfo(ByVal dataSource As BusinessLayer.DataSources.IDataSource) As BusinessLayer.Spatial.ILayerInfo
    Dim layerInfo As BusinessLayer.Spatial.ILayerInfo = Nothing

    Try


      Return layerInfo
    Catch exception As Exception
      layerInfo = Nothing
    Finally

    End Try

    Return layerInfo
  End Function


  Private Sub AxMapControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles AxMapControl.Resize

  End Sub
End Class
End Namespace
