Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Galrono.Compass.Map.ArcEngine.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI CAD Dataset.
        '''</summary>
        Friend ReadOnly Property CADDataset() As String
            Get
                Return ResourceManager.GetString("CADDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI CAD Drawing.
        '''</summary>
        Friend ReadOnly Property CADDrawing() As String
            Get
                Return ResourceManager.GetString("CADDrawing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 3.
        '''</summary>
        Friend ReadOnly Property CADFeatureDataset() As String
            Get
                Return ResourceManager.GetString("CADFeatureDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 7.
        '''</summary>
        Friend ReadOnly Property Coverage() As String
            Get
                Return ResourceManager.GetString("Coverage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementCADDataset.
        '''</summary>
        Friend ReadOnly Property ESRICADDataset() As String
            Get
                Return ResourceManager.GetString("ESRICADDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementCADDrawing.
        '''</summary>
        Friend ReadOnly Property ESRICADDrawing() As String
            Get
                Return ResourceManager.GetString("ESRICADDrawing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Coverage.
        '''</summary>
        Friend ReadOnly Property ESRICoverage() As String
            Get
                Return ResourceManager.GetString("ESRICoverage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Feature Class.
        '''</summary>
        Friend ReadOnly Property ESRIFeatureClass() As String
            Get
                Return ResourceManager.GetString("ESRIFeatureClass", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Feature Dataset.
        '''</summary>
        Friend ReadOnly Property ESRIFeatureDataset() As String
            Get
                Return ResourceManager.GetString("ESRIFeatureDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Grid Dataset.
        '''</summary>
        Friend ReadOnly Property ESRIGridDataset() As String
            Get
                Return ResourceManager.GetString("ESRIGridDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Layer File.
        '''</summary>
        Friend ReadOnly Property ESRILayerFile() As String
            Get
                Return ResourceManager.GetString("ESRILayerFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Map Document.
        '''</summary>
        Friend ReadOnly Property ESRIMapDocument() As String
            Get
                Return ResourceManager.GetString("ESRIMapDocument", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Raster Catalog.
        '''</summary>
        Friend ReadOnly Property ESRIRasterCatalog() As String
            Get
                Return ResourceManager.GetString("ESRIRasterCatalog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Raster Dataset.
        '''</summary>
        Friend ReadOnly Property ESRIRasterDataset() As String
            Get
                Return ResourceManager.GetString("ESRIRasterDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI RPF Dataset.
        '''</summary>
        Friend ReadOnly Property ESRIRpfDataset() As String
            Get
                Return ResourceManager.GetString("ESRIRpfDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI SDC Dataset.
        '''</summary>
        Friend ReadOnly Property ESRISDCDataset() As String
            Get
                Return ResourceManager.GetString("ESRISDCDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI Shapefile.
        '''</summary>
        Friend ReadOnly Property ESRIShapefile() As String
            Get
                Return ResourceManager.GetString("ESRIShapefile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI TIN Dataset.
        '''</summary>
        Friend ReadOnly Property ESRITinDataset() As String
            Get
                Return ResourceManager.GetString("ESRITinDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ESRI VPF Dataset.
        '''</summary>
        Friend ReadOnly Property ESRIVpfDataset() As String
            Get
                Return ResourceManager.GetString("ESRIVpfDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to file geodatabase.
        '''</summary>
        Friend ReadOnly Property FileGeodatabase() As String
            Get
                Return ResourceManager.GetString("FileGeodatabase", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 18.
        '''</summary>
        Friend ReadOnly Property FileGeodatabaseFeatureClass() As String
            Get
                Return ResourceManager.GetString("FileGeodatabaseFeatureClass", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 17.
        '''</summary>
        Friend ReadOnly Property FileGeodatabaseFeatureDataset() As String
            Get
                Return ResourceManager.GetString("FileGeodatabaseFeatureDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 19.
        '''</summary>
        Friend ReadOnly Property FileGeodatabaseRasterCatalog() As String
            Get
                Return ResourceManager.GetString("FileGeodatabaseRasterCatalog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 20.
        '''</summary>
        Friend ReadOnly Property FileGeodatabaseRasterDataset() As String
            Get
                Return ResourceManager.GetString("FileGeodatabaseRasterDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to GRID.
        '''</summary>
        Friend ReadOnly Property Grid() As String
            Get
                Return ResourceManager.GetString("Grid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 10.
        '''</summary>
        Friend ReadOnly Property Layer() As String
            Get
                Return ResourceManager.GetString("Layer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 1.
        '''</summary>
        Friend ReadOnly Property MapDocument() As String
            Get
                Return ResourceManager.GetString("MapDocument", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to personal geodatabase.
        '''</summary>
        Friend ReadOnly Property PersonalGeodatabase() As String
            Get
                Return ResourceManager.GetString("PersonalGeodatabase", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 14.
        '''</summary>
        Friend ReadOnly Property PersonalGeodatabaseFeatureClass() As String
            Get
                Return ResourceManager.GetString("PersonalGeodatabaseFeatureClass", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 13.
        '''</summary>
        Friend ReadOnly Property PersonalGeodatabaseFeatureDataset() As String
            Get
                Return ResourceManager.GetString("PersonalGeodatabaseFeatureDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 15.
        '''</summary>
        Friend ReadOnly Property PersonalGeodatabaseRasterCatalog() As String
            Get
                Return ResourceManager.GetString("PersonalGeodatabaseRasterCatalog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementPgdbRasterDataset.
        '''</summary>
        Friend ReadOnly Property PersonalGeodatabaseRasterDataset() As String
            Get
                Return ResourceManager.GetString("PersonalGeodatabaseRasterDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementRasterDataset.
        '''</summary>
        Friend ReadOnly Property RasterDataset() As String
            Get
                Return ResourceManager.GetString("RasterDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to RPF.
        '''</summary>
        Friend ReadOnly Property RPF() As String
            Get
                Return ResourceManager.GetString("RPF", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementSDCFeatureDataset.
        '''</summary>
        Friend ReadOnly Property SDCFeatureDataset() As String
            Get
                Return ResourceManager.GetString("SDCFeatureDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to spatial database connection.
        '''</summary>
        Friend ReadOnly Property SDEConnection() As String
            Get
                Return ResourceManager.GetString("SDEConnection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementSDEFeatureClass.
        '''</summary>
        Friend ReadOnly Property SDEFeatureClass() As String
            Get
                Return ResourceManager.GetString("SDEFeatureClass", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementSDEFeatureDataset.
        '''</summary>
        Friend ReadOnly Property SDEFeatureDataset() As String
            Get
                Return ResourceManager.GetString("SDEFeatureDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 21.
        '''</summary>
        Friend ReadOnly Property SDEGeodatabase() As String
            Get
                Return ResourceManager.GetString("SDEGeodatabase", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 23.
        '''</summary>
        Friend ReadOnly Property SDEGeodatabaseFeatureClass() As String
            Get
                Return ResourceManager.GetString("SDEGeodatabaseFeatureClass", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementSDERasterCatalog.
        '''</summary>
        Friend ReadOnly Property SDERasterCatalog() As String
            Get
                Return ResourceManager.GetString("SDERasterCatalog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementSDERasterDataset.
        '''</summary>
        Friend ReadOnly Property SDERasterDataset() As String
            Get
                Return ResourceManager.GetString("SDERasterDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementShapefile.
        '''</summary>
        Friend ReadOnly Property Shapefile() As String
            Get
                Return ResourceManager.GetString("Shapefile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementTinDataset.
        '''</summary>
        Friend ReadOnly Property TINDataset() As String
            Get
                Return ResourceManager.GetString("TINDataset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to esriBrowselementVPFCoverage.
        '''</summary>
        Friend ReadOnly Property VPFCoverage() As String
            Get
                Return ResourceManager.GetString("VPFCoverage", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
