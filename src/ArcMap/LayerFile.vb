Imports System.IO

Namespace Global.Galrono.Compass.Map.ArcMap
    ''' <summary>
    ''' Layer files (.lyr) and the data they point at.
    ''' </summary>
    Public Class LayerFile

        ''' <summary>
        ''' Copies the layer file into the destination folder and points its layers at the copied
        ''' data; outPath is set to the new layer file.
        ''' </summary>
        Public Sub RePathLayer(ByVal layerFile As FileInfo, ByVal destination As DirectoryInfo, ByRef outPath As String)
            Throw New NotImplementedException("issue 11")
        End Sub

    End Class
End Namespace
