Imports System.Windows.Forms.Cursor
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports Galrono.Compass.Map.ArcEngine.Tools.Attribute

Namespace Tools
''' <summary>
''' Identify tool. Each click is passed to Attribute.Identify as pixel coordinates.
''' </summary>
Friend NotInheritable Class IdentifyTool
    Inherits ArcEngine

#Region "variables"
    ''' <summary>
    ''' Is Esri Zooming
    ''' </summary>
    ''' <remarks></remarks>
    Private IsEsriZooming As Boolean

    ''' <summary>
    ''' Attribute Identify
    ''' </summary>
    ''' <remarks></remarks>
    Private AttributeIdentify As Attribute.Identify

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        Me.ActionCursor = New Cursor(Me.GetType().Assembly.GetManifestResourceStream(ArcEngineRootNamespace & "Identify.cur"))
    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' OnCreate
    ''' </summary>
    ''' <param name="hook"></param>
    ''' <remarks></remarks>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        MyBase.OnCreate(hook)
        Try
            Me.MapControl = DirectCast(hook, ESRI.ArcGIS.Controls.IMapControl2)
            ' Created once here. OnMouseDown creates it again if it is still Nothing.
            AttributeIdentify = New Attribute.Identify(Me.MapControl)
            AddHandler Attribute.SelectSites.FlashShape, AddressOf FlashShape
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Overrides Function Deactivate() As Boolean
        ' Detach from the shared event so an inactive tool stops flashing shapes. Removing a
        ' handler that is not attached does nothing.
        RemoveHandler Attribute.SelectSites.FlashShape, AddressOf FlashShape
        Return MyBase.Deactivate
    End Function

    ''' <summary>
    ''' OnMouseDown
    ''' </summary>
    ''' <param name="button"></param>
    ''' <param name="shift"></param>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <remarks></remarks>
    Public Overrides Sub OnMouseDown(ByVal button As Integer, ByVal shift As Integer, ByVal x As Integer, ByVal y As Integer)
        If AttributeIdentify Is Nothing Then
            AttributeIdentify = New Attribute.Identify(Me.MapControl)
        End If

        AttributeIdentify.IdentifyFeatures(x, y)

    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' CreateHitEnvelope
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateHitEnvelope(ByVal x As Integer, ByVal y As Integer) As IEnvelope
        Dim point As ESRI.ArcGIS.Geometry.IPoint
        Dim hitEnvelope As IEnvelope
        Dim activeview As IActiveView

        'Initialise variables
        point = Nothing
        activeview = Me.MapControl.ActiveView

        'create the hit envelope
        hitEnvelope = New Envelope
        ' The hit box is 10 pixels square around the click, e.g. click (100,200) gives pixels
        ' (95,195) to (105,205). Its size in map units therefore depends on the current scale.
        point = activeview.ScreenDisplay.DisplayTransformation.ToMapPoint(x - 5, y - 5)
        hitEnvelope.LowerLeft = point
        point = activeview.ScreenDisplay.DisplayTransformation.ToMapPoint(x - 5, y + 5)
        hitEnvelope.UpperLeft = point
        point = activeview.ScreenDisplay.DisplayTransformation.ToMapPoint(x + 5, y + 5)
        hitEnvelope.UpperRight = point
        point = activeview.ScreenDisplay.DisplayTransformation.ToMapPoint(x + 5, y - 5)
        hitEnvelope.LowerRight = point

        Return hitEnvelope
    End Function

    ''' <summary>
    ''' CustomIdentify
    ''' </summary>
    ''' <param name="hitEnvelope"></param>
    ''' <remarks></remarks>
    Private Sub CustomIdentify(ByVal hitEnvelope As IEnvelope)


        Try
            Dim selector As New Attribute.AttributeSelector(Me.MapControl)
            Dim layers As AttributeLayers = selector.SelectAttributes(hitEnvelope)
            Dim attributes As New Attribute.FormInformationTool(layers)
            attributes.ShowDialog()
            ' The dialog is modal, so the selection is cleared only after it closes.
            selector.ClearSelected()

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' This handler is called when a feature is returned and ready to be flashed by
    ''' the identify tool. In this event handler its possible to customise the actions
    ''' that are performed on the feature - e.g. draw a buffer before flashing it.
    ''' </summary>
    ''' <param name="shape">the ESRI.ArcGIS.Geometry.IGeometry to flash</param>
    ''' <remarks></remarks>
    Private Sub FlashShape(ByVal shape As IGeometry)
        ' Flashes 3 times at 300 ms intervals; Missing.Value uses the control's default symbol.
        Me.MapControl.FlashShape(shape, 3, 300, System.Reflection.Missing.Value)
    End Sub
#End Region
End Class
End Namespace
