Imports ESRI.ArcGIS.SystemUI

Namespace Global.Galrono.Compass.Map.ArcMap.Tools
    ''' <summary>
    ''' The native identify tool: shows what lies under the click.
    ''' </summary>
    Public Class Identify
        Inherits Global.Galrono.Compass.Map.ArcEngine.Tools.Zoom

        Protected Overrides ReadOnly Property ArcAssemblyName() As String
            Get
                Return "Galrono.Compass.Map.ArcEngine."
            End Get
        End Property

        Public Overrides Sub OnCreate(ByVal hook As Object)
            MyBase.OnCreate(hook)
            Me.MapControl = DirectCast(hook, ESRI.ArcGIS.Controls.IMapControl2)
        End Sub

        Public Overrides Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
            Throw New NotImplementedException("issue 7")
        End Sub

    End Class
End Namespace
