Option Explicit On
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

Namespace Tools
    ''' <summary>
    ''' Two-click zoom in: the first press fixes a corner, moving draws a box, and the second press
    ''' zooms to the box, or to the first point if the mouse never moved.
    ''' </summary>
    Friend NotInheritable Class ZoomInCadCorp
        Inherits ArcEngine
#Region "Void Declarations"

        Public Sub New()
            MyBase.New("ZoomIn")
        End Sub
#End Region

#Region "Tool Overrides"

        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            If MapControl.ActiveView Is Nothing Then Exit Sub
            Dim av As IActiveView = MapControl.ActiveView

            If Not IsMouseDown Then
                MapPoint = av.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
                IsMouseDown = True
            Else
                Dim newExtent As IEnvelope
                If MapFeedBack IsNot Nothing Then
                    newExtent = MapFeedBack.Stop
                    ' Test for user double clicking on map or just with points that coincide exactly
                    ' Such as a marker in geocoder search: such a box zooms as a click does.
                    If (newExtent.Width = 0 Or newExtent.Height = 0) Then
                        MapFeedBack = Nothing
                    End If
                End If
                ' First click point on screen just set IsMouseDown through code above
                ' This is the second click, if MapFeedback is not set we just zoom on point
                If MapFeedBack Is Nothing Then ' created in Mouse move as first trigger
                    newExtent = av.Extent
                    ' Halving zooms in 2x; for example a 1000 by 800 view becomes 500 by 400, then
                    ' is centred on the first click.
                    newExtent.Expand(0.5, 0.5, True)
                    newExtent.CenterAt(MapPoint)
                End If

                ' Both fields are cleared so the next press starts a new gesture.
                IsMouseDown = False
                av.Extent = newExtent
                av.Refresh()
                MapFeedBack = Nothing
                IsMouseDown = False
            End If
        End Sub

        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            If Not IsMouseDown Then Exit Sub

            Dim av As IActiveView = MapControl.ActiveView
            ' The box is started lazily, so a click without movement leaves MapFeedBack as
            ' Nothing.
            If MapFeedBack Is Nothing Then
                MapFeedBack = New NewEnvelopeFeedbackClass()
                MapFeedBack.Display = av.ScreenDisplay
                MapFeedBack.Start(MapPoint)
            End If

            MapFeedBack.MoveTo(av.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y))
        End Sub
#End Region
    End Class
End Namespace
