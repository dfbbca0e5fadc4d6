Imports ESRI.ArcGIS.Controls

''' <summary>
''' Lets the user pick the map's coordinate system from those the engine offers.
''' </summary>
Public Class ProjectionManagerDialog
    Inherits Form

    Public Overloads Shared Sub Show(ByVal mapControl As IMapControl2)
        Throw New NotImplementedException("issue 8")
    End Sub

End Class
