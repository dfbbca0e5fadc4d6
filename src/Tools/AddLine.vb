' Tool that lets the user trace a polyline on the map and draws it as a digitised
' spatial-reference graphic through the base class.
Imports ESRI.ArcGIS.Geometry

Namespace Tools
    Friend Class AddLine
        Inherits AddSpatialReferences

#Region "Constructor"

        Public Sub New()
            MyBase.New()
            Me.ActionCursor = New Cursor(Me.GetType().Assembly.GetManifestResourceStream(ArcEngineRootNamespace & "CadCorpSpanner.cur"))
        End Sub

#End Region


#Region "Overrides"

        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Try
                ' A Nothing result from TrackLine is skipped here, and an empty line is filtered
                ' out by CreateSpatialReferenceGraphic.
                Dim polyline As IPolyline = DirectCast(Me.MapControl.TrackLine(), IPolyline)
                If Not polyline Is Nothing Then
                    Me.CreateSpatialReferenceGraphic(polyline)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region
    End Class
End Namespace
