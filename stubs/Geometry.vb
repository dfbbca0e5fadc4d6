' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.Geometry: a small working substitute
' with only the members the plug-in calls. It is not the engine.
Namespace ESRI.ArcGIS.Geometry

    Public Interface IGeometry
        ReadOnly Property Envelope As IEnvelope
        ReadOnly Property IsEmpty As Boolean
        Property SpatialReference As ISpatialReference
        ' Projects the geometry into another spatial reference (ProjNET does the work).
        Sub Project(newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Sub PutCoords(x As Double, y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        Property LowerLeft As IPoint
        Property LowerRight As IPoint
        Property UpperLeft As IPoint
        Property UpperRight As IPoint
        Sub PutCoords(xMin As Double, yMin As Double, xMax As Double, yMax As Double)
        Sub CenterAt(p As IPoint)
        Sub Expand(dx As Double, dy As Double, asRatio As Boolean)
        Sub Union(other As IEnvelope)
    End Interface

    ' Vertices of a polyline or polygon.
    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ReadOnly Property Point(index As Integer) As IPoint
        Sub AddPoint(p As IPoint)
    End Interface

    Public Interface IPolyline
        Inherits IGeometry
    End Interface

    Public Interface IPolygon
        Inherits IGeometry
        Sub SimplifyPreserveFromTo()
    End Interface

    Public Interface ISpatialReference
        ReadOnly Property Name As String
    End Interface

    Public Interface IUnit
        ReadOnly Property FactoryCode As Integer
    End Interface

    Public Interface ILinearUnit
        Inherits IUnit
    End Interface

    Public Interface IAngularUnit
        Inherits IUnit
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property CoordinateUnit As ILinearUnit
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property CoordinateUnit As IAngularUnit
    End Interface

    Public Interface IUnknownCoordinateSystem
        Inherits ISpatialReference
    End Interface

    ' Values are the EPSG unit codes that IUnit.FactoryCode reports.
    Public Enum esriSRUnitType
        esriSRUnit_Meter = 9001
        esriSRUnit_Foot = 9002
        esriSRUnit_SurveyFoot = 9003
        esriSRUnit_NauticalMile = 9030
        esriSRUnit_SurveyMile = 9035
        esriSRUnit_Kilometer = 9036
        esriSRUnit_ClarkeYard = 9037
        esriSRUnit_Degree = 9102
    End Enum

    ' Ordered so that points < lines < polygons (layer ordering compares them).
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
    End Enum

    ' A map with no coordinate system of its own.
    Public Class UnknownCoordinateSystemClass
        Implements IUnknownCoordinateSystem

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return "Unknown"
            End Get
        End Property
    End Class

    Public Class Point
        Implements IPoint

        Private mX As Double = Double.NaN
        Private mY As Double = Double.NaN

        Public Property X As Double Implements IPoint.X
            Get
                Return mX
            End Get
            Set(value As Double)
                mX = value
            End Set
        End Property

        Public Property Y As Double Implements IPoint.Y
            Get
                Return mY
            End Get
            Set(value As Double)
                mY = value
            End Set
        End Property

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

        Public Sub PutCoords(x As Double, y As Double) Implements IPoint.PutCoords
            mX = x
            mY = y
        End Sub

        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            If Not IsEmpty Then
                Dim xy = SpatialReferences.Project(mX, mY, SpatialReference, newReferenceSystem)
                PutCoords(xy(0), xy(1))
            End If
            SpatialReference = newReferenceSystem
        End Sub

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(mX) OrElse Double.IsNaN(mY)
            End Get
        End Property

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim env As New Envelope
                If Not IsEmpty Then env.PutCoords(mX, mY, mX, mY)
                env.SpatialReference = SpatialReference
                Return env
            End Get
        End Property
    End Class

    Public Class Envelope
        Implements IEnvelope

        Private mXMin As Double = Double.NaN
        Private mYMin As Double = Double.NaN
        Private mXMax As Double = Double.NaN
        Private mYMax As Double = Double.NaN

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

        ' The box around the projected corners.
        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            If Not IsEmpty Then
                Dim box As New Envelope
                For Each corner As Double() In New List(Of Double()) From {New Double() {mXMin, mYMin}, New Double() {mXMin, mYMax}, New Double() {mXMax, mYMin}, New Double() {mXMax, mYMax}}
                    Dim xy = SpatialReferences.Project(corner(0), corner(1), SpatialReference, newReferenceSystem)
                    box.Union(New Envelope With {.XMin = xy(0), .YMin = xy(1), .XMax = xy(0), .YMax = xy(1)})
                Next
                PutCoords(box.XMin, box.YMin, box.XMax, box.YMax)
            End If
            SpatialReference = newReferenceSystem
        End Sub

        Public Property XMin As Double Implements IEnvelope.XMin
            Get
                Return mXMin
            End Get
            Set(value As Double)
                mXMin = value
            End Set
        End Property

        Public Property YMin As Double Implements IEnvelope.YMin
            Get
                Return mYMin
            End Get
            Set(value As Double)
                mYMin = value
            End Set
        End Property

        Public Property XMax As Double Implements IEnvelope.XMax
            Get
                Return mXMax
            End Get
            Set(value As Double)
                mXMax = value
            End Set
        End Property

        Public Property YMax As Double Implements IEnvelope.YMax
            Get
                Return mYMax
            End Get
            Set(value As Double)
                mYMax = value
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(mXMin) OrElse Double.IsNaN(mYMin) OrElse Double.IsNaN(mXMax) OrElse Double.IsNaN(mYMax)
            End Get
        End Property

        Public ReadOnly Property Width As Double Implements IEnvelope.Width
            Get
                If IsEmpty Then Return 0
                Return mXMax - mXMin
            End Get
        End Property

        Public ReadOnly Property Height As Double Implements IEnvelope.Height
            Get
                If IsEmpty Then Return 0
                Return mYMax - mYMin
            End Get
        End Property

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim env As New Envelope
                env.PutCoords(mXMin, mYMin, mXMax, mYMax)
                env.SpatialReference = SpatialReference
                Return env
            End Get
        End Property

        Public Sub PutCoords(xMin As Double, yMin As Double, xMax As Double, yMax As Double) Implements IEnvelope.PutCoords
            mXMin = Math.Min(xMin, xMax)
            mXMax = Math.Max(xMin, xMax)
            mYMin = Math.Min(yMin, yMax)
            mYMax = Math.Max(yMin, yMax)
        End Sub

        ' Setting a corner moves the two sides that meet there; on an empty envelope it
        ' becomes that point. Sides are swapped when they cross, so the envelope stays normal.
        Private Sub SetCorner(p As IPoint, right As Boolean, top As Boolean)
            If IsEmpty Then
                PutCoords(p.X, p.Y, p.X, p.Y)
                Return
            End If
            If right Then mXMax = p.X Else mXMin = p.X
            If top Then mYMax = p.Y Else mYMin = p.Y
            PutCoords(mXMin, mYMin, mXMax, mYMax)
        End Sub

        Private Function Corner(x As Double, y As Double) As IPoint
            Dim p As New Point
            p.PutCoords(x, y)
            p.SpatialReference = SpatialReference
            Return p
        End Function

        Public Property LowerLeft As IPoint Implements IEnvelope.LowerLeft
            Get
                Return Corner(mXMin, mYMin)
            End Get
            Set(value As IPoint)
                SetCorner(value, False, False)
            End Set
        End Property

        Public Property LowerRight As IPoint Implements IEnvelope.LowerRight
            Get
                Return Corner(mXMax, mYMin)
            End Get
            Set(value As IPoint)
                SetCorner(value, True, False)
            End Set
        End Property

        Public Property UpperLeft As IPoint Implements IEnvelope.UpperLeft
            Get
                Return Corner(mXMin, mYMax)
            End Get
            Set(value As IPoint)
                SetCorner(value, False, True)
            End Set
        End Property

        Public Property UpperRight As IPoint Implements IEnvelope.UpperRight
            Get
                Return Corner(mXMax, mYMax)
            End Get
            Set(value As IPoint)
                SetCorner(value, True, True)
            End Set
        End Property

        ' Moves the envelope so its centre is at p, keeping its size.
        Public Sub CenterAt(p As IPoint) Implements IEnvelope.CenterAt
            Dim halfWidth As Double = Width / 2
            Dim halfHeight As Double = Height / 2
            PutCoords(p.X - halfWidth, p.Y - halfHeight, p.X + halfWidth, p.Y + halfHeight)
        End Sub

        ' asRatio: width and height are multiplied by dx and dy about the centre;
        ' otherwise dx and dy are added on each side.
        Public Sub Expand(dx As Double, dy As Double, asRatio As Boolean) Implements IEnvelope.Expand
            If IsEmpty Then Return
            If asRatio Then
                Dim cx As Double = (mXMin + mXMax) / 2
                Dim cy As Double = (mYMin + mYMax) / 2
                Dim halfWidth As Double = Width * dx / 2
                Dim halfHeight As Double = Height * dy / 2
                PutCoords(cx - halfWidth, cy - halfHeight, cx + halfWidth, cy + halfHeight)
            Else
                PutCoords(mXMin - dx, mYMin - dy, mXMax + dx, mYMax + dy)
            End If
        End Sub

        Public Sub Union(other As IEnvelope) Implements IEnvelope.Union
            If other Is Nothing OrElse other.IsEmpty Then Return
            If IsEmpty Then
                PutCoords(other.XMin, other.YMin, other.XMax, other.YMax)
                If SpatialReference Is Nothing Then SpatialReference = other.SpatialReference
            Else
                PutCoords(Math.Min(mXMin, other.XMin), Math.Min(mYMin, other.YMin), Math.Max(mXMax, other.XMax), Math.Max(mYMax, other.YMax))
            End If
        End Sub
    End Class

    ' Common part of Polyline and Polygon: a list of vertices.
    Public MustInherit Class PointCollectionGeometry
        Implements IGeometry, IPointCollection

        Protected ReadOnly Points As New List(Of IPoint)

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Points.Count
            End Get
        End Property

        ''' <summary>
        ''' This returns the stored vertex itself, so changing it changes this geometry, whereas the
        ''' engine returns a copy and needs UpdatePoint to change a vertex.
        ''' </summary>
        Public ReadOnly Property Point(index As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return Points(index)
            End Get
        End Property

        ''' <summary>
        ''' The caller's point object is stored itself, not a copy as in the engine, so a later
        ''' Project on this geometry also moves and re-references the caller's point.
        ''' </summary>
        Public Sub AddPoint(p As IPoint) Implements IPointCollection.AddPoint
            Points.Add(p)
        End Sub

        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            For Each p As IPoint In Points
                p.SpatialReference = SpatialReference
                p.Project(newReferenceSystem)
            Next
            SpatialReference = newReferenceSystem
        End Sub

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return Points.Count = 0
            End Get
        End Property

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim env As New Envelope
                For Each p As IPoint In Points
                    env.Union(p.Envelope)
                Next
                env.SpatialReference = SpatialReference
                Return env
            End Get
        End Property
    End Class

    Public Class Polyline
        Inherits PointCollectionGeometry
        Implements IPolyline
    End Class

    Public Class Polygon
        Inherits PointCollectionGeometry
        Implements IPolygon

        ' Closes the ring (last vertex = first) without reordering the vertices.
        Public Sub SimplifyPreserveFromTo() Implements IPolygon.SimplifyPreserveFromTo
            ' Unlike the engine's simplify, this does not fix ring orientation, self-intersections
            ' or duplicate vertices, and a ring of two distinct points gets a third point equal to
            ' the first.
            If Points.Count < 2 Then Return
            Dim first As IPoint = Points(0)
            Dim last As IPoint = Points(Points.Count - 1)
            If first.X <> last.X OrElse first.Y <> last.Y Then
                Dim closing As New Point
                closing.PutCoords(first.X, first.Y)
                Points.Add(closing)
            End If
        End Sub
    End Class

End Namespace
