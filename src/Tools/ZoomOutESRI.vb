' Zoom-out tool driven by press, drag and release. OnMouseDown stores the map point of the press,
' and OnMouseMove starts a rubber-band box there on the first move and stretches it afterwards.
' OnMouseUp doubles the extent around the press point for a click or a box with a zero side. For a
' real box it scales the view out by view size over box size, placing the current view where the
' box was drawn.
Option Explicit On
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

Namespace Tools
    Friend NotInheritable Class ZoomOutESRI
        Inherits ArcEngine

#Region "Void Declarations"

        Public Sub New()
            MyBase.New("ZoomOut")
        End Sub

#End Region

#Region "Tool Overrides"
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            If MapControl.ActiveView Is Nothing Then Exit Sub
            Dim av As IActiveView = MapControl.ActiveView
            MapPoint = av.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            IsMouseDown = True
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

        Public Overrides Sub OnMouseUp(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
            If Not IsMouseDown Then Exit Sub
            Dim av As IActiveView = MapControl.ActiveView

            Dim newExtent As IEnvelope
            Dim NewEnv As IEnvelope = Nothing
            If MapFeedBack IsNot Nothing Then
                NewEnv = MapFeedBack.Stop

                ' Test for user double clicking on map or just with points that coincide exactly
                ' Such as a marker in geocoder search: such a box zooms as a click does.
                If (NewEnv.Width = 0 Or NewEnv.Height = 0) Then
                    ' A zero-width or zero-height box is handled like a click, which keeps the
                    ' divisions by NewEnv.Width and NewEnv.Height below from dividing by zero.
                    MapFeedBack = Nothing
                    IsMouseDown = False
                End If
            End If
            If MapFeedBack Is Nothing Then
                newExtent = av.Extent
                ' Ratio 2 doubles both sides, for example 100 by 80 to 200 by 160, and CenterAt
                ' places the result on the press point.
                newExtent.Expand(2, 2, True)
                newExtent.CenterAt(MapPoint)
            Else

                ' The vertical case works like the horizontal one. With view YMin 0 and height 80,
                ' and a box at YMin 20 with height 20, the factor is 4. The new height is 320 and
                ' the new YMin is 0 - 20 * 4 = -80, so the extent spans -80 to 240. The old view
                ' then fills the quarter to half band where the box sat.
                Dim ViewWidthInWidthOfNewEnvelope As Double = av.Extent.Width * (av.Extent.Width / NewEnv.Width)
                Dim ViewHeightInHeightOfNewEnvelope As Double = av.Extent.Height * (av.Extent.Height / NewEnv.Height)

                newExtent = New ESRI.ArcGIS.Geometry.Envelope

                newExtent.PutCoords(av.Extent.XMin - (NewEnv.XMin - av.Extent.XMin) * (av.Extent.Width / NewEnv.Width), av.Extent.YMin - (NewEnv.YMin - av.Extent.YMin) * (av.Extent.Height / NewEnv.Height), av.Extent.XMin - (NewEnv.XMin - av.Extent.XMin) * (av.Extent.Width / NewEnv.Width) + ViewWidthInWidthOfNewEnvelope, av.Extent.YMin - (NewEnv.YMin - av.Extent.YMin) * (av.Extent.Height / NewEnv.Height) + ViewHeightInHeightOfNewEnvelope)

            End If
            av.Extent = newExtent
            av.Refresh()
            ' Both are reset so the next press starts a new box.
            MapFeedBack = Nothing
            IsMouseDown = False
        End Sub
#End Region
    End Class
End Namespace
