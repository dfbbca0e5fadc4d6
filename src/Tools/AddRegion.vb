' Tool that lets the user trace a polygon on the map and draws it as a digitised spatial-reference
' graphic through the base class.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace Tools
    Friend Class AddRegion
        Inherits AddSpatialReferences

        Public Sub New()
            MyBase.New()
            Me.ActionCursor = New Cursor(Me.GetType().Assembly.GetManifestResourceStream(ArcEngineRootNamespace & "CadCorpSpanner.cur"))
        End Sub

#Region "Overrides"

        Public Overrides Sub OnMouseDown(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
            Try
                Dim polygon As IPolygon = DirectCast(Me.MapControl.TrackPolygon(), IPolygon)
                If Not polygon Is Nothing Then
                    ' The traced polygon is simplified in place before it is drawn, so the graphic
                    ' receives the simplified rings rather than the raw trace.
                    polygon.SimplifyPreserveFromTo()
                    Me.CreateSpatialReferenceGraphic(polygon)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region
    End Class
End Namespace
