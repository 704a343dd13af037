' Stand-in for ArcObjects' Geometry library, written for this project from how its code calls it:
' points, lines and polylines in plane coordinates, with the measures, normals, crossings and
' azimuths that the cast uses, and the spatial references a layer carries.

Namespace ESRI.ArcGIS.Geometry
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryLine = 13
    End Enum

    Public Enum esriSegmentExtension
        esriNoExtension = 0
    End Enum

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
    End Enum

#Region "Spatial references"
    Public Interface ISpatialReference
        ReadOnly Property Name As String
    End Interface

    Public Interface ILinearUnit
        ReadOnly Property Name As String
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property CoordinateUnit As ILinearUnit
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Class LinearUnit
        Implements ILinearUnit
        Private ReadOnly m_name As String

        Public Sub New(ByVal name As String)
            m_name = name
        End Sub

        Public ReadOnly Property Name As String Implements ILinearUnit.Name
            Get
                Return m_name
            End Get
        End Property
    End Class

    Public Class ProjectedCoordinateSystem
        Implements IProjectedCoordinateSystem
        Private ReadOnly m_name As String
        Private ReadOnly m_unit As ILinearUnit

        Public Sub New(ByVal name As String, ByVal unit As ILinearUnit)
            m_name = name
            m_unit = unit
        End Sub

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property CoordinateUnit As ILinearUnit Implements IProjectedCoordinateSystem.CoordinateUnit
            Get
                Return m_unit
            End Get
        End Property
    End Class

    Public Class GeographicCoordinateSystem
        Implements IGeographicCoordinateSystem
        Private ReadOnly m_name As String

        Public Sub New(ByVal name As String)
            m_name = name
        End Sub

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return m_name
            End Get
        End Property
    End Class

    Public Class UnknownCoordinateSystem
        Implements ISpatialReference

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return "Unknown"
            End Get
        End Property
    End Class
#End Region

#Region "Interfaces"
    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property IsEmpty As Boolean
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Sub PutCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        Property FromPoint As IPoint
        Property ToPoint As IPoint
        ReadOnly Property Length As Double
        Sub QueryFromPoint(ByVal from As IPoint)
        Sub QueryToPoint(ByVal [to] As IPoint)
        Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint)
        Sub QueryNormal(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal length As Double, ByVal normal As ILine)
        Sub ReverseOrientation()
    End Interface

    Public Interface ISegment
        Inherits ICurve
    End Interface

    Public Interface ILine
        Inherits ISegment
        Sub PutCoords(ByVal from As IPoint, ByVal [to] As IPoint)
    End Interface

    Public Interface IPolycurve
        Inherits ICurve
    End Interface

    Public Interface IPolyline
        Inherits IPolycurve
    End Interface

    Public Interface ISegmentCollection
        Sub AddSegment(ByVal inSegment As ISegment, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount As Integer
        ReadOnly Property Geometry(ByVal index As Integer) As IGeometry
    End Interface

    Public Interface ITopologicalOperator
        ReadOnly Property IsSimple As Boolean
        Sub Simplify()
        Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry
    End Interface

    Public Interface IConstructPoint
        Sub ConstructPerpendicular(ByVal baseSegment As ISegment, ByVal extension As esriSegmentExtension, ByVal p As IPoint, ByVal distance As Double, ByVal bUseLineOrientation As Boolean)
    End Interface

    Public Interface IVector3D
        ReadOnly Property Azimuth As Double
        Sub ConstructDifference(ByVal p1 As IPoint, ByVal p2 As IPoint)
    End Interface
#End Region

    Public Class Point
        Implements IPoint, IConstructPoint
        Private m_x As Double = Double.NaN
        Private m_y As Double = Double.NaN

        Public Property X As Double Implements IPoint.X
            Get
                Return m_x
            End Get
            Set(ByVal value As Double)
                m_x = value
            End Set
        End Property

        Public Property Y As Double Implements IPoint.Y
            Get
                Return m_y
            End Get
            Set(ByVal value As Double)
                m_y = value
            End Set
        End Property

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(m_x) OrElse Double.IsNaN(m_y)
            End Get
        End Property

        Public Sub PutCoords(ByVal X As Double, ByVal Y As Double) Implements IPoint.PutCoords
            m_x = X
            m_y = Y
        End Sub

        ''' <summary>
        ''' The point distance from p along the normal of the segment's line: right of its
        ''' direction for a positive distance, left for a negative one.
        ''' </summary>
        Public Sub ConstructPerpendicular(ByVal baseSegment As ISegment, ByVal extension As esriSegmentExtension, ByVal p As IPoint, ByVal distance As Double, ByVal bUseLineOrientation As Boolean) Implements IConstructPoint.ConstructPerpendicular
            Dim a As IPoint = baseSegment.FromPoint
            Dim b As IPoint = baseSegment.ToPoint
            Dim len As Double = Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
            PutCoords(p.X + distance * (b.Y - a.Y) / len, p.Y - distance * (b.X - a.X) / len)
        End Sub
    End Class

    ''' <summary>
    ''' Shared part of lines and polylines: a list of paths, each a list of vertices, measured
    ''' along the paths in order.
    ''' </summary>
    Public MustInherit Class CurveBase
        Implements ICurve
        Friend m_paths As New List(Of List(Of Point))

        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return m_paths.Sum(Function(path) path.Count) = 0
            End Get
        End Property

        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return Copy(m_paths(0)(0))
            End Get
            Set(ByVal value As IPoint)
                Ensure()
                m_paths(0)(0) = Copy(value)
            End Set
        End Property

        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Dim last As List(Of Point) = m_paths(m_paths.Count - 1)
                Return Copy(last(last.Count - 1))
            End Get
            Set(ByVal value As IPoint)
                Ensure()
                Dim last As List(Of Point) = m_paths(m_paths.Count - 1)
                last(last.Count - 1) = Copy(value)
            End Set
        End Property

        Public ReadOnly Property Length As Double Implements ICurve.Length
            Get
                Return Segments().Sum(Function(s) Distance(s.Item1, s.Item2))
            End Get
        End Property

        Public Sub QueryFromPoint(ByVal from As IPoint) Implements ICurve.QueryFromPoint
            Dim p As IPoint = FromPoint
            from.PutCoords(p.X, p.Y)
        End Sub

        Public Sub QueryToPoint(ByVal [to] As IPoint) Implements ICurve.QueryToPoint
            Dim p As IPoint = ToPoint
            [to].PutCoords(p.X, p.Y)
        End Sub

        Public Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint) Implements ICurve.QueryPoint
            Dim a As Point = Nothing, b As Point = Nothing, t As Double
            Locate(distanceAlongCurve, asRatio, a, b, t)
            outPoint.PutCoords(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y))
        End Sub

        ''' <summary>
        ''' The line from the point at that distance, length long along the normal of the segment
        ''' there: right of the curve's direction for a positive length, left for a negative one.
        ''' </summary>
        Public Sub QueryNormal(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal length As Double, ByVal normal As ILine) Implements ICurve.QueryNormal
            Dim a As Point = Nothing, b As Point = Nothing, t As Double
            Locate(distanceAlongCurve, asRatio, a, b, t)
            Dim d As Double = Distance(a, b)
            Dim start As New Point
            start.PutCoords(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y))
            Dim finish As New Point
            finish.PutCoords(start.X + length * (b.Y - a.Y) / d, start.Y - length * (b.X - a.X) / d)
            normal.PutCoords(start, finish)
        End Sub

        Public Sub ReverseOrientation() Implements ICurve.ReverseOrientation
            m_paths.Reverse()
            For Each path As List(Of Point) In m_paths
                path.Reverse()
            Next
        End Sub

        ''' <summary>Each segment of every path with a length, as its two end vertices.</summary>
        Friend Function Segments() As List(Of Tuple(Of Point, Point))
            Dim result As New List(Of Tuple(Of Point, Point))
            For Each path As List(Of Point) In m_paths
                For i As Integer = 1 To path.Count - 1
                    If Distance(path(i - 1), path(i)) > 0 Then result.Add(Tuple.Create(path(i - 1), path(i)))
                Next
            Next
            Return result
        End Function

        ' Finds the segment at a distance along the curve, held to the curve, and the fraction of
        ' that segment where the distance falls.
        Private Sub Locate(ByVal distanceAlong As Double, ByVal asRatio As Boolean, ByRef a As Point, ByRef b As Point, ByRef t As Double)
            Dim segs As List(Of Tuple(Of Point, Point)) = Segments()
            Dim total As Double = Length
            If asRatio Then distanceAlong *= total
            distanceAlong = Math.Max(0, Math.Min(total, distanceAlong))
            For Each seg As Tuple(Of Point, Point) In segs
                Dim d As Double = Distance(seg.Item1, seg.Item2)
                a = seg.Item1
                b = seg.Item2
                If distanceAlong <= d Then
                    t = distanceAlong / d
                    Return
                End If
                distanceAlong -= d
            Next
            t = 1
        End Sub

        Private Sub Ensure()
            If m_paths.Count = 0 Then m_paths.Add(New List(Of Point) From {New Point, New Point})
        End Sub

        Friend Shared Function Copy(ByVal p As IPoint) As Point
            Dim result As New Point
            result.PutCoords(p.X, p.Y)
            Return result
        End Function

        Friend Shared Function Distance(ByVal a As IPoint, ByVal b As IPoint) As Double
            Return Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
        End Function
    End Class

    Public Class Line
        Inherits CurveBase
        Implements ILine

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryLine
            End Get
        End Property

        Public Sub PutCoords(ByVal from As IPoint, ByVal [to] As IPoint) Implements ILine.PutCoords
            m_paths.Clear()
            m_paths.Add(New List(Of Point) From {Copy(from), Copy([to])})
        End Sub
    End Class

    Public Class Polyline
        Inherits CurveBase
        Implements IPolyline, ISegmentCollection, ITopologicalOperator

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property

        ''' <summary>
        ''' Appends the segment to the last path when it starts where that path ends, otherwise
        ''' starts a new path with it.
        ''' </summary>
        Public Sub AddSegment(ByVal inSegment As ISegment, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing) Implements ISegmentCollection.AddSegment
            ' The before and after arguments are ignored, so every segment goes at the end of the
            ' polyline, whereas ArcObjects inserts the segment at the position they name.
            Dim from As IPoint = inSegment.FromPoint
            If m_paths.Count > 0 Then
                Dim last As List(Of Point) = m_paths(m_paths.Count - 1)
                If last(last.Count - 1).X = from.X And last(last.Count - 1).Y = from.Y Then
                    last.Add(Copy(inSegment.ToPoint))
                    Return
                End If
            End If
            m_paths.Add(New List(Of Point) From {Copy(from), Copy(inSegment.ToPoint)})
        End Sub

        ''' <summary>Simple when no path repeats a vertex in a row and each has a length.</summary>
        Public ReadOnly Property IsSimple As Boolean Implements ITopologicalOperator.IsSimple
            Get
                ' Only repeated vertices and paths with fewer than two vertices count against
                ' simplicity here; ArcObjects also checks overlapping segments against the spatial
                ' reference's tolerance.
                For Each path As List(Of Point) In m_paths
                    If path.Count < 2 Then Return False
                    For i As Integer = 1 To path.Count - 1
                        If Distance(path(i - 1), path(i)) = 0 Then Return False
                    Next
                Next
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Only zero-length steps are removed, along with any path left with fewer than two
        ''' vertices; ArcObjects' Simplify also removes overlapping segments and works to the
        ''' spatial reference's tolerance.
        ''' </summary>
        Public Sub Simplify() Implements ITopologicalOperator.Simplify
            For Each path As List(Of Point) In m_paths
                For i As Integer = path.Count - 1 To 1 Step -1
                    If Distance(path(i - 1), path(i)) = 0 Then path.RemoveAt(i)
                Next
            Next
            m_paths.RemoveAll(Function(path) path.Count < 2)
        End Sub

        ''' <summary>
        ''' The points where this polyline crosses or touches a line or polyline, as a multipoint,
        ''' each point once, in the order of this polyline's segments.
        ''' </summary>
        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            If resultDimension <> esriGeometryDimension.esriGeometry0Dimension Then
                Throw New ArgumentException("Only points are computed as an intersection.", "resultDimension")
            End If
            Dim result As New Multipoint
            For Each s1 As Tuple(Of Point, Point) In Segments()
                ' Casting the other geometry to CurveBase makes a point or multipoint argument
                ' throw InvalidCastException here, while ArcObjects intersects those geometry
                ' types too.
                For Each s2 As Tuple(Of Point, Point) In CType(other, CurveBase).Segments()
                    Dim rx As Double = s1.Item2.X - s1.Item1.X, ry As Double = s1.Item2.Y - s1.Item1.Y
                    Dim sx As Double = s2.Item2.X - s2.Item1.X, sy As Double = s2.Item2.Y - s2.Item1.Y
                    Dim denom As Double = rx * sy - ry * sx
                    ' Parallel and collinear segments are skipped, so a stretch where the two
                    ' lines overlap gives no points here, unlike ArcObjects.
                    If denom = 0 Then Continue For
                    Dim qx As Double = s2.Item1.X - s1.Item1.X, qy As Double = s2.Item1.Y - s1.Item1.Y
                    Dim t As Double = (qx * sy - qy * sx) / denom
                    Dim u As Double = (qx * ry - qy * rx) / denom
                    ' Fixed tolerances on the segment fractions and on point spacing stand in for
                    ' the spatial reference's XY tolerance, which ArcObjects uses for crossings
                    ' and duplicates.
                    If t < -0.000000001 Or t > 1.000000001 Or u < -0.000000001 Or u > 1.000000001 Then Continue For
                    Dim p As New Point
                    p.PutCoords(s1.Item1.X + t * rx, s1.Item1.Y + t * ry)
                    If Not result.m_points.Exists(Function(q) Distance(p, q) < 0.000001) Then result.m_points.Add(p)
                Next
            Next
            Return result
        End Function

        ''' <summary>A copy with its own vertices, as a feature hands out its stored shape.</summary>
        Friend Function Clone() As Polyline
            Dim result As New Polyline
            For Each path As List(Of Point) In m_paths
                result.m_paths.Add(path.ConvertAll(Function(p) Copy(p)))
            Next
            Return result
        End Function
    End Class

    Public Class Multipoint
        Implements IGeometry, IGeometryCollection
        Friend m_points As New List(Of Point)

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return m_points.Count = 0
            End Get
        End Property

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_points.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(ByVal index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return m_points(index)
            End Get
        End Property
    End Class

    Public Class Vector3D
        Implements IVector3D
        Private m_x As Double
        Private m_y As Double

        ''' <summary>The vector from p2 to p1.</summary>
        Public Sub ConstructDifference(ByVal p1 As IPoint, ByVal p2 As IPoint) Implements IVector3D.ConstructDifference
            m_x = p1.X - p2.X
            m_y = p1.Y - p2.Y
        End Sub

        ''' <summary>Radians clockwise from north (+Y), from 0 up to 2 pi.</summary>
        Public ReadOnly Property Azimuth As Double Implements IVector3D.Azimuth
            Get
                Dim a As Double = Math.Atan2(m_x, m_y)
                If a < 0 Then a += 2 * Math.PI
                Return a
            End Get
        End Property
    End Class
End Namespace
