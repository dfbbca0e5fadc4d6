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
            Dim lines As New List(Of String)
            For Each line As String In File.ReadAllLines(layerFile.FullName)
                If line.Trim().Length = 0 Then Continue For
                lines.Add(CopyData(Path.Combine(layerFile.DirectoryName, line.Trim()), destination))
            Next
            outPath = Path.Combine(destination.FullName, layerFile.Name)
            File.WriteAllLines(outPath, lines)
        End Sub

        ''' <summary>
        ''' Copies one layer's data into the destination: a file with its sidecars, a folder, or for a
        ''' dataset path inside a geodatabase the geodatabase. Returns the copy's path relative to the
        ''' destination.
        ''' </summary>
        Private Shared Function CopyData(ByVal source As String, ByVal destination As DirectoryInfo) As String
            Dim container As String = Path.GetDirectoryName(source)
            Do Until container Is Nothing OrElse Path.GetExtension(container).Equals(".gdb", StringComparison.OrdinalIgnoreCase) _
                                          OrElse Path.GetExtension(container).Equals(".mdb", StringComparison.OrdinalIgnoreCase)
                container = Path.GetDirectoryName(container)
            Loop
            If container Is Nothing Then container = source
            If Not File.Exists(container) AndAlso Not Directory.Exists(container) Then Throw New FileNotFoundException("No data at " & source, source)

            Dim copy As String
            If File.Exists(container) Then
                copy = Global.Galrono.Compass.Map.Arccommon.Offline.FileSystem.CopyFile(New FileInfo(container), destination)
            Else
                copy = Global.Galrono.Compass.Map.Arccommon.Offline.FileSystem.CopyFolder(New DirectoryInfo(container), destination)
            End If
            Return Path.GetFileName(copy) & source.Substring(container.Length)
        End Function

    End Class
End Namespace
