' Base class for the add-point, add-line and add-region tools. It creates a red colour, takes the
' map control from the hook in OnCreate and installs a cancel tracker for interactive tracking.
' Subclasses get one method that draws a geometry as a digitised spatial-reference graphic.
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace Tools
    Friend MustInherit Class AddSpatialReferences
        Inherits ArcEngine


        Protected SelectionColour As IRgbColor

#Region "Constructor"

        Public Sub New()
            Me.SelectionColour = New RgbColorClass With {.Red = 255}
        End Sub
#End Region

#Region "Overrides"

        Public Overrides Sub OnCreate(hook As Object)
            MyBase.OnCreate(hook)
            Try
                ' MapControl is assigned only here, so OnCreate must run before any subclass mouse
                ' handler uses it.
                Me.MapControl = DirectCast(hook, IMapControl2)
                Dim cancelTracker As ITrackCancel = New CancelTrackerClass
                Me.MapControl.TrackCancel = cancelTracker
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region

#Region "Protected methods"

        Protected Sub CreateSpatialReferenceGraphic(ByVal geometry As IGeometry)
            ' Null or empty geometries are ignored, so subclasses need not check them before
            ' calling.
            If Not geometry Is Nothing AndAlso Not geometry.IsEmpty Then
                AxControlMapMethods.CreateSpatialReferences(geometry, Me.MapControl, SpatialRefGraphicsDigitised, Me.SelectionColour)
            End If
        End Sub
#End Region

    End Class
End Namespace
