Imports ESRI.ArcGIS.Carto

Namespace Tools.Attribute
    ''' <summary>
    ''' The layers whose features an identify found, with the feature layers that were visible when
    ''' it ran.
    ''' </summary>
    Public Class AttributeLayers
        Inherits List(Of ILayer)

        Public ReadOnly PreserveToolList As New List(Of IFeatureLayer)
    End Class

    ''' <summary>
    ''' The attribute records one layer returned.
    ''' </summary>
    Public Class QueryResults
        Public Property LayerName() As String
        Public ReadOnly Property Records() As New List(Of String)
    End Class

    ''' <summary>
    ''' The map's support tables (the site information, fields and protected areas layers).
    ''' </summary>
    Public Class SupportTables
        Inherits List(Of ILayer)
    End Class

    ''' <summary>
    ''' Finds the features of the map's layers within an envelope.
    ''' </summary>
    Public Class AttributeSelector
        Private ReadOnly MapControl As ESRI.ArcGIS.Controls.IMapControl2

        Public Sub New(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2)
            Me.MapControl = mapControl
        End Sub

        Public Function SelectAttributes(ByVal envelope As ESRI.ArcGIS.Geometry.IEnvelope) As AttributeLayers
            Throw New NotImplementedException("issue 7")
        End Function

        Public Sub ClearSelected()
            Throw New NotImplementedException("issue 7")
        End Sub
    End Class

End Namespace
