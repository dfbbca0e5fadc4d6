' Stand-in for ArcObjects (ArcGIS Engine) feature queries: filters, cursors, features and their
' fields, over the shapefile features that NetTopologySuite reads. It is not the engine.
Imports ESRI.ArcGIS.Geometry
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IQueryFilter
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property SpatialRel As esriSpatialRelEnum
    End Interface

    Public Interface IField
        ReadOnly Property Name As String
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(index As Integer) As IField
    End Interface

    Public Interface IFeature
        ReadOnly Property OID As Integer
        ReadOnly Property Shape As IGeometry
        ReadOnly Property Fields As IFields
        ReadOnly Property Value(index As Integer) As Object
    End Interface

    Public Interface IFeatureCursor
        ' Nothing after the last feature.
        Function NextFeature() As IFeature
    End Interface

    Public Class SpatialFilterClass
        Implements ISpatialFilter

        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property SpatialRel As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISpatialFilter.SpatialRel

        ''' <summary>
        ''' True when the filter lets the shape through: no filter or no geometry lets all through;
        ''' envelope-intersects compares the bounding boxes, intersects the shapes.
        ''' </summary>
        Public Shared Function Passes(filter As IQueryFilter, shape As Nts.Geometry) As Boolean
            Dim spatial As ISpatialFilter = TryCast(filter, ISpatialFilter)
            If spatial Is Nothing OrElse spatial.Geometry Is Nothing Then Return True
            If shape Is Nothing OrElse shape.IsEmpty Then Return False
            Dim other As Nts.Geometry = GeometryConversion.ToNts(spatial.Geometry)
            If spatial.SpatialRel = esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects Then
                Return shape.EnvelopeInternal.Intersects(other.EnvelopeInternal)
            End If
            Return shape.Intersects(other)
        End Function
    End Class

    ''' <summary>
    ''' The attribute fields of a feature, in the order of its attribute table.
    ''' </summary>
    Public Class FieldsClass
        Implements IFields

        Private ReadOnly Names As String()

        Public Sub New(names As String())
            Me.Names = names
        End Sub

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return Names.Length
            End Get
        End Property

        Public ReadOnly Property Field(index As Integer) As IField Implements IFields.Field
            Get
                Return New FieldClass(Names(index))
            End Get
        End Property
    End Class

    Public Class FieldClass
        Implements IField

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String Implements IField.Name
    End Class

    ''' <summary>
    ''' One shapefile feature: its index in the file is its OID.
    ''' </summary>
    Public Class ShapefileFeature
        Implements IFeature

        Private ReadOnly Source As NetTopologySuite.Features.IFeature
        Private ReadOnly Reference As ISpatialReference

        Public Sub New(oid As Integer, source As NetTopologySuite.Features.IFeature, reference As ISpatialReference)
            Me.OID = oid
            Me.Source = source
            Me.Reference = reference
        End Sub

        Public ReadOnly Property OID As Integer Implements IFeature.OID

        Public ReadOnly Property Shape As IGeometry Implements IFeature.Shape
            Get
                Return GeometryConversion.FromNts(Source.Geometry, Reference)
            End Get
        End Property

        Public ReadOnly Property Fields As IFields Implements IFeature.Fields
            Get
                If Source.Attributes Is Nothing Then Return New FieldsClass(New String() {})
                Return New FieldsClass(Source.Attributes.GetNames())
            End Get
        End Property

        Public ReadOnly Property Value(index As Integer) As Object Implements IFeature.Value
            Get
                Return Source.Attributes.GetValues()(index)
            End Get
        End Property
    End Class

    Public Class FeatureCursor
        Implements IFeatureCursor

        Private ReadOnly Items As IEnumerator(Of IFeature)

        Public Sub New(items As IEnumerable(Of IFeature))
            Me.Items = items.ToList().GetEnumerator()
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If Items.MoveNext() Then Return Items.Current
            Return Nothing
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.Carto

    Public Interface IFeatureLayerDefinition
        ' A new layer of the same features, limited to the current selection when asked.
        Function CreateSelectionLayer(layerName As String, useCurrentSelection As Boolean, joinTableNames As String, expression As String) As IFeatureLayer
    End Interface

End Namespace
