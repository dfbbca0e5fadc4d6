' A map tool built on the Zoom tool that, on a click, passes the click position to the attribute
' Identify. Between OnCreate and Deactivate it also flashes on its map control each shape the
' SelectSites FlashShape event sends.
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

        Public Sub New()
            ' The resource name must match the embedded cursor exactly, or no stream is found and
            ' the cursor cannot be built.
            Me.ActionCursor = New System.Windows.Forms.Cursor(Me.GetType().Assembly.GetManifestResourceStream("Galrono.Compass.Map.ArcEngine.Identify.cur"))
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            MyBase.OnCreate(hook)
            Me.MapControl = DirectCast(hook, ESRI.ArcGIS.Controls.IMapControl2)
            ' Each OnCreate adds one handler to the shared event and each Deactivate removes one,
            ' so the calls must pair or a shape flashes more than once.
            AddHandler Global.Galrono.Compass.Map.ArcEngine.Tools.Attribute.SelectSites.FlashShape, AddressOf FlashShape
        End Sub

        Public Overrides Function Deactivate() As Boolean
            RemoveHandler Global.Galrono.Compass.Map.ArcEngine.Tools.Attribute.SelectSites.FlashShape, AddressOf FlashShape
            Return MyBase.Deactivate
        End Function

        ''' <summary>
        ''' Flashes a shape the identify found on the map.
        ''' </summary>
        Private Sub FlashShape(ByVal shape As ESRI.ArcGIS.Geometry.IGeometry)
            ' Three flashes 300 ms apart; Missing.Value leaves the flash symbol to the control.
            Me.MapControl.FlashShape(shape, 3, 300, System.Reflection.Missing.Value)
        End Sub

        ''' <summary>
        ''' Shows the features under the click in the information form.
        ''' </summary>
        Public Overrides Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
            Dim identify As New Global.Galrono.Compass.Map.ArcEngine.Tools.Attribute.Identify(Me.MapControl)
            identify.IdentifyFeatures(x, y)
        End Sub

    End Class
End Namespace
