' Reads the map's feature layers and their features for the attribute tools. GetEsriLayers walks
' the map's layer tree through a queue. GetSupportLayers picks three named layers from that
' result. The constructor and GetLayerResults read each layer's rows through GetFeatures. The
' constructor builds a tree of layer nodes over feature nodes, and each feature node's Tag holds
' its IFeature, which Sites_AfterSelect reads back to fill the ListView. GetFeatureText labels
' features the same way in the tree and in the query results, so the two agree.
Imports System.Collections.ObjectModel
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace Tools.Attribute
    Partial Public Class SelectSites

        Private WithEvents Sites As TreeView
        Private ReadOnly Attributes As ListView

        ''' <summary>
        ''' Fills the tree with a node for each layer and under it a node for each of its features;
        ''' picking a feature lists its attribute names and values.
        ''' </summary>
        Public Sub New(ByVal layers As AttributeLayers, ByVal sites As TreeView, ByVal attributes As ListView)
            Me.Sites = sites
            Me.Attributes = attributes
            ' The tree is cleared first, so building again over the same TreeView replaces its
            ' nodes instead of appending to them.
            sites.Nodes.Clear()
            For Each layer As ILayer In layers
                Dim layerNode As TreeNode = sites.Nodes.Add(layer.Name)
                For Each feature As IFeature In SelectSites.GetFeatures(layer)
                    layerNode.Nodes.Add(SelectSites.GetFeatureText(feature)).Tag = feature
                Next
            Next
            sites.ExpandAll()
        End Sub

        ''' <summary>
        ''' Layer nodes carry no Tag, so picking one only clears the list. The two columns are
        ''' created once, on the first selection.
        ''' </summary>
        Private Sub Sites_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles Sites.AfterSelect
            Dim feature As IFeature = TryCast(e.Node.Tag, IFeature)
            Attributes.Items.Clear()
            If Attributes.Columns.Count = 0 Then
                Attributes.Columns.Add("Field", 120)
                Attributes.Columns.Add("Value", 200)
            End If
            If feature Is Nothing Then Return
            For index As Integer = 0 To feature.Fields.FieldCount - 1
                ' Convert.ToString turns Nothing and DBNull into an empty string, so empty values
                ' show as blank cells.
                Attributes.Items.Add(New ListViewItem(New String() {feature.Fields.Field(index).Name, Convert.ToString(feature.Value(index))}))
            Next
        End Sub

        ''' <summary>
        ''' A result for each layer, its records the text of each feature; each feature's values
        ''' are added to querySites.
        ''' </summary>
        Public Shared Function GetLayerResults(ByVal layers As AttributeLayers, ByVal querySites As Collection(Of String())) As ICollection(Of QueryResults)
            Dim results As New List(Of QueryResults)
            For Each layer As ILayer In layers
                Dim result As New QueryResults With {.LayerName = layer.Name}
                For Each feature As IFeature In SelectSites.GetFeatures(layer)
                    ' The array is sized to the field count, so a feature with no fields gives an
                    ' empty array rather than an error.
                    Dim values(feature.Fields.FieldCount - 1) As String
                    For index As Integer = 0 To values.Length - 1
                        values(index) = Convert.ToString(feature.Value(index))
                    Next
                    ' One array per feature goes into querySites, layer after layer, with no mark
                    ' of which layer it came from, so rows may differ in length.
                    querySites.Add(values)
                    result.Records.Add(SelectSites.GetFeatureText(feature))
                Next
                ' A layer that yields no features still gets a result, with empty Records.
                results.Add(result)
            Next
            Return results
        End Function

        ''' <summary>
        ''' The map's feature layers, those in group layers included; PreserveToolList holds the
        ''' visible ones.
        ''' </summary>
        Public Shared Function GetEsriLayers(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2) As AttributeLayers
            Dim layers As New AttributeLayers
            Dim pending As New List(Of ILayer)
            For index As Integer = 0 To mapControl.LayerCount - 1
                pending.Add(mapControl.Layer(index))
            Next
            ' The queue is first in, first out, so layers come out breadth-first. For top layers
            ' [group G holding X and Y, then B], the order is B, X, Y.
            While pending.Count > 0
                Dim layer As ILayer = pending(0)
                pending.RemoveAt(0)
                Dim composite As ICompositeLayer = TryCast(layer, ICompositeLayer)
                If composite IsNot Nothing Then
                    For index As Integer = 0 To composite.Count - 1
                        pending.Add(composite.Layer(index))
                    Next
                ElseIf TypeOf layer Is IFeatureLayer Then
                    layers.Add(layer)
                    ' Only the feature layer's own Visible is read: a visible layer inside a
                    ' hidden group still counts as visible. Layers that are neither composite nor
                    ' feature layers are dropped.
                    If layer.Visible Then layers.PreserveToolList.Add(DirectCast(layer, IFeatureLayer))
                End If
            End While
            Return layers
        End Function

        ''' <summary>
        ''' The fields, site information and protected areas layers, in that order (Nothing where
        ''' the map has none).
        ''' </summary>
        Public Shared Function GetSupportLayers(ByVal mapControl As ESRI.ArcGIS.Controls.IMapControl2) As SupportTables
            Dim tables As New SupportTables
            Dim layers As AttributeLayers = SelectSites.GetEsriLayers(mapControl)
            For Each name As String In New String() {FieldsLayerInfo, SiteInformationInfo, ProtectedAreasOverlayInfo}
                ' FirstOrDefault puts Nothing where no layer has the name, so the list always has
                ' three entries in this order. Where names repeat, the first in breadth-first
                ' order wins.
                tables.Add(layers.FirstOrDefault(Function(layer) layer.Name = name))
            Next
            Return tables
        End Function

        Private Shared Iterator Function GetFeatures(ByVal layer As ILayer) As IEnumerable(Of IFeature)
            Dim featureLayer As IFeatureLayer = TryCast(layer, IFeatureLayer)
            ' The method is an iterator, so the search runs only once enumeration starts. A layer
            ' that is not a feature layer yields nothing.
            If featureLayer Is Nothing Then Return
            ' A Nothing filter returns every feature. With recycling False each NextFeature gives
            ' its own object, which is needed because the tree keeps each feature in a node's Tag.
            Dim cursor As IFeatureCursor = featureLayer.Search(Nothing, False)
            Dim feature As IFeature = cursor.NextFeature()
            While feature IsNot Nothing
                Yield feature
                feature = cursor.NextFeature()
            End While
        End Function

        ''' <summary>
        ''' The feature's first attribute value, else its OID.
        ''' </summary>
        Private Shared Function GetFeatureText(ByVal feature As IFeature) As String
            If feature.Fields.FieldCount > 0 Then Return Convert.ToString(feature.Value(0))
            Return feature.OID.ToString()
        End Function

    End Class
End Namespace
