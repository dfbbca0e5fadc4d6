' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.Controls: a small working substitute
' with only the members the plug-in calls. It is not the engine.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.Controls

    Public Enum esriControlsBorderStyle
        esriNoBorder = 0
        esriBorder = 1
    End Enum

    ' Same values as System.Windows.Forms.DragDropEffects.
    Public Enum esriControlsDragDropEffect
        esriDragDropNone = 0
        esriDragDropCopy = 1
    End Enum

    Public Enum esriControlsDropAction
        esriDropActionEnter = 0
        esriDropActionOver = 1
        esriDropActionDrop = 3
    End Enum

    Public Enum esriControlsMousePointer
        esriPointerDefault = 0
        esriPointerHourglass = 1
    End Enum

    Public Class IMapControlEvents2_OnMouseMoveEvent
        Public button As Integer
        Public shift As Integer
        Public x As Integer
        Public y As Integer
        Public mapX As Double
        Public mapY As Double

        Public Sub New(button As Integer, shift As Integer, x As Integer, y As Integer, mapX As Double, mapY As Double)
            Me.button = button
            Me.shift = shift
            Me.x = x
            Me.y = y
            Me.mapX = mapX
            Me.mapY = mapY
        End Sub
    End Class

    Public Class IMapControlEvents2_OnOleDropEvent
        Public dropAction As esriControlsDropAction
        Public dataObjectHelper As Object
        Public effect As Integer
        Public button As Integer
        Public shift As Integer
        Public x As Integer
        Public y As Integer

        Public Sub New(dropAction As esriControlsDropAction, dataObjectHelper As Object, effect As Integer, button As Integer, shift As Integer, x As Integer, y As Integer)
            Me.dropAction = dropAction
            Me.dataObjectHelper = dataObjectHelper
            Me.effect = effect
            Me.button = button
            Me.shift = shift
            Me.x = x
            Me.y = y
        End Sub
    End Class

    Public Delegate Sub IMapControlEvents2_Ax_OnMouseMoveEventHandler(sender As Object, e As IMapControlEvents2_OnMouseMoveEvent)
    Public Delegate Sub IMapControlEvents2_Ax_OnOleDropEventHandler(sender As Object, e As IMapControlEvents2_OnOleDropEvent)

    Public Interface IMapControl2
        ReadOnly Property ActiveView As IActiveView
        Property Extent As IEnvelope
        Property FullExtent As IEnvelope
        ReadOnly Property Layer(index As Integer) As ILayer
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Map As IMap
        Property SpatialReference As ISpatialReference
        Property TrackCancel As ITrackCancel
        Sub AddLayer(layer As ILayer, Optional toIndex As Integer = 0)
        Sub ClearLayers()
        Sub FlashShape(shape As IGeometry, flashCount As Integer, interval As Integer, symbol As Object)
        Sub Pan()
        Sub Refresh()
        Function TrackLine() As IGeometry
        Function TrackPolygon() As IGeometry
        Function TrackRectangle() As IEnvelope
    End Interface

    ' The map control object behind AxMapControl: one map and the current tool.
    Public Class MapControlClass
        Implements IMapControl2

        Private ReadOnly mMap As New ESRI.ArcGIS.Carto.Map
        Private mCurrentTool As ITool
        Private mMousePointer As esriControlsMousePointer

        ' The window that shows the map.
        Friend Property Host As Control
            Get
                Return mMap.Host
            End Get
            Set(value As Control)
                mMap.Host = value
            End Set
        End Property

        Friend ReadOnly Property MapObject As ESRI.ArcGIS.Carto.Map
            Get
                Return mMap
            End Get
        End Property

        Public ReadOnly Property ActiveView As IActiveView Implements IMapControl2.ActiveView
            Get
                Return mMap
            End Get
        End Property

        Public ReadOnly Property Map As IMap Implements IMapControl2.Map
            Get
                Return mMap
            End Get
        End Property

        Public Property Extent As IEnvelope Implements IMapControl2.Extent
            Get
                Return mMap.Extent
            End Get
            Set(value As IEnvelope)
                mMap.Extent = value
            End Set
        End Property

        Public Property FullExtent As IEnvelope Implements IMapControl2.FullExtent
            Get
                Return mMap.FullExtent
            End Get
            Set(value As IEnvelope)
                mMap.FullExtent = value
            End Set
        End Property

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements IMapControl2.Layer
            Get
                Return mMap.Layer(index)
            End Get
        End Property

        Public ReadOnly Property LayerCount As Integer Implements IMapControl2.LayerCount
            Get
                Return mMap.LayerCount
            End Get
        End Property

        Public Property SpatialReference As ISpatialReference Implements IMapControl2.SpatialReference
            Get
                Return mMap.SpatialReference
            End Get
            Set(value As ISpatialReference)
                mMap.SpatialReference = value
            End Set
        End Property

        ''' <summary>
        ''' The track-cancel object is only stored and nothing here reads it, while the engine
        ''' control uses it to let a drawing be cancelled.
        ''' </summary>
        Public Property TrackCancel As ITrackCancel Implements IMapControl2.TrackCancel

        Public Sub AddLayer(layer As ILayer, Optional toIndex As Integer = 0) Implements IMapControl2.AddLayer
            mMap.InsertLayer(layer, toIndex)
        End Sub

        Public Sub ClearLayers() Implements IMapControl2.ClearLayers
            mMap.ClearLayers()
        End Sub

        ' Draws the shape on the shown map flashCount times, interval milliseconds on and off;
        ' the symbol is ignored (a yellow fill). A map not on screen shows nothing.
        Public Sub FlashShape(shape As IGeometry, flashCount As Integer, interval As Integer, symbol As Object) Implements IMapControl2.FlashShape
            If shape Is Nothing OrElse shape.IsEmpty OrElse Host Is Nothing OrElse Not Host.IsHandleCreated OrElse Not Host.Visible Then Return
            Dim corners As New List(Of IPoint)
            If TypeOf shape Is IEnvelope Then
                Dim box As IEnvelope = CType(shape, IEnvelope)
                corners.AddRange({box.LowerLeft, box.UpperLeft, box.UpperRight, box.LowerRight})
            ElseIf TypeOf shape Is IPointCollection Then
                Dim points As IPointCollection = CType(shape, IPointCollection)
                For i As Integer = 0 To points.PointCount - 1
                    corners.Add(points.Point(i))
                Next
            Else
                corners.Add(CType(shape, IPoint))
            End If
            Dim pixels As New List(Of System.Drawing.Point)
            For Each corner As IPoint In corners
                Dim x, y As Integer
                mMap.Transformation.FromMapPoint(corner, x, y)
                pixels.Add(New System.Drawing.Point(x, y))
            Next
            For i As Integer = 1 To flashCount
                Using g As Graphics = Host.CreateGraphics()
                    If TypeOf shape Is IPolyline Then
                        Using pen As New Pen(Color.Yellow, 3)
                            g.DrawLines(pen, pixels.ToArray())
                        End Using
                    ElseIf pixels.Count = 1 Then
                        g.FillRectangle(Brushes.Yellow, pixels(0).X - 4, pixels(0).Y - 4, 8, 8)
                    Else
                        g.FillPolygon(Brushes.Yellow, pixels.ToArray())
                    End If
                End Using
                Threading.Thread.Sleep(interval)
                Host.Refresh()
                Threading.Thread.Sleep(interval)
            Next
        End Sub

        ' Starts a pan at the press that called it; the control's following mouse moves drag the
        ' view with the mouse and the release ends it (it does not block until the release).
        Public Sub Pan() Implements IMapControl2.Pan
            PanStart = PressPixel
            PanExtent = mMap.Extent
        End Sub

        Public Sub Refresh() Implements IMapControl2.Refresh
            mMap.Refresh()
        End Sub

        ' A tracking call cannot wait for the gesture here: it returns what the control has
        ' recorded of the gesture (AxMapControl hands it the presses, moves and releases).
        ' A line or an area is sketched by clicking its vertices and ends with a double-click;
        ' until then TrackLine and TrackPolygon return Nothing.
        Public Function TrackLine() As IGeometry Implements IMapControl2.TrackLine
            Return TrackSketch(New Polyline, 2)
        End Function

        Public Function TrackPolygon() As IGeometry Implements IMapControl2.TrackPolygon
            Return TrackSketch(New Polygon, 3)
        End Function

        ' The box from the press to where the mouse is now (a click gives a box of no size).
        ' When the mouse is released away from the press, the press is handed to the tool again
        ' so that it tracks the whole box.
        Public Function TrackRectangle() As IEnvelope Implements IMapControl2.TrackRectangle
            Dim box As New Envelope
            If PressPoint IsNot Nothing Then box.PutCoords(PressPoint.X, PressPoint.Y, DragPoint.X, DragPoint.Y)
            box.SpatialReference = mMap.SpatialReference
            RectangleTracked = True
            Return box
        End Function

        Private ReadOnly Sketch As New List(Of IPoint)
        Private SketchFinished As Boolean
        Private PressPixel As System.Drawing.Point
        Private PressPoint As IPoint
        Private DragPoint As IPoint
        Private RectangleTracked As Boolean

        Private Function TrackSketch(shape As PointCollectionGeometry, leastPoints As Integer) As IGeometry
            If Not SketchFinished OrElse Sketch.Count < leastPoints Then Return Nothing
            For Each p As IPoint In Sketch
                shape.AddPoint(p)
            Next
            shape.SpatialReference = mMap.SpatialReference
            Sketch.Clear()
            Return shape
        End Function

        Private Function ToMapPoint(x As Integer, y As Integer) As IPoint
            Return mMap.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y)
        End Function

        ' A press adds a vertex to the sketch (a second press on the same spot adds none); the
        ' press of a double-click ends it. The next press after that starts a new sketch.
        Friend Sub Press(button As Integer, shift As Integer, x As Integer, y As Integer, clicks As Integer)
            Dim p As IPoint = ToMapPoint(x, y)
            If SketchFinished Then Sketch.Clear()
            If Sketch.Count = 0 OrElse Sketch(Sketch.Count - 1).X <> p.X OrElse Sketch(Sketch.Count - 1).Y <> p.Y Then Sketch.Add(p)
            SketchFinished = clicks >= 2
            PressPixel = New System.Drawing.Point(x, y)
            PressPoint = p
            DragPoint = p
            RectangleTracked = False
            If CurrentTool IsNot Nothing Then CurrentTool.OnMouseDown(button, shift, x, y)
        End Sub

        Friend Sub Move(x As Integer, y As Integer)
            PanTo(x, y, False)
            If PressPoint IsNot Nothing Then DragPoint = ToMapPoint(x, y)
        End Sub

        Friend Sub Release(button As Integer, shift As Integer, x As Integer, y As Integer)
            PanTo(x, y, True)
            If PressPoint IsNot Nothing Then
                DragPoint = ToMapPoint(x, y)
                If RectangleTracked AndAlso CurrentTool IsNot Nothing AndAlso (DragPoint.X <> PressPoint.X OrElse DragPoint.Y <> PressPoint.Y) Then
                    CurrentTool.OnMouseDown(button, shift, PressPixel.X, PressPixel.Y)
                End If
            End If
            PressPoint = Nothing
            RectangleTracked = False
            If CurrentTool IsNot Nothing Then CurrentTool.OnMouseUp(button, shift, x, y)
        End Sub

        ' The tool that receives mouse and key input; the one it replaces is deactivated.
        Public Property CurrentTool As ITool
            Get
                Return mCurrentTool
            End Get
            Set(value As ITool)
                If mCurrentTool IsNot Nothing AndAlso mCurrentTool IsNot value Then mCurrentTool.Deactivate()
                If mCurrentTool IsNot value Then Sketch.Clear()
                mCurrentTool = value
            End Set
        End Property

        Public Property MousePointer As esriControlsMousePointer
            Get
                Return mMousePointer
            End Get
            Set(value As esriControlsMousePointer)
                mMousePointer = value
                If Host IsNot Nothing Then
                    ' Only the hourglass is told apart; every other value shows the default
                    ' cursor.
                    Host.Cursor = If(value = esriControlsMousePointer.esriPointerHourglass, Cursors.WaitCursor, Cursors.Default)
                End If
            End Set
        End Property

        Public Property OleDropEnabled As Boolean
            Get
                Return Host IsNot Nothing AndAlso Host.AllowDrop
            End Get
            Set(value As Boolean)
                If Host IsNot Nothing Then Host.AllowDrop = value
            End Set
        End Property

        ''' <summary>
        ''' Both values are only stored; the control never draws a border or scrollbars, unlike the
        ''' engine's map control.
        ''' </summary>
        Public Property BorderStyle As esriControlsBorderStyle
        Public Property ShowScrollbars As Boolean

        ' A map document is an existing file named *.mxd.
        Public Function CheckMxFile(fileName As String) As Boolean
            ' Only existence and extension are checked here, unlike the engine, whose CheckMxFile
            ' also checks that the file is a map document it can open. Any existing file ending in
            ' .mxd passes here.
            Return Not String.IsNullOrEmpty(fileName) AndAlso IO.File.Exists(fileName) AndAlso
                String.Equals(IO.Path.GetExtension(fileName), ".mxd", StringComparison.OrdinalIgnoreCase)
        End Function

        ' The document's layers replace the map's, first line on top; the map takes the first
        ' layer's reference and shows them all.
        Public Sub LoadMxFile(fileName As String)
            If Not CheckMxFile(fileName) Then Throw New ArgumentException("Not a map document: " & fileName)
            Dim layers As List(Of ILayer) = DataLayers.FromPath(fileName)
            mMap.ClearLayers()
            For index As Integer = layers.Count - 1 To 0 Step -1
                mMap.InsertLayer(layers(index), 0)
            Next
            Dim first As ESRI.ArcGIS.Geodatabase.IGeoDataset = layers.OfType(Of ESRI.ArcGIS.Geodatabase.IGeoDataset)().FirstOrDefault()
            If first IsNot Nothing Then mMap.SpatialReference = first.SpatialReference
            mMap.Extent = mMap.FullExtent
            mMap.Refresh()
        End Sub

        ' The press and view a pan started from.
        Private PanStart As System.Drawing.Point?
        Private PanExtent As IEnvelope

        ' Moves the view by the drag from the pan's start to (x, y); ends the pan when asked.
        Friend Sub PanTo(x As Integer, y As Integer, finish As Boolean)
            If Not PanStart.HasValue Then Return
            Dim transformation As IDisplayTransformation = mMap.ScreenDisplay.DisplayTransformation
            Dim from As IPoint = transformation.ToMapPoint(PanStart.Value.X, PanStart.Value.Y)
            Dim [to] As IPoint = transformation.ToMapPoint(x, y)
            Dim view As IEnvelope = PanExtent.Envelope
            view.PutCoords(view.XMin + from.X - [to].X, view.YMin + from.Y - [to].Y, view.XMax + from.X - [to].X, view.YMax + from.Y - [to].Y)
            mMap.Extent = view
            mMap.Refresh()
            If finish Then PanStart = Nothing
        End Sub
    End Class

    ' The Windows Forms control that shows the map; the map itself is the MapControlClass
    ' returned by Object, which most members forward to.
    Public Class AxMapControl
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly MapControlObject As New MapControlClass

        Public Shadows Event OnMouseMove As IMapControlEvents2_Ax_OnMouseMoveEventHandler
        Public Event OnOleDrop As IMapControlEvents2_Ax_OnOleDropEventHandler

        Public Sub New()
            MapControlObject.Host = Me
            AddHandler MouseMove, AddressOf HandleMouseMove
            UpdateDeviceSize()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property [Object] As Object
            Get
                Return MapControlObject
            End Get
        End Property

        Public ReadOnly Property Map As IMap
            Get
                Return MapControlObject.Map
            End Get
        End Property

        Public Property Extent As IEnvelope
            Get
                Return MapControlObject.Extent
            End Get
            Set(value As IEnvelope)
                MapControlObject.Extent = value
            End Set
        End Property

        Public Property FullExtent As IEnvelope
            Get
                Return MapControlObject.FullExtent
            End Get
            Set(value As IEnvelope)
                MapControlObject.FullExtent = value
            End Set
        End Property

        Public Property SpatialReference As ISpatialReference
            Get
                Return MapControlObject.SpatialReference
            End Get
            Set(value As ISpatialReference)
                MapControlObject.SpatialReference = value
            End Set
        End Property

        Public ReadOnly Property LayerCount As Integer
            Get
                Return MapControlObject.LayerCount
            End Get
        End Property

        Public Sub AddLayer(layer As ILayer, Optional toIndex As Integer = 0)
            MapControlObject.AddLayer(layer, toIndex)
        End Sub

        Public Sub ClearLayers()
            MapControlObject.ClearLayers()
        End Sub

        Public Property CurrentTool As ITool
            Get
                Return MapControlObject.CurrentTool
            End Get
            Set(value As ITool)
                MapControlObject.CurrentTool = value
                ShowToolCursor()
            End Set
        End Property

        Public Property MousePointer As esriControlsMousePointer
            Get
                Return MapControlObject.MousePointer
            End Get
            Set(value As esriControlsMousePointer)
                MapControlObject.MousePointer = value
            End Set
        End Property

        Public Property OleDropEnabled As Boolean
            Get
                Return MapControlObject.OleDropEnabled
            End Get
            Set(value As Boolean)
                MapControlObject.OleDropEnabled = value
            End Set
        End Property

        Public Property BorderStyle As esriControlsBorderStyle
            Get
                Return MapControlObject.BorderStyle
            End Get
            Set(value As esriControlsBorderStyle)
                MapControlObject.BorderStyle = value
            End Set
        End Property

        Public Property ShowScrollbars As Boolean
            Get
                Return MapControlObject.ShowScrollbars
            End Get
            Set(value As Boolean)
                MapControlObject.ShowScrollbars = value
            End Set
        End Property

        Public Function CheckMxFile(fileName As String) As Boolean
            Return MapControlObject.CheckMxFile(fileName)
        End Function

        Public Sub LoadMxFile(fileName As String)
            MapControlObject.LoadMxFile(fileName)
        End Sub

#Region "Input handed to the current tool"

        Private Shared Function ToolButton(button As MouseButtons) As Integer
            Dim result As Integer = 0
            If (button And MouseButtons.Left) = MouseButtons.Left Then result = result Or 1
            If (button And MouseButtons.Right) = MouseButtons.Right Then result = result Or 2
            If (button And MouseButtons.Middle) = MouseButtons.Middle Then result = result Or 4
            Return result
        End Function

        Private Shared Function ToolShift() As Integer
            Dim result As Integer = 0
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then result = result Or 1
            If (ModifierKeys And Keys.Control) = Keys.Control Then result = result Or 2
            If (ModifierKeys And Keys.Alt) = Keys.Alt Then result = result Or 4
            Return result
        End Function

        Private Sub UpdateDeviceSize()
            With MapControlObject.MapObject.Transformation
                .DeviceWidth = ClientSize.Width
                .DeviceHeight = ClientSize.Height
            End With
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            UpdateDeviceSize()
            MyBase.OnResize(e)
        End Sub

        ' The map shows the current tool's cursor (a handle); a tool whose cursor fails throws.
        Private Sub ShowToolCursor()
            If CurrentTool Is Nothing Then Return
            Dim handle As Integer = CurrentTool.Cursor
            If handle <> 0 AndAlso Cursor.Handle.ToInt32() <> handle Then Cursor = New Cursor(New IntPtr(handle))
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            MapControlObject.Press(ToolButton(e.Button), ToolShift(), e.X, e.Y, e.Clicks)
            ShowToolCursor()
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            MapControlObject.Release(ToolButton(e.Button), ToolShift(), e.X, e.Y)
            ShowToolCursor()
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            If CurrentTool IsNot Nothing Then CurrentTool.OnDblClick()
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If CurrentTool IsNot Nothing Then CurrentTool.OnKeyDown(e.KeyValue, ToolShift())
            ShowToolCursor()
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If CurrentTool IsNot Nothing Then CurrentTool.OnKeyUp(e.KeyValue, ToolShift())
            ShowToolCursor()
        End Sub

        ' The tool sees the move first; then OnMouseMove reports the point in map units.
        Private Sub HandleMouseMove(sender As Object, e As MouseEventArgs)
            Dim button As Integer = ToolButton(e.Button)
            Dim shift As Integer = ToolShift()
            MapControlObject.Move(e.X, e.Y)
            If CurrentTool IsNot Nothing Then CurrentTool.OnMouseMove(button, shift, e.X, e.Y)
            ShowToolCursor()
            Dim p As IPoint = MapControlObject.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(e.X, e.Y)
            RaiseEvent OnMouseMove(Me, New IMapControlEvents2_OnMouseMoveEvent(button, shift, e.X, e.Y, p.X, p.Y))
        End Sub

        ' Drags are reported through OnOleDrop; the effect the handler sets is the one shown.
        Private Sub RaiseOleDrop(action As esriControlsDropAction, e As DragEventArgs)
            Dim client As System.Drawing.Point = PointToClient(New System.Drawing.Point(e.X, e.Y))
            Dim args As New IMapControlEvents2_OnOleDropEvent(action, New DataObjectHelper(e.Data), CInt(e.Effect),
                                                               ToolButton(MouseButtons), ToolShift(), client.X, client.Y)
            RaiseEvent OnOleDrop(Me, args)
            e.Effect = CType(args.effect, DragDropEffects)
        End Sub

        Protected Overrides Sub OnDragEnter(e As DragEventArgs)
            MyBase.OnDragEnter(e)
            RaiseOleDrop(esriControlsDropAction.esriDropActionEnter, e)
        End Sub

        Protected Overrides Sub OnDragOver(e As DragEventArgs)
            MyBase.OnDragOver(e)
            RaiseOleDrop(esriControlsDropAction.esriDropActionOver, e)
        End Sub

        Protected Overrides Sub OnDragDrop(e As DragEventArgs)
            MyBase.OnDragDrop(e)
            RaiseOleDrop(esriControlsDropAction.esriDropActionDrop, e)
        End Sub

#End Region
    End Class

    Public Interface IHookHelper
        ReadOnly Property ActiveView As IActiveView
        ReadOnly Property FocusMap As IMap
        Property Hook As Object
    End Interface

    ' Finds the view and map of whatever it is hooked to (a map control or an active view).
    Public Class HookHelper
        Implements IHookHelper

        Public Property Hook As Object Implements IHookHelper.Hook

        Public ReadOnly Property ActiveView As IActiveView Implements IHookHelper.ActiveView
            Get
                If TypeOf Hook Is IMapControl2 Then Return CType(Hook, IMapControl2).ActiveView
                Return TryCast(Hook, IActiveView)
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IHookHelper.FocusMap
            Get
                Dim view As IActiveView = ActiveView
                If view Is Nothing Then Return Nothing
                Return view.FocusMap
            End Get
        End Property
    End Class

End Namespace
