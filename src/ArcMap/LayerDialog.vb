Imports ESRI.ArcGIS.Geodatabase

Namespace Global.Galrono.Compass.Map.ArcMap.Dialogs
    ''' <summary>
    ''' The add-data dialog: the user picks datasets, which the caller reads back.
    ''' </summary>
    Public Class LayerDialog

        Private DatasetsValue As DialogDatasets

        ''' <summary>
        ''' The datasets picked in the last Show; Nothing when the dialog was cancelled.
        ''' </summary>
        Public ReadOnly Property Datasets() As DialogDatasets
            Get
                Return DatasetsValue
            End Get
        End Property

        Public Sub Show(ByVal startingLocation As String)
            Throw New NotImplementedException("issue 9")
        End Sub

        ''' <summary>
        ''' Shows the dialog and adds the picked datasets to the map as layers.
        ''' </summary>
        Public Shared Sub AddLayerDialog(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2)
            Dim dialog As New LayerDialog
            dialog.Show(String.Empty)
            If dialog.Datasets Is Nothing Then Return
            ' A layer file or map document is picked by its path alone.
            For Each picked As DialogDataset In dialog.Datasets
                Dim layers As List(Of ESRI.ArcGIS.Carto.ILayer)
                If picked.Dataset Is Nothing Then
                    layers = Arccommon.Layers.Preview.PathLayers(picked.Database)
                Else
                    layers = Arccommon.Layers.Preview.NameLayers(picked.Dataset.FullName)
                End If
                For index As Integer = layers.Count - 1 To 0 Step -1
                    mapControl.AddLayer(layers(index))
                Next
            Next
        End Sub

        Public Class DialogDatasets
            Inherits List(Of DialogDataset)
        End Class

        Public Class DialogDataset
            Public Property DataType() As String
            Public Property DatasetNameString() As String
            Public Property Database() As String
            Public Property Dataset() As IDataset
        End Class

    End Class
End Namespace
