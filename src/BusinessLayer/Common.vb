Namespace Global.Galrono.Compass.BusinessLayer.Common.[String]
    Public Class StringFunctions
        ''' <summary>
        ''' Replaces every character that a file name may not hold with replacement. Nothing stays
        ''' Nothing.
        ''' </summary>
        Public Shared Function ReplaceInvalidCharacters(ByVal text As String, ByVal replacement As String) As String
            If text Is Nothing Then Return Nothing

            Dim result As New System.Text.StringBuilder(text)
            For Each invalid As Char In System.IO.Path.GetInvalidFileNameChars()
                result.Replace(invalid.ToString(), replacement)
            Next
            Return result.ToString()
        End Function
    End Class
End Namespace

Namespace Global.Galrono.Compass.BusinessLayer.Common.Memory
    Public Class Memory
        ''' <summary>
        ''' Collects what is no longer referenced, running finalizers so that the COM and native
        ''' objects they hold are released.
        ''' </summary>
        Public Shared Sub FreeUnusedLibraries()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Sub
    End Class
End Namespace
