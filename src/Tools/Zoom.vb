' Abstract ArcGIS Engine tool that implements ICommand and ITool and holds the state a
' drag-to-zoom tool needs. That state is the hook helper, the rubber-band envelope feedback, a
' press point, a mouse-down flag and the cursors. The icon-name constructor loads the zoom cursors
' from embedded resources, and OnCreate attaches the hook and map control. The mouse handlers are
' empty overridables, so a derived class supplies press, move and release behaviour through these
' shared fields. Escape in OnKeyDown cancels a drag in progress, and the Cursor property picks a
' cursor from the same state.
Option Explicit On
Imports System.Windows.Forms
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geometry

Namespace Tools
    Public MustInherit Class Zoom
        Implements ICommand, ITool

#Region " Private Declarations "

        Protected HookHelper As IHookHelper

        ''' <summary>
        ''' Rubber-band box shown during a drag; Escape in OnKeyDown sets it back to Nothing.
        ''' </summary>
        Protected MapFeedBack As ESRI.ArcGIS.Display.INewEnvelopeFeedback
        Protected MapPoint As ESRI.ArcGIS.Geometry.IPoint

        ''' <summary>
        ''' True while a drag is in progress; Cursor reads it to show MoveZoomCur, and OnKeyDown
        ''' reads it to decide whether Escape cancels anything.
        ''' </summary>
        Protected IsMouseDown As Boolean

        Protected ZoomCur As System.Windows.Forms.Cursor
        Protected MoveZoomCur As System.Windows.Forms.Cursor

        Protected CurrentBitmap As System.Drawing.Bitmap

        Protected CurrentHtBitmap As IntPtr

        Protected AssemblyName As String

        ''' <summary>
        ''' The map control the tool works on, taken from the hook in OnCreate.
        ''' </summary>
        Protected Property MapControl As IMapControl2

        ''' <summary>
        ''' The cursor of a tool that has no zoom cursors.
        ''' </summary>
        Protected Property ActionCursor As System.Windows.Forms.Cursor

        Protected MustOverride ReadOnly Property ArcAssemblyName() As String

#End Region

        Public Sub New()
            HookHelper = New HookHelper
        End Sub

        Public Sub New(ByVal iconBaseName As String)
            ' Cursors are loaded only when the assembly has at least one embedded resource;
            ' otherwise ZoomCur and MoveZoomCur stay Nothing.
            Dim strNames() As String = Me.GetType.Assembly.GetManifestResourceNames

            If strNames.GetLength(0) > 0 Then
                ZoomCur = New Cursor(Me.GetType().Assembly.GetManifestResourceStream(ArcEngineRootNamespace & iconBaseName & ".cur"))
                ' The move cursor's resource name repeats the base name, so iconBaseName "ZoomIn"
                ' gives ArcEngineRootNamespace followed by "ZoomInMoveZoomIn.cur".
                MoveZoomCur = New Cursor(Me.GetType().Assembly.GetManifestResourceStream(ArcEngineRootNamespace & iconBaseName & "Move" & iconBaseName & ".cur"))
            End If
            HookHelper = New HookHelper
        End Sub

#Region "ICommand Interface"

        ''' <summary>
        ''' ActionCursor takes priority when set; otherwise the move cursor shows during a drag and
        ''' the zoom cursor shows at rest. After the parameterless constructor neither zoom cursor
        ''' is loaded, so ActionCursor has to be set before this is read.
        ''' </summary>
        Public ReadOnly Property Cursor() As Integer Implements ESRI.ArcGIS.SystemUI.ITool.Cursor
            Get
                If ActionCursor IsNot Nothing Then
                    Return ActionCursor.Handle.ToInt32
                End If
                If IsMouseDown Then
                    Return MoveZoomCur.Handle.ToInt32
                End If
                Return ZoomCur.Handle.ToInt32
            End Get
        End Property

        Public Overridable Function Deactivate() As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.Deactivate
            Return True
        End Function

        ''' <summary>
        ''' The empty body returns the default False, so the host treats the context menu as not
        ''' handled.
        ''' </summary>
        Public Function OnContextMenu(ByVal x As Integer, ByVal y As Integer) As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.OnContextMenu

        End Function

        Public Sub OnDblClick() Implements ESRI.ArcGIS.SystemUI.ITool.OnDblClick

        End Sub

        Public Overridable Sub OnKeyDown(ByVal keyCode As Integer, ByVal Shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyDown
            ' Clearing the flag and the feedback ends the drag, and the foreground refresh erases
            ' the rubber-band box still on screen.
            If IsMouseDown AndAlso keyCode = Keys.Escape Then
                IsMouseDown = False
                MapFeedBack = Nothing
                HookHelper.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewForeground, Nothing, Nothing)
            End If
        End Sub

        Public Overridable Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyUp
        End Sub

        Public Overridable Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseDown
        End Sub

        Public Overridable Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseMove
        End Sub

        Public Overridable Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseUp
        End Sub

        Public Sub Refresh(ByVal hdc As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.Refresh
        End Sub

        ''' <summary>
        ''' Returning 0 here and Nothing from the text members below leaves the command without a
        ''' bitmap, caption, category, help, message, name or tooltip.
        ''' </summary>
        Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The empty getter returns the Boolean default, False, so the tool never reports itself as
        ''' checked.
        ''' </summary>
        Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
            Get

            End Get
        End Property

        ''' <summary>
        ''' The tool stays disabled until HookHelper has a focus map, for example before OnCreate
        ''' has supplied a hook.
        ''' </summary>
        Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
            Get
                Dim boolEnabled As Boolean = True

                If HookHelper.FocusMap Is Nothing Then
                    boolEnabled = False
                End If

                Return boolEnabled

            End Get
        End Property

        Public ReadOnly Property HelpContextID() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Message() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Message
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick

        End Sub

        ''' <summary>
        ''' A Nothing hook is ignored. TryCast leaves MapControl as Nothing when the hook is not an
        ''' IMapControl2, so handlers that reach MapControl.ActiveView need a map control host.
        ''' Resetting IsMouseDown makes each new hook start outside a drag.
        ''' </summary>
        Public Overridable Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
            If Not hook Is Nothing Then
                HookHelper.Hook = hook
                MapControl = TryCast(hook, IMapControl2)
            End If
            IsMouseDown = False
        End Sub

        Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
            Get
                Return Nothing
            End Get
        End Property

#End Region

    End Class
End Namespace
