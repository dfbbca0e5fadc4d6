' Stand-in for ArcObjects (ArcGIS Engine) raster layers: a layer over a raster file (.tif, .img,
' .jpg, .png, .bmp), a grid folder (hdr.adf) or an RPF table of contents (.toc). Rasters are
' recognised by their files, not read: the extent is the image's pixel size where System.Drawing
' can open it, the coordinate system the .prj beside it. It is not the engine.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    ''' <summary>
    ''' A layer drawing one raster dataset.
    ''' </summary>
    Public Class RasterLayer
        Implements IRasterLayer, IGeoDataset

        Public Sub New(path As String, format As String)
            Me.Path = IO.Path.GetFullPath(path)
            Me.Format = format
            Name = IO.Path.GetFileName(Me.Path.TrimEnd(IO.Path.DirectorySeparatorChar))
        End Sub

        Public ReadOnly Property Path As String
        ' As IRasterDataset.Format reports it: GRID, RPF, or the file's extension upper-cased.
        Public ReadOnly Property Format As String
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim box As New Envelope With {.SpatialReference = SpatialReference}
                Try
                    Using image As Image = Image.FromFile(Path)
                        box.PutCoords(0, 0, image.Width, image.Height)
                    End Using
                Catch ex As Exception
                    ' A folder, or a format System.Drawing does not read: no known extent.
                End Try
                Return box
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                If IO.Directory.Exists(Path) Then Return New UnknownCoordinateSystemClass
                Return SpatialReferences.FromPrj(Path)
            End Get
        End Property
    End Class

End Namespace
