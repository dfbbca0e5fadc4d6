' Zoom-in tool driven by press, drag and release. OnMouseDown records the map point of the press,
' and OnMouseMove draws a rubber-band box from that point. OnMouseUp zooms to the box, or halves
' the extent around the press point after a plain click or a box with no width or height.
Option Explicit On
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

Namespace Tools
    Friend NotInheritable Class ZoomInESRI
        Inherits ArcEngine
#Region "Private Declarations"
        Public Sub New()
            MyBase.New("ZoomIn")
        End Sub

#End Region

#Region "ITool Interface"

        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            If MapControl.ActiveView Is Nothing Then Exit Sub
            Dim av As IActiveView = MapControl.ActiveView

            MapPoint = av.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            IsMouseDown = True
        End Sub

        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            If Not IsMouseDown Then Return

            Dim av As IActiveView = MapControl.ActiveView
            If MapFeedBack Is Nothing Then
                MapFeedBack = New NewEnvelopeFeedbackClass()
                MapFeedBack.Display = av.ScreenDisplay
                MapFeedBack.Start(MapPoint)
            End If

            MapFeedBack.MoveTo(av.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y))
        End Sub

        Public Overrides Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
            If Not IsMouseDown Then Exit Sub

            Dim av As IActiveView = MapControl.ActiveView

            Dim newExtent As IEnvelope
            If MapFeedBack IsNot Nothing Then
                ' Stop ends the feedback and returns the dragged box in map coordinates, which
                ' becomes the new extent unless one side is zero.
                newExtent = MapFeedBack.Stop()

                ' Test for user double clicking on map or just with points that coincide exactly
                ' Such as a marker in geocoder search: such a box zooms as a click does.
                If (newExtent.Width = 0 Or newExtent.Height = 0) Then
                    MapFeedBack = Nothing
                    IsMouseDown = False
                End If

            End If
            ' This branch runs after a click with no move, when no feedback was made, or after a
            ' zero-size box. Expand by ratio turns a 1000 by 600 extent into 500 by 300, and
            ' CenterAt moves it onto the press point, giving a 2x zoom in.
            If MapFeedBack Is Nothing Then
                newExtent = av.Extent
                newExtent.Expand(0.5, 0.5, True)
                newExtent.CenterAt(MapPoint)
            End If

            av.Extent = newExtent
            av.Refresh()
            ' Clearing both means the next press starts a fresh box.
            MapFeedBack = Nothing
            IsMouseDown = False
        End Sub
#End Region

    End Class
End Namespace
