Imports ESRI.ArcGIS.Carto

''' <summary>
''' Exports a map view to an image.
''' </summary>
Public Class ExportActiveView

    ''' <summary>
    ''' Draws the view into an image of the given type and returns its bytes.
    ''' </summary>
    Public Function ExportMapToBytes(ByVal name As String, ByVal activeView As IActiveView, ByVal imageType As String, ByVal resolution As Integer, ByVal resampleRatio As Integer, ByVal clipToGraphicsExtent As Boolean) As Byte()
        Throw New NotImplementedException("issue 10")
    End Function

End Class
