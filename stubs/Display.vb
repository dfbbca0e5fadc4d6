' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.Display: a small working substitute
' with only the members the plug-in calls. It is not the engine.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Interface IColor
        ' Red + Green * 256 + Blue * 65536.
        Property RGB As Integer
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor

        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue

        Public Property RGB As Integer Implements IColor.RGB
            Get
                Return Red + Green * 256 + Blue * 65536
            End Get
            Set(value As Integer)
                Red = value And &HFF
                Green = (value >> 8) And &HFF
                Blue = (value >> 16) And &HFF
            End Set
        End Property
    End Class

    Public Class RgbColorClass
        Inherits RgbColor
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Color As IColor
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
    End Interface

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Color As IColor
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
    End Interface

    Public Class SimpleLineSymbolClass
        Implements ISimpleLineSymbol

        Public Property Color As IColor = New RgbColor Implements ILineSymbol.Color
    End Class

    Public Class SimpleFillSymbolClass
        Implements ISimpleFillSymbol

        Public Property Color As IColor = New RgbColor Implements IFillSymbol.Color
    End Class

    Public Interface IDisplayTransformation
        Function ToMapPoint(x As Integer, y As Integer) As IPoint
    End Interface

    Public Interface IScreenDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
    End Interface

    ' Maps the device (control client area, y down) onto the visible extent, which it reads
    ' from its source each time.
    Public Class DisplayTransformation
        Implements IDisplayTransformation

        Private ReadOnly VisibleExtent As Func(Of IEnvelope)

        ''' <summary>
        ''' Both device sizes start at 1 and nothing in this class follows the window, unlike the
        ''' engine, whose device frame tracks the display's window. Until they are set, x = 1 on an
        ''' extent 100 wide already maps to XMin + 100.
        ''' </summary>
        Public Property DeviceWidth As Integer = 1
        Public Property DeviceHeight As Integer = 1

        Public Sub New(visibleExtent As Func(Of IEnvelope))
            Me.VisibleExtent = visibleExtent
        End Sub

        Public Function ToMapPoint(x As Integer, y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim bounds As IEnvelope = VisibleExtent()
            Dim p As New ESRI.ArcGIS.Geometry.Point
            p.PutCoords(bounds.XMin + x * bounds.Width / Math.Max(DeviceWidth, 1),
                        bounds.YMax - y * bounds.Height / Math.Max(DeviceHeight, 1))
            p.SpatialReference = bounds.SpatialReference
            Return p
        End Function

        ' The device pixel of a map point (the inverse of ToMapPoint, rounded).
        Public Sub FromMapPoint(p As IPoint, ByRef x As Integer, ByRef y As Integer)
            Dim bounds As IEnvelope = VisibleExtent()
            x = CInt(Math.Round((p.X - bounds.XMin) * Math.Max(DeviceWidth, 1) / bounds.Width))
            y = CInt(Math.Round((bounds.YMax - p.Y) * Math.Max(DeviceHeight, 1) / bounds.Height))
        End Sub
    End Class

    Public Class ScreenDisplay
        Implements IScreenDisplay

        Private ReadOnly Transformation As Global.ESRI.ArcGIS.Display.DisplayTransformation

        Public Sub New(transformation As Global.ESRI.ArcGIS.Display.DisplayTransformation)
            Me.Transformation = transformation
        End Sub

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IScreenDisplay.DisplayTransformation
            Get
                Return Transformation
            End Get
        End Property
    End Class

    Public Interface INewEnvelopeFeedback
        Property Display As IScreenDisplay
        Sub Start(p As IPoint)
        Sub MoveTo(p As IPoint)
        Function [Stop]() As IEnvelope
    End Interface

    ' Rubber-band box: the envelope between the start point and the last point moved to.
    Public Class NewEnvelopeFeedbackClass
        Implements INewEnvelopeFeedback

        Private StartPoint As IPoint
        Private CurrentPoint As IPoint

        Public Property Display As IScreenDisplay Implements INewEnvelopeFeedback.Display

        ''' <summary>
        ''' Start and MoveTo only store points and nothing is drawn on Display, unlike the engine,
        ''' which draws the rubber-band box on the screen as the mouse moves.
        ''' </summary>
        Public Sub Start(p As IPoint) Implements INewEnvelopeFeedback.Start
            StartPoint = p
            CurrentPoint = p
        End Sub

        Public Sub MoveTo(p As IPoint) Implements INewEnvelopeFeedback.MoveTo
            CurrentPoint = p
        End Sub

        Public Function [Stop]() As IEnvelope Implements INewEnvelopeFeedback.Stop
            Dim box As New Envelope
            If StartPoint IsNot Nothing Then
                box.PutCoords(StartPoint.X, StartPoint.Y, CurrentPoint.X, CurrentPoint.Y)
                box.SpatialReference = StartPoint.SpatialReference
            End If
            StartPoint = Nothing
            Return box
        End Function
    End Class

    Public Class CancelTrackerClass
        Implements ESRI.ArcGIS.esriSystem.ITrackCancel

        Private Cancelled As Boolean

        Public Sub Cancel() Implements ESRI.ArcGIS.esriSystem.ITrackCancel.Cancel
            Cancelled = True
        End Sub

        ''' <summary>
        ''' This only reports whether Cancel was called, while the engine's tracker also checks for
        ''' the Escape key as it runs.
        ''' </summary>
        Public Function [Continue]() As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.Continue
            Return Not Cancelled
        End Function
    End Class

End Namespace
