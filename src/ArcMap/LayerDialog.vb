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
            For Each picked As DialogDataset In dialog.Datasets
                For Each layer As ESRI.ArcGIS.Carto.ILayer In Arccommon.Layers.Preview.NameLayers(picked.Dataset.FullName)
                    mapControl.AddLayer(layer)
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
