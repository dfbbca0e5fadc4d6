' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.ADF.COMSupport: a plain substitute,
' not the engine.
Namespace ESRI.ArcGIS.ADF.COMSupport

    Public Class AOUninitialize
        ' There are no COM objects to release in the stand-in.
        Public Shared Sub Shutdown()
        End Sub
    End Class

End Namespace
