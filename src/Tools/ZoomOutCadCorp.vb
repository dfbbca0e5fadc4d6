' Zoom-out tool driven by two clicks rather than a press and release. The first OnMouseDown
' records the map point and sets the drag flag, OnMouseMove draws a rubber-band box while that
' flag is set, and the second OnMouseDown finishes. A second click without movement, or one that
' leaves a box with no width or height, doubles the extent around the first point. Otherwise the
' view zooms out so that the current extent lands where the box was drawn.
Option Explicit On
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

Namespace Tools
    Friend NotInheritable Class ZoomOutCadCorp
        Inherits ArcEngine

#Region "Void Declarations"

        Public Sub New()
            MyBase.New("ZoomOut")
        End Sub

#End Region

#Region "Tool Overrides "
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            If MapControl.ActiveView Is Nothing Then Exit Sub
            Dim av As IActiveView = MapControl.ActiveView

            If Not IsMouseDown Then
                MapPoint = av.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
                IsMouseDown = True
            Else
                ' First click point on screen just set IsMouseDown through code above
                ' This is the second click, if MapFeedback is not set we just zoom on point
                Dim newExtent As IEnvelope
                If MapFeedBack IsNot Nothing Then
                    ' The box returned by Stop stays in newExtent and is reused as the result
                    ' envelope below.
                    newExtent = MapFeedBack.Stop
                    ' Test for user double clicking on map or just with points that coincide exactly
                    ' Such as a marker in geocoder search: such a box zooms as a click does.
                    If (newExtent.Width = 0 Or newExtent.Height = 0) Then
                        MapFeedBack = Nothing
                    End If
                End If
                If MapFeedBack Is Nothing Then
                    newExtent = av.Extent
                    ' Doubles the view, for example 100 by 80 to 200 by 160, centred on the first
                    ' click.
                    newExtent.Expand(2, 2, True)
                    newExtent.CenterAt(MapPoint)
                Else
                    Dim ViewWidthInWidthOfNewEnvelope As Double = av.Extent.Width * (av.Extent.Width / newExtent.Width)
                    Dim ViewHeightInHeightOfNewEnvelope As Double = av.Extent.Height * (av.Extent.Height / newExtent.Height)

                    ' PutCoords overwrites newExtent in place, but all four arguments are
                    ' evaluated first, so each still reads the box's own XMin, YMin, width and
                    ' height. The geometry matches the press-and-release zoom out: a 50-wide box
                    ' at 25 in a 100-wide view at 0 yields an extent from -50 to 150.
                    newExtent.PutCoords(av.Extent.XMin - (newExtent.XMin - av.Extent.XMin) * (av.Extent.Width / newExtent.Width), av.Extent.YMin - (newExtent.YMin - av.Extent.YMin) * (av.Extent.Height / newExtent.Height), av.Extent.XMin - (newExtent.XMin - av.Extent.XMin) * (av.Extent.Width / newExtent.Width) + ViewWidthInWidthOfNewEnvelope, av.Extent.YMin - (newExtent.YMin - av.Extent.YMin) * (av.Extent.Height / newExtent.Height) + ViewHeightInHeightOfNewEnvelope)
                End If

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
