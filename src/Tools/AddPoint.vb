' Tool that turns a single click into a map point and draws it as a digitised spatial-reference
' graphic through the base class.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Systemui
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports Galrono.Compass.Map.Arccommon

Namespace Tools
    Friend Class AddPoint
        Inherits AddSpatialReferences

        Public Sub New()
            MyBase.New()
            ' The cursor must be embedded as ArcAssemblyName plus "Default.cur", e.g.
            ' "Galrono.Compass.Map.ArcEngine.Default.cur".
            Me.ActionCursor = New Cursor(Me.GetType().[Assembly].GetManifestResourceStream(MyBase.ArcAssemblyName & "Default.cur"))
        End Sub
#Region "Overrides"


        Public Overrides Sub OnMouseDown(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
            Try
                Dim activeView As IActiveView = Me.MapControl.ActiveView
                ' X and Y are pixel coordinates on the control. The active view's display
                ' transformation converts them to a map point, so no interactive tracking or
                ' cancel step is involved.
                Dim point As ESRI.ArcGIS.Geometry.IPoint = activeView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, _
                    Y)
                Me.CreateSpatialReferenceGraphic(point)

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region
    End Class
End Namespace
