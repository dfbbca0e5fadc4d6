' Zoom-out tool driven by press, drag and release. The press records a map point, and dragging
' draws a rubber-band box from it. On release, a click or a box with no width or height doubles
' the extent around the press point. A real box zooms out so that the current view lands where the
' box was drawn.
Option Explicit On
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms

Namespace Tools
    Friend NotInheritable Class ZoomOut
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
            MapPoint = av.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            IsMouseDown = True
        End Sub

        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            If Not IsMouseDown Then Exit Sub

            Dim thisView As IActiveView = MapControl.ActiveView
            If MapFeedBack Is Nothing Then
                MapFeedBack = New NewEnvelopeFeedbackClass()
                MapFeedBack.Display = thisView.ScreenDisplay
                MapFeedBack.Start(MapPoint)
            End If

            MapFeedBack.MoveTo(thisView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y))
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
                    ' Dropping the feedback sends a zero-width or zero-height box down the click
                    ' path, which also keeps the divisions below from dividing by zero.
                    MapFeedBack = Nothing
                    IsMouseDown = False
                End If
            End If
            If MapFeedBack Is Nothing Then
                newExtent = av.Extent
                ' Expand by ratio 2 doubles width and height, for example 100 by 80 to 200 by 160,
                ' before CenterAt centres the result on the press point.
                newExtent.Expand(2, 2, True)
                newExtent.CenterAt(MapPoint)
            Else

                ' The zoom factor is view width over box width. With view XMin 0 and width 100,
                ' and a box at XMin 25 with width 50, the factor is 2. The new width is 200 and
                ' the new XMin is 0 - 25 * 2 = -50, so the extent runs from -50 to 150. The old
                ' view, 0 to 100, then fills the quarter to three-quarter span where the box sat.
                Dim ViewWidthInWidthOfNewEnvelope As Double = av.Extent.Width * (av.Extent.Width / NewEnv.Width)
                Dim ViewHeightInHeightOfNewEnvelope As Double = av.Extent.Height * (av.Extent.Height / NewEnv.Height)

                newExtent = New ESRI.ArcGIS.Geometry.Envelope
                newExtent.PutCoords(av.Extent.XMin - (NewEnv.XMin - av.Extent.XMin) * (av.Extent.Width / NewEnv.Width), av.Extent.YMin - (NewEnv.YMin - av.Extent.YMin) * (av.Extent.Height / NewEnv.Height), av.Extent.XMin - (NewEnv.XMin - av.Extent.XMin) * (av.Extent.Width / NewEnv.Width) + ViewWidthInWidthOfNewEnvelope, av.Extent.YMin - (NewEnv.YMin - av.Extent.YMin) * (av.Extent.Height / NewEnv.Height) + ViewHeightInHeightOfNewEnvelope)

            End If

            av.Extent = newExtent
            av.Refresh()

            MapFeedBack = Nothing
            IsMouseDown = False
        End Sub
#End Region
    End Class
End Namespace
