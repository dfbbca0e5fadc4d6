Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports System.Drawing
Imports System.Drawing.Drawing2D
Namespace Tools
    Friend NotInheritable Class Pan
        Inherits ArcEngine

#Region "Constructor"
        Public Sub New()
            ' "Pan" is the base name used to find the tool's icon.
            MyBase.New("Pan")

        End Sub
#End Region

#Region "Overrides"

        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            ' two things here for Pan
            ' The IsMouseDown is set to true for the HookHelper
            ' OnMouseDown gets called when the mouse button is pressed to
            '   start a pan operation - and calls the MapControl.Pan() method
            IsMouseDown = True
            ' Clicks before OnCreate has set MapControl are ignored.
            If Not Me.MapControl Is Nothing Then
                ' Pan tracks the drag itself and returns once the pan ends.
                Me.MapControl.Pan()
            End If

        End Sub

        Public Overrides Sub OnKeyUp(keyCode As Integer, shift As Integer)
            IsMouseDown = False
        End Sub

        ' OnCreate is called as soon as the HookHelper object is hooked together
        '   and ready to be used - grab a hook to the map control

        Public Overrides Sub OnCreate(hook As Object)
            MyBase.OnCreate(hook)
            ' The hook must be an IMapControl2, or the DirectCast throws.
            Me.MapControl = DirectCast(hook, ESRI.ArcGIS.Controls.IMapControl2)
        End Sub

#End Region

    End Class
End Namespace
