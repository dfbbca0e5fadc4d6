Module Constants

    ''' <summary>
    ''' Ends with a dot so a resource name can be appended directly.
    ''' </summary>
    Friend Const ArcEngineRootNamespace As String = "Galrono.Compass.Map.ArcEngine."
    Friend Const ControlName As String = "ArcEngine"

    ''' <summary>
    ''' Tags (element names) of the spatial reference graphics. A tag names a group: the
    ''' Digitised, Selected and Bounds graphics also count as SpatialRefGraphics.
    ''' </summary>
    Friend Const SpatialRefGraphics As String = "SpatialReferenceGraphics"
    Friend Const SpatialRefGraphicsDigitised As String = "SpatialReferenceGraphicsDigitised"
    Friend Const SpatialRefGraphicsSelected As String = "SpatialReferenceGraphicsSelected"

    Friend Const SpatialRefGraphicsBounds As String = "SpatialReferenceGraphicsBounds"

    ' ESRI Tags for operations, 
    ' Concerns the visibility of the instances of the named control.
    Friend Const FileDrop As String = "FileDrop"
    Friend Const ESRINames As String = "ESRI Names"

    ' Names of the layers that carry the application's site information.
    Friend Const SiteInformationInfo As String = "SiteInformation"
    Friend Const FieldsLayerInfo As String = "FieldsLayer"
    Friend Const ProtectedAreasOverlayInfo As String = "ProtectedAreasOverlay"
End Module
