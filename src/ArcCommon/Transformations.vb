Imports ESRI.ArcGIS.Geometry

Namespace Global.Galrono.Compass.Map.Arccommon
    ''' <summary>
    ''' The transformation used to take geometries from a spatial reference to the Compass
    ''' reference geometries: it names the spatial reference the geometries come from.
    ''' </summary>
    Public Class Transformation

        Private ReadOnly Source As ISpatialReference

        Public Sub New(ByVal spatialReference As ISpatialReference)
            Source = spatialReference
        End Sub

        ''' <summary>The spatial reference the geometries are in (Nothing when unknown).</summary>
        Public ReadOnly Property SpatialReference() As ISpatialReference
            Get
                Return Source
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The transformations available for a spatial reference.
    ''' </summary>
    Public Class ESRITransformations

        Private ReadOnly TransformationDefault As Transformation

        Public Sub New(ByVal spatialReference As ISpatialReference)
            TransformationDefault = New Transformation(spatialReference)
        End Sub

        Public ReadOnly Property DefaultTransformation() As Transformation
            Get
                Return TransformationDefault
            End Get
        End Property
    End Class
End Namespace
