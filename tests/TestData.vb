Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports ProjNet.CoordinateSystems

''' <summary>
''' Test data made at run time: shapefiles in a temporary folder.
''' </summary>
Friend Module TestData

    Friend ReadOnly Shapes As New GeometryFactory

    Friend ReadOnly Wgs84Wkt As String = GeographicCoordinateSystem.WGS84.WKT
    Friend ReadOnly Utm33Wkt As String = ProjectedCoordinateSystem.WGS84_UTM(33, True).WKT

    ''' <summary>
    ''' A new empty folder under the temporary folder.
    ''' </summary>
    Friend Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "arcengine-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Writes a shapefile of the given shapes, each with a NAME attribute ("name0", "name1", ...),
    ''' and a .prj when a WKT is given. Returns the .shp path.
    ''' </summary>
    Friend Function MakeShapefile(ByVal folder As String, ByVal name As String, ByVal wkt As String, ParamArray shapes() As Geometry) As String
        Dim features As New List(Of IFeature)
        For i As Integer = 0 To shapes.Length - 1
            features.Add(New Feature(shapes(i), New AttributesTable From {{"NAME", "name" & i}}))
        Next
        Dim shp As String = Path.Combine(folder, name & ".shp")
        Shapefile.WriteAllFeatures(features, shp, wkt)
        Return shp
    End Function

    ' Writes a file, with its folders, holding the lines given (none: an empty marker file).
    Friend Function MakeFile(ByVal file As String, ParamArray lines() As String) As String
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ' A file geodatabase <name>.gdb: feature class pts, feature dataset network, raster elev, raster catalog scans.
    Friend Function MakeGeodatabase(ByVal folder As String, ByVal name As String) As String
        Dim gdb As String = Path.Combine(folder, name & ".gdb")
        Directory.CreateDirectory(Path.Combine(gdb, "network"))
        MakeShapefile(gdb, "pts", Wgs84Wkt, Dot(1, 1))
        MakeShapefile(Path.Combine(gdb, "network"), "roads", Wgs84Wkt, Line(0, 0, 1, 1))
        MakeFile(Path.Combine(gdb, "elev.tif"))
        MakeFile(Path.Combine(gdb, "scans.rastercatalog", "a.tif"))
        Return gdb
    End Function

    ' A personal geodatabase <name>.mdb: a ZIP file of a file geodatabase.
    Friend Function MakePersonalGeodatabase(ByVal folder As String, ByVal name As String) As String
        Dim mdb As String = Path.Combine(folder, name & ".mdb")
        Compression.ZipFile.CreateFromDirectory(MakeGeodatabase(NewFolder(), name), mdb)
        Return mdb
    End Function

    Friend Function Box(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double) As Geometry
        Return Shapes.ToGeometry(New Envelope(xMin, xMax, yMin, yMax))
    End Function

    Friend Function Line(ParamArray xy() As Double) As Geometry
        Dim coordinates As New List(Of Coordinate)
        For i As Integer = 0 To xy.Length - 1 Step 2
            coordinates.Add(New Coordinate(xy(i), xy(i + 1)))
        Next
        Return Shapes.CreateLineString(coordinates.ToArray())
    End Function

    Friend Function Dot(ByVal x As Double, ByVal y As Double) As Geometry
        Return Shapes.CreatePoint(New Coordinate(x, y))
    End Function

End Module
