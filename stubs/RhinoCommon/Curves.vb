' Stand-in for the CAD host's SDK (RhinoCommon): geometry objects (points, line, polyline, arc and
' poly curves, extrusions, text dots) and curve intersections. Exact for straight pieces, numerical
' (from PointAt) where a curve is not straight. Every curve is parameterised on [0, DomainLength].
Imports Rhino.DocObjects.Custom

Namespace Rhino.Geometry

    Public MustInherit Class GeometryBase
        Private _userData As UserDataList

        Public ReadOnly Property UserData As UserDataList
            Get
                If _userData Is Nothing Then _userData = New UserDataList
                Return _userData
            End Get
        End Property

        Public MustOverride Function GetBoundingBox(accurate As Boolean) As BoundingBox

        Public Overridable Function Duplicate() As GeometryBase
            Dim copy = DirectCast(MemberwiseClone(), GeometryBase)
            copy._userData = Nothing
            Return copy
        End Function
    End Class

    Public Class Point
        Inherits GeometryBase
        Public Sub New(location As Point3d)
            Me.Location = location
        End Sub
        Public Property Location As Point3d

        Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
            Return New BoundingBox({Location})
        End Function
    End Class

    Public MustInherit Class Curve
        Inherits GeometryBase

        Friend MustOverride ReadOnly Property DomainLength As Double
        Public MustOverride Function PointAt(t As Double) As Point3d
        ''' <summary>The piece of this curve between two of its parameters.</summary>
        Friend MustOverride Function Trim(t0 As Double, t1 As Double) As Curve

        ''' <summary>Points along the curve with their parameters: vertices for straight pieces.</summary>
        Friend Overridable Function Samples() As List(Of KeyValuePair(Of Double, Point3d))
            Dim result As New List(Of KeyValuePair(Of Double, Point3d))
            Const count As Integer = 256
            For i = 0 To count
                Dim t = DomainLength * i / count
                result.Add(New KeyValuePair(Of Double, Point3d)(t, PointAt(t)))
            Next
            Return result
        End Function

        Public ReadOnly Property PointAtStart As Point3d
            Get
                Return PointAt(0)
            End Get
        End Property

        Public ReadOnly Property PointAtEnd As Point3d
            Get
                Return PointAt(DomainLength)
            End Get
        End Property

        Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
            Return New BoundingBox(Samples().Select(Function(s) s.Value))
        End Function

        Public Overridable Function IsLinear() As Boolean
            Dim chord As New Line(PointAtStart, PointAtEnd)
            If chord.Length <= RhinoMath.ZeroTolerance Then Return False
            For Each s In Samples()
                If ProjectOnSegment(chord, s.Value).DistanceTo(s.Value) > 0.00000001 Then Return False
            Next
            Return True
        End Function

        Public Overridable Function IsPolyline() As Boolean
            Return False
        End Function

        Public Overridable Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
            Return False
        End Function

        Public Overridable Function GetLength() As Double
            Dim total As Double = 0
            Dim s = Samples()
            For i = 1 To s.Count - 1
                total += s(i - 1).Value.DistanceTo(s(i).Value)
            Next
            Return total
        End Function

        Public Function PointAtNormalizedLength(length As Double) As Point3d
            Dim target = GetLength() * length
            Dim s = Samples()
            For i = 1 To s.Count - 1
                Dim piece = s(i - 1).Value.DistanceTo(s(i).Value)
                If target <= piece OrElse i = s.Count - 1 Then
                    Dim f = If(piece > 0, Math.Min(1.0, target / piece), 0)
                    Return PointAt(s(i - 1).Key + f * (s(i).Key - s(i - 1).Key))
                End If
                target -= piece
            Next
            Return PointAtStart
        End Function

        ''' <summary>True when the closest point lies within maximumDistance (0: no limit).</summary>
        Public Function ClosestPoint(testPoint As Point3d, ByRef t As Double, maximumDistance As Double) As Boolean
            Dim s = Samples()
            Dim best As Double = Double.MaxValue
            Dim bestPiece As Integer = 1
            For i = 1 To s.Count - 1
                Dim chord As New Line(s(i - 1).Value, s(i).Value)
                Dim d = ProjectOnSegment(chord, testPoint).DistanceTo(testPoint)
                If d < best Then
                    best = d
                    bestPiece = i
                    t = s(i - 1).Key + SegmentParameter(chord, testPoint) * (s(i).Key - s(i - 1).Key)
                End If
            Next
            If Not IsPolyline() Then
                ' Ternary search for the nearest parameter of a smooth piece, around the best chord.
                Dim a = s(Math.Max(0, bestPiece - 2)).Key, b = s(Math.Min(s.Count - 1, bestPiece + 1)).Key
                For i = 1 To 100
                    Dim m1 = a + (b - a) / 3, m2 = b - (b - a) / 3
                    If PointAt(m1).DistanceTo(testPoint) < PointAt(m2).DistanceTo(testPoint) Then b = m2 Else a = m1
                Next
                t = (a + b) / 2
                best = PointAt(t).DistanceTo(testPoint)
            End If
            Return maximumDistance <= 0 OrElse best <= maximumDistance
        End Function

        ''' <summary>Pieces between the given parameters; parameters at the ends are ignored, and Nothing when none is left (no split).</summary>
        Public Function Split(t As IEnumerable(Of Double)) As Curve()
            Dim cuts = t.Where(Function(x) x > 0.000000001 AndAlso x < DomainLength - 0.000000001).Distinct().OrderBy(Function(x) x).ToList()
            If cuts.Count = 0 Then Return Nothing
            cuts.Insert(0, 0)
            cuts.Add(DomainLength)
            Dim pieces As New List(Of Curve)
            For i = 1 To cuts.Count - 1
                If cuts(i) - cuts(i - 1) > 0.000000001 Then pieces.Add(Trim(cuts(i - 1), cuts(i)))
            Next
            Return pieces.ToArray()
        End Function

        ''' <summary>mainSegmentCount pieces of equal length; the other settings are not used here.</summary>
        Public Function ToPolyline(mainSegmentCount As Integer, subSegmentCount As Integer, maxAngleRadians As Double, maxChordLengthRatio As Double, maxAspectRatio As Double, tolerance As Double, minEdgeLength As Double, maxEdgeLength As Double, keepStartPoint As Boolean) As PolylineCurve
            If mainSegmentCount < 1 Then Return Nothing
            Dim points As New List(Of Point3d) From {PointAtStart}
            For i = 1 To mainSegmentCount - 1
                points.Add(PointAtNormalizedLength(i / mainSegmentCount))
            Next
            points.Add(PointAtEnd)
            Return New PolylineCurve(points)
        End Function

        Public Overridable Function DuplicateSegments() As Curve()
            Return {DirectCast(Duplicate(), Curve)}
        End Function

        Public Overridable Function SetStartPoint(point As Point3d) As Boolean
            Return False
        End Function

        Public Overridable Function SetEndPoint(point As Point3d) As Boolean
            Return False
        End Function

        Friend Shared Function SegmentParameter(segment As Line, p As Point3d) As Double
            Dim d = segment.To - segment.From
            Dim l2 = d * d
            If l2 <= 0 Then Return 0
            Return Math.Max(0.0, Math.Min(1.0, ((p - segment.From) * d) / l2))
        End Function

        Friend Shared Function ProjectOnSegment(segment As Line, p As Point3d) As Point3d
            Return segment.PointAt(SegmentParameter(segment, p))
        End Function
    End Class

    Public Class LineCurve
        Inherits Curve
        Public Sub New(line As Line)
            Me.Line = line
        End Sub
        Public Sub New(from As Point3d, [to] As Point3d)
            Me.New(New Line(from, [to]))
        End Sub
        Public Property Line As Line

        ''' <summary>
        ''' Here the parameter runs from 0 to 1, whereas a RhinoCommon LineCurve made from a line
        ''' has the domain 0 to the line's length. A parameter taken from this stub is therefore a
        ''' fraction of the line, not a distance along it.
        ''' </summary>
        Friend Overrides ReadOnly Property DomainLength As Double
            Get
                Return 1
            End Get
        End Property
        Public Overrides Function PointAt(t As Double) As Point3d
            Return Line.PointAt(t)
        End Function
        Friend Overrides Function Trim(t0 As Double, t1 As Double) As Curve
            Return New LineCurve(PointAt(t0), PointAt(t1))
        End Function
        Friend Overrides Function Samples() As List(Of KeyValuePair(Of Double, Point3d))
            Return New List(Of KeyValuePair(Of Double, Point3d)) From {New KeyValuePair(Of Double, Point3d)(0, Line.From), New KeyValuePair(Of Double, Point3d)(1, Line.To)}
        End Function
        Public Overrides Function IsLinear() As Boolean
            Return Line.Length > RhinoMath.ZeroTolerance
        End Function
        Public Overrides Function IsPolyline() As Boolean
            Return True
        End Function
        Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
            polyline = New Polyline({Line.From, Line.To})
            Return True
        End Function
        Public Overrides Function SetStartPoint(point As Point3d) As Boolean
            Line = New Line(point, Line.To)
            Return True
        End Function
        Public Overrides Function SetEndPoint(point As Point3d) As Boolean
            Line = New Line(Line.From, point)
            Return True
        End Function

        Public Function Reverse() As Boolean
            Line = New Line(Line.To, Line.From)
            Return True
        End Function

        Public Function Transform(xform As Transform) As Boolean
            Line = New Line(xform * Line.From, xform * Line.To)
            Return True
        End Function
    End Class

    Public Class Polyline
        Inherits List(Of Point3d)
        Public Sub New()
        End Sub
        Public Sub New(points As IEnumerable(Of Point3d))
            MyBase.New(points)
        End Sub

        Public Function GetSegments() As Line()
            Return Enumerable.Range(1, Math.Max(0, Count - 1)).Select(Function(i) New Line(Me(i - 1), Me(i))).ToArray()
        End Function
    End Class

    Public Class PolylineCurve
        Inherits Curve
        Private _points As List(Of Point3d)

        Public Sub New(points As IEnumerable(Of Point3d))
            _points = points.ToList()
        End Sub

        Friend Overrides ReadOnly Property DomainLength As Double
            Get
                Return _points.Count - 1
            End Get
        End Property
        Public Overrides Function PointAt(t As Double) As Point3d
            Dim i = CInt(Math.Max(0, Math.Min(_points.Count - 2, Math.Floor(t))))
            Return New Line(_points(i), _points(i + 1)).PointAt(t - i)
        End Function
        Friend Overrides Function Trim(t0 As Double, t1 As Double) As Curve
            Dim points As New List(Of Point3d) From {PointAt(t0)}
            For i = CInt(Math.Floor(t0)) + 1 To CInt(Math.Ceiling(t1)) - 1
                points.Add(_points(i))
            Next
            points.Add(PointAt(t1))
            Return New PolylineCurve(points)
        End Function
        Friend Overrides Function Samples() As List(Of KeyValuePair(Of Double, Point3d))
            Return _points.Select(Function(p, i) New KeyValuePair(Of Double, Point3d)(i, p)).ToList()
        End Function
        Public Overrides Function Duplicate() As GeometryBase
            Return New PolylineCurve(_points)
        End Function
        Public Overrides Function IsPolyline() As Boolean
            Return True
        End Function
        Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
            polyline = New Polyline(_points)
            Return True
        End Function
        Public Overrides Function DuplicateSegments() As Curve()
            Return New Polyline(_points).GetSegments().Select(Function(l) CType(New LineCurve(l), Curve)).ToArray()
        End Function
        Public Overrides Function SetStartPoint(point As Point3d) As Boolean
            _points(0) = point
            Return True
        End Function
        Public Overrides Function SetEndPoint(point As Point3d) As Boolean
            _points(_points.Count - 1) = point
            Return True
        End Function
    End Class

    Public Structure Arc
        Public Sub New(plane As Plane, radius As Double, angleRadians As Double)
            Me.Plane = plane
            Me.Radius = radius
            Me.Angle = angleRadians
        End Sub
        Public Property Plane As Plane
        Public Property Radius As Double
        Public Property Angle As Double
    End Structure

    ''' <summary>The curved type a user can import: an arc starting on its plane's X axis.</summary>
    Public Class ArcCurve
        Inherits Curve
        Public Sub New(arc As Arc)
            Me.Arc = arc
        End Sub
        Public Property Arc As Arc

        Friend Overrides ReadOnly Property DomainLength As Double
            Get
                Return Arc.Angle
            End Get
        End Property
        Public Overrides Function PointAt(t As Double) As Point3d
            Return Arc.Plane.Origin + Arc.Plane.XAxis * (Arc.Radius * Math.Cos(t)) + Arc.Plane.YAxis * (Arc.Radius * Math.Sin(t))
        End Function
        Friend Overrides Function Trim(t0 As Double, t1 As Double) As Curve
            Dim p = Arc.Plane
            Dim turned As New Plane(p.Origin, p.XAxis * Math.Cos(t0) + p.YAxis * Math.Sin(t0), p.XAxis * -Math.Sin(t0) + p.YAxis * Math.Cos(t0))
            Return New ArcCurve(New Arc(turned, Arc.Radius, t1 - t0))
        End Function
        Public Overrides Function GetLength() As Double
            Return Arc.Radius * Arc.Angle
        End Function
    End Class

    Public Class PolyCurve
        Inherits Curve
        Private _segments As New List(Of Curve)

        Public Function Append(curve As Curve) As Boolean
            _segments.Add(curve)
            Return True
        End Function

        Public ReadOnly Property SegmentCount As Integer
            Get
                Return _segments.Count
            End Get
        End Property

        Public Function SegmentCurve(index As Integer) As Curve
            Return _segments(index)
        End Function

        ''' <summary>Segment i covers parameters i to i+1.</summary>
        Private Function Locate(t As Double, ByRef local As Double) As Curve
            Dim i = CInt(Math.Max(0, Math.Min(_segments.Count - 1, Math.Floor(t))))
            local = (t - i) * _segments(i).DomainLength
            Return _segments(i)
        End Function

        ''' <summary>
        ''' Here each segment takes one unit of parameter whatever its own domain, with Locate
        ''' scaling into it. RhinoCommon's PolyCurve instead joins the segments' own domains end to
        ''' end.
        ''' </summary>
        Friend Overrides ReadOnly Property DomainLength As Double
            Get
                Return _segments.Count
            End Get
        End Property
        Public Overrides Function PointAt(t As Double) As Point3d
            Dim local As Double
            Return Locate(t, local).PointAt(local)
        End Function
        Friend Overrides Function Trim(t0 As Double, t1 As Double) As Curve
            Dim result As New PolyCurve
            For i = CInt(Math.Floor(t0)) To CInt(Math.Ceiling(t1)) - 1
                Dim d = _segments(i).DomainLength
                Dim a = Math.Max(t0, i) - i, b = Math.Min(t1, i + 1) - i
                If b > a Then result.Append(_segments(i).Trim(a * d, b * d))
            Next
            Return If(result.SegmentCount = 1, result.SegmentCurve(0), result)
        End Function
        Friend Overrides Function Samples() As List(Of KeyValuePair(Of Double, Point3d))
            Dim result As New List(Of KeyValuePair(Of Double, Point3d))
            For i = 0 To _segments.Count - 1
                Dim d = _segments(i).DomainLength
                For Each s In _segments(i).Samples().Skip(If(i = 0, 0, 1))
                    result.Add(New KeyValuePair(Of Double, Point3d)(i + s.Key / d, s.Value))
                Next
            Next
            Return result
        End Function
        Public Overrides Function Duplicate() As GeometryBase
            Dim copy As New PolyCurve
            For Each s In _segments
                copy.Append(DirectCast(s.Duplicate(), Curve))
            Next
            Return copy
        End Function
        Public Overrides Function IsPolyline() As Boolean
            Return _segments.All(Function(s) s.IsPolyline())
        End Function
        Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
            If Not IsPolyline() Then Return False
            polyline = New Polyline(Samples().Select(Function(s) s.Value))
            Return True
        End Function
        Public Overrides Function DuplicateSegments() As Curve()
            Return _segments.SelectMany(Function(s) s.DuplicateSegments()).ToArray()
        End Function
        Public Overrides Function SetStartPoint(point As Point3d) As Boolean
            Return _segments(0).SetStartPoint(point)
        End Function
        Public Overrides Function SetEndPoint(point As Point3d) As Boolean
            Return _segments(_segments.Count - 1).SetEndPoint(point)
        End Function
    End Class

    ''' <summary>An extruded profile, kept so that a preview can be drawn from it.</summary>
    Public Class Surface
        Friend Profile As Curve
        Friend Direction As Vector3d

        Public Shared Function CreateExtrusion(profile As Curve, direction As Vector3d) As Surface
            Return New Surface With {.Profile = profile, .Direction = direction}
        End Function

        ''' <summary>
        ''' Here only four corners are kept, built from the profile's end points, so a curved
        ''' profile comes out as a flat quad. RhinoCommon's ToBrep gives the whole extruded surface
        ''' as a Brep face.
        ''' </summary>
        Public Function ToBrep() As Brep
            Return New Brep With {.Corners = {Profile.PointAtStart, Profile.PointAtEnd, Profile.PointAtEnd + Direction, Profile.PointAtStart + Direction}}
        End Function
    End Class

    Public Class Brep
        Public Property Corners As Point3d()
    End Class

    Public Class TextDot
        Public Sub New(text As String, location As Point3d)
            Me.Text = text
            Me.Point = location
        End Sub
        Public Property Text As String
        Public Property Point As Point3d
        Public Property FontHeight As Integer
        Public Property FontFace As String
    End Class

End Namespace

Namespace Rhino.Geometry.Intersect

    ''' <summary>
    ''' Here only the A curve's side of each event is kept; RhinoCommon's IntersectionEvent also
    ''' gives the B curve's points and parameters.
    ''' </summary>
    Public Class IntersectionEvent
        Public Property IsPoint As Boolean
        Public Property IsOverlap As Boolean
        Public Property PointA As Point3d
        Public Property PointA2 As Point3d
        Public Property ParameterA As Double
    End Class

    Public Class CurveIntersections
        Inherits List(Of IntersectionEvent)
    End Class

    Public Module Intersection

        ''' <summary>
        ''' Closest points of two lines (clamped to the segments when finiteSegments); True when
        ''' they lie within tolerance. Parallel lines give False. A parameter within 1e-9 of an end
        ''' is given as exactly 0 or 1.
        ''' </summary>
        Public Function LineLine(lineA As Line, lineB As Line, ByRef a As Double, ByRef b As Double, tolerance As Double, finiteSegments As Boolean) As Boolean
            Dim d1 = lineA.To - lineA.From, d2 = lineB.To - lineB.From, r = lineA.From - lineB.From
            Dim aa = d1 * d1, e = d2 * d2, bb = d1 * d2, c = d1 * r, f = d2 * r
            Dim denom = aa * e - bb * bb
            If aa <= 0 OrElse e <= 0 OrElse denom <= 0.000000001 * aa * e Then Return False
            Dim s = (bb * f - c * e) / denom
            Dim t = (aa * f - bb * c) / denom
            If finiteSegments Then
                s = Clamp(s)
                t = (bb * s + f) / e
                If t < 0 OrElse t > 1 Then
                    t = Clamp(t)
                    s = Clamp((bb * t - c) / aa)
                End If
            End If
            a = Snap(s, Math.Sqrt(aa))
            b = Snap(t, Math.Sqrt(e))
            Return lineA.PointAt(a).DistanceTo(lineB.PointAt(b)) <= tolerance
        End Function

        Private Function Clamp(x As Double) As Double
            Return Math.Max(0.0, Math.Min(1.0, x))
        End Function

        Private Function Snap(t As Double, length As Double) As Double
            If Math.Abs(t) * length <= 0.000000001 Then Return 0
            If Math.Abs(1 - t) * length <= 0.000000001 Then Return 1
            Return t
        End Function

        ''' <summary>
        ''' Point events where the curves cross within tolerance, and overlap events (with both
        ''' overlap ends) where straight pieces run together within overlapTolerance.
        ''' </summary>
        Public Function CurveCurve(curveA As Curve, curveB As Curve, tolerance As Double, overlapTolerance As Double) As CurveIntersections
            Dim result As New CurveIntersections
            Dim sa = curveA.Samples(), sb = curveB.Samples()
            For i = 1 To sa.Count - 1
                Dim segA As New Line(sa(i - 1).Value, sa(i).Value)
                Dim ta0 = sa(i - 1).Key, ta1 = sa(i).Key
                For j = 1 To sb.Count - 1
                    Dim segB As New Line(sb(j - 1).Value, sb(j).Value)
                    Dim u, v As Double
                    If LineLine(segA, segB, u, v, tolerance, True) Then
                        Dim t = ta0 + u * (ta1 - ta0)
                        If Not (curveA.IsPolyline() AndAlso curveB.IsPolyline()) Then t = RefineCrossing(curveA, curveB, t)
                        AddPoint(result, curveA, t)
                    Else
                        AddOverlap(result, curveA, segA, ta0, ta1, segB, overlapTolerance)
                    End If
                Next
            Next
            Return result
        End Function

        Private Sub AddPoint(result As CurveIntersections, curveA As Curve, t As Double)
            If result.Any(Function(ev) (ev.IsPoint AndAlso Math.Abs(ev.ParameterA - t) < 0.000000001)) Then Return
            result.Add(New IntersectionEvent With {.IsPoint = True, .ParameterA = t, .PointA = curveA.PointAt(t)})
        End Sub

        ''' <summary>Parallel segments: an overlap when B lies on A's line and their spans share a stretch.</summary>
        Private Sub AddOverlap(result As CurveIntersections, curveA As Curve, segA As Line, ta0 As Double, ta1 As Double, segB As Line, overlapTolerance As Double)
            Dim d = segA.To - segA.From
            Dim l2 = d * d
            If l2 <= 0 Then Return
            Dim onLine = Function(p As Point3d) (segA.From + d * (((p - segA.From) * d) / l2)).DistanceTo(p) <= overlapTolerance
            If Not (onLine(segB.From) AndAlso onLine(segB.To)) Then Return
            Dim u0 = ((segB.From - segA.From) * d) / l2, u1 = ((segB.To - segA.From) * d) / l2
            Dim lo = Math.Max(0.0, Math.Min(u0, u1)), hi = Math.Min(1.0, Math.Max(u0, u1))
            If hi < lo Then Return
            If (hi - lo) * Math.Sqrt(l2) <= overlapTolerance Then
                AddPoint(result, curveA, ta0 + lo * (ta1 - ta0))
                Return
            End If
            result.Add(New IntersectionEvent With {.IsOverlap = True, .ParameterA = ta0 + lo * (ta1 - ta0), .PointA = segA.PointAt(lo), .PointA2 = segA.PointAt(hi)})
        End Sub

        ''' <summary>Alternating closest points between two smooth curves near a crossing.</summary>
        Private Function RefineCrossing(curveA As Curve, curveB As Curve, t As Double) As Double
            For i = 1 To 30
                Dim tb As Double
                curveB.ClosestPoint(curveA.PointAt(t), tb, 0)
                curveA.ClosestPoint(curveB.PointAt(tb), t, 0)
            Next
            Return t
        End Function

    End Module

End Namespace
