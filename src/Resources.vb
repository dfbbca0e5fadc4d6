''' <summary>
''' Loads images embedded in this assembly as manifest resources, named by the ArcEngine root
''' namespace plus a file name. GetImageResource reads the stream into a byte buffer and decodes the
''' image from a memory copy, so the resource stream can be closed in Finally.
''' </summary>
Public Module Resources

    Public Function GetImageResource(ByVal strResource As String) As System.Drawing.Image
        Dim resourceStream As System.IO.Stream = Nothing
        Try
            ' The manifest name is the namespace plus the file name, for example
            ' "Galrono.Compass.Map.ArcEngine.x.png".
            resourceStream = GetAssembly().GetManifestResourceStream(ArcEngineRootNamespace & strResource)
            Dim buffer(CInt(resourceStream.Length)) As Byte
            resourceStream.Read(buffer, 0, CInt(resourceStream.Length))
            Return System.Drawing.Image.FromStream(New System.IO.MemoryStream(buffer))
        Catch ex As Exception
            Throw
        Finally
            ' GetManifestResourceStream returns Nothing for an unknown name, so this check keeps
            ' the Finally block from failing as well.
            If resourceStream IsNot Nothing Then resourceStream.Close()
            resourceStream = Nothing
        End Try
    End Function

    ''' <summary>
    ''' GetCallingAssembly gives the assembly of the calling method. Here that caller is
    ''' GetImageResource in this module.
    ''' </summary>
    Private Function GetAssembly() As System.Reflection.Assembly
        Dim callingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly()
        Try
            Return callingAssembly
        Catch ex As Exception
            Throw
        Finally
            callingAssembly = Nothing
        End Try
    End Function

End Module
