Imports ESRI.ArcGIS.Framework

Namespace Global.Galrono.Compass.Map.ArcMap
    ''' <summary>
    ''' What the plug-in knows of the ArcMap application beside it.
    ''' </summary>
    Public Module ArcMapApplication

        ''' <summary>
        ''' True when a running ArcMap application can be reached.
        ''' </summary>
        Public ReadOnly Property HasArcMap() As Boolean
            Get
                Return New AppROT().Count > 0
            End Get
        End Property

    End Module
End Namespace
