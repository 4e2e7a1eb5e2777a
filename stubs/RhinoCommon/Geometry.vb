' Stand-in for the CAD host's SDK (RhinoCommon): points, vectors, planes, transforms and lines,
' computed for real. Only the members the plug-in, its host program and its tests call.
Namespace Rhino

    Public Module RhinoMath
        Public Const ZeroTolerance As Double = 0.000000000001
        Public Const UnsetValue As Double = -1.23432101234321E+308

        Public Function ToRadians(degrees As Double) As Double
            Return degrees * Math.PI / 180.0
        End Function
    End Module

    ''' <summary>
    ''' Holds only six of RhinoCommon's units plus None, with the same numbers. Other members of the
    ''' public enum, such as microns and miles, are absent, so casting their stored numbers gives
    ''' values with no name here.
    ''' </summary>
    Public Enum UnitSystem
        None = 0
        Millimeters = 2
        Centimeters = 3
        Meters = 4
        Kilometers = 5
        Inches = 8
        Feet = 9
    End Enum

End Namespace

Namespace Rhino.Geometry

    Public Structure Point2d
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public Property X As Double
        Public Property Y As Double
    End Structure

    Public Structure Point3d
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Public Sub New(vector As Vector3d)
            Me.New(vector.X, vector.Y, vector.Z)
        End Sub
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Shared ReadOnly Property Unset As Point3d
            Get
                Return New Point3d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue)
            End Get
        End Property

        Public Function DistanceTo(other As Point3d) As Double
            Return (other - Me).Length
        End Function

        ''' <summary>Each coordinate within epsilon of the other's.</summary>
        Public Function EpsilonEquals(other As Point3d, epsilon As Double) As Boolean
            Return Math.Abs(X - other.X) <= epsilon AndAlso Math.Abs(Y - other.Y) <= epsilon AndAlso Math.Abs(Z - other.Z) <= epsilon
        End Function

        ''' <summary>
        ''' Reads only the top three rows of the matrix and makes no division by the fourth row's
        ''' result, as RhinoCommon does for projective transforms.
        ''' </summary>
        Public Sub Transform(xform As Transform)
            Dim p = xform * Me
            X = p.X
            Y = p.Y
            Z = p.Z
        End Sub

        Public Shared Operator -(a As Point3d, b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator +(a As Point3d, v As Vector3d) As Point3d
            Return New Point3d(a.X + v.X, a.Y + v.Y, a.Z + v.Z)
        End Operator
        Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}", X, Y, Z)
        End Function
    End Structure

    Public Structure Vector3d
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Public Sub New(vector As Vector3d)
            Me.New(vector.X, vector.Y, vector.Z)
        End Sub
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Shared ReadOnly Property Unset As Vector3d
            Get
                Return New Vector3d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue)
            End Get
        End Property
        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Function Unitize() As Boolean
            Dim l = Length
            If l <= RhinoMath.ZeroTolerance OrElse Me = Unset Then Return False
            SetTo(Me * (1 / l))
            Return True
        End Function

        ''' <summary>Turns the vector about an axis through the origin (right-hand rule).</summary>
        Public Function Rotate(angleRadians As Double, rotationAxis As Vector3d) As Boolean
            Dim k As New Vector3d(rotationAxis)
            If Not k.Unitize() Then Return False
            Dim c = Math.Cos(angleRadians), s = Math.Sin(angleRadians)
            SetTo(Me * c + CrossProduct(k, Me) * s + k * ((k * Me) * (1 - c)))
            Return True
        End Function

        Private Sub SetTo(v As Vector3d)
            X = v.X
            Y = v.Y
            Z = v.Z
        End Sub

        ''' <summary>1 when parallel, -1 when anti-parallel (within one degree), else 0.</summary>
        Public Function IsParallelTo(other As Vector3d) As Integer
            ' With a zero-length vector, VectorAngle returns UnsetValue, about -1.2E+308, which is
            ' below one degree, so this returns 1. RhinoCommon returns 0 when either vector is
            ' zero.
            Dim a = VectorAngle(Me, other)
            If a <= RhinoMath.ToRadians(1) Then Return 1
            If a >= Math.PI - RhinoMath.ToRadians(1) Then Return -1
            Return 0
        End Function

        Public Shared Function VectorAngle(a As Vector3d, b As Vector3d) As Double
            Dim l = a.Length * b.Length
            If l <= RhinoMath.ZeroTolerance Then Return RhinoMath.UnsetValue
            Return Math.Acos(Math.Max(-1.0, Math.Min(1.0, (a * b) / l)))
        End Function

        Public Shared Function CrossProduct(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        Public Shared Operator *(v As Vector3d, f As Double) As Vector3d
            Return New Vector3d(v.X * f, v.Y * f, v.Z * f)
        End Operator
        Public Shared Operator *(a As Vector3d, b As Vector3d) As Double
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Operator
        Public Shared Operator +(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(v As Vector3d) As Vector3d
            Return v * -1
        End Operator
        Public Shared Operator =(a As Vector3d, b As Vector3d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(a As Vector3d, b As Vector3d) As Boolean
            Return Not a = b
        End Operator
    End Structure

    ''' <summary>An origin with three orthonormal axes.</summary>
    Public Structure Plane
        ''' <summary>X follows xDirection; Y is made perpendicular to it within the plane of both.</summary>
        Public Sub New(origin As Point3d, xDirection As Vector3d, yDirection As Vector3d)
            Me.Origin = origin
            Dim x As New Vector3d(xDirection)
            x.Unitize()
            Dim z = Vector3d.CrossProduct(x, yDirection)
            z.Unitize()
            XAxis = x
            ZAxis = z
            YAxis = Vector3d.CrossProduct(z, x)
        End Sub

        Public Sub New(origin As Point3d, normal As Vector3d)
            Dim z As New Vector3d(normal)
            z.Unitize()
            Dim helper = If(Math.Abs(z.X) < 0.9, Vector3d.XAxis, Vector3d.YAxis)
            Dim y = Vector3d.CrossProduct(z, helper)
            y.Unitize()
            Me.Origin = origin
            XAxis = Vector3d.CrossProduct(y, z)
            YAxis = y
            ZAxis = z
        End Sub

        Public Property Origin As Point3d
        Public Property XAxis As Vector3d
        Public Property YAxis As Vector3d
        Public Property ZAxis As Vector3d

        Public ReadOnly Property Normal As Vector3d
            Get
                Return ZAxis
            End Get
        End Property

        Public Shared ReadOnly Property WorldXY As Plane
            Get
                Return New Plane(New Point3d(0, 0, 0), Vector3d.XAxis, Vector3d.YAxis)
            End Get
        End Property

        ''' <summary>Turns the axes about an axis through the origin.</summary>
        Public Function Rotate(angle As Double, axis As Vector3d) As Boolean
            Dim x = XAxis, y = YAxis, z = ZAxis
            If Not (x.Rotate(angle, axis) AndAlso y.Rotate(angle, axis) AndAlso z.Rotate(angle, axis)) Then Return False
            XAxis = x
            YAxis = y
            ZAxis = z
            Return True
        End Function
    End Structure

    ''' <summary>A 4x4 affine matrix acting on points.</summary>
    Public Structure Transform
        ''' <summary>
        ''' A Transform made with New or Nothing holds no array, so the * operator throws on it,
        ''' unlike RhinoCommon, where such a value is the zero matrix. Only Translation and
        ''' PlaneToPlane fill the array.
        ''' </summary>
        Private m(,) As Double

        ''' <summary>
        ''' Private here, while RhinoCommon exposes Transform.Identity as a public property.
        ''' </summary>
        Private Shared Function Identity() As Transform
            Dim t As New Transform With {.m = New Double(3, 3) {}}
            For i = 0 To 3
                t.m(i, i) = 1
            Next
            Return t
        End Function

        Public Shared Function Translation(motion As Vector3d) As Transform
            Dim t = Identity()
            t.m(0, 3) = motion.X
            t.m(1, 3) = motion.Y
            t.m(2, 3) = motion.Z
            Return t
        End Function

        ''' <summary>Maps coordinates in plane0 to the same coordinates in plane1.</summary>
        Public Shared Function PlaneToPlane(plane0 As Plane, plane1 As Plane) As Transform
            Dim t = Identity()
            Dim a() = {plane0.XAxis, plane0.YAxis, plane0.ZAxis}
            Dim b() = {plane1.XAxis, plane1.YAxis, plane1.ZAxis}
            For r = 0 To 2
                For c = 0 To 2
                    ' Row r of B * A^T: sum over the axes k of b(k)(r) * a(k)(c).
                    Dim s As Double = 0
                    For k = 0 To 2
                        s += Component(b(k), r) * Component(a(k), c)
                    Next
                    t.m(r, c) = s
                Next
            Next
            Dim o0 = plane0.Origin, o1 = plane1.Origin
            For r = 0 To 2
                t.m(r, 3) = Component(o1 - New Point3d(0, 0, 0), r) - (t.m(r, 0) * o0.X + t.m(r, 1) * o0.Y + t.m(r, 2) * o0.Z)
            Next
            Return t
        End Function

        Private Shared Function Component(v As Vector3d, i As Integer) As Double
            Return If(i = 0, v.X, If(i = 1, v.Y, v.Z))
        End Function

        Public Shared Operator *(t As Transform, p As Point3d) As Point3d
            Return New Point3d(t.m(0, 0) * p.X + t.m(0, 1) * p.Y + t.m(0, 2) * p.Z + t.m(0, 3),
                               t.m(1, 0) * p.X + t.m(1, 1) * p.Y + t.m(1, 2) * p.Z + t.m(1, 3),
                               t.m(2, 0) * p.X + t.m(2, 1) * p.Y + t.m(2, 2) * p.Z + t.m(2, 3))
        End Operator
    End Structure

    Public Structure Line
        Public Sub New(from As Point3d, [to] As Point3d)
            Me.From = from
            Me.To = [to]
        End Sub
        Public Property From As Point3d
        Public Property [To] As Point3d

        Public Shared ReadOnly Property Unset As Line
            Get
                Return New Line(Point3d.Unset, Point3d.Unset)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return From.DistanceTo([To])
            End Get
        End Property

        ''' <summary>(1-t)*From + t*To, so 0 and 1 give the ends exactly.</summary>
        Public Function PointAt(t As Double) As Point3d
            If t = 0 Then Return From
            If t = 1 Then Return [To]
            Return New Point3d((1 - t) * From.X + t * [To].X, (1 - t) * From.Y + t * [To].Y, (1 - t) * From.Z + t * [To].Z)
        End Function

        ''' <summary>
        ''' Returns a LineCurve typed as Curve, while RhinoCommon returns a NurbsCurve.
        ''' </summary>
        Public Function ToNurbsCurve() As Curve
            Return New LineCurve(Me)
        End Function
    End Structure

    Public Structure BoundingBox
        Public Sub New(points As IEnumerable(Of Point3d))
            Min = New Point3d(Double.MaxValue, Double.MaxValue, Double.MaxValue)
            Max = New Point3d(Double.MinValue, Double.MinValue, Double.MinValue)
            For Each p In points
                Min = New Point3d(Math.Min(Min.X, p.X), Math.Min(Min.Y, p.Y), Math.Min(Min.Z, p.Z))
                Max = New Point3d(Math.Max(Max.X, p.X), Math.Max(Max.Y, p.Y), Math.Max(Max.Z, p.Z))
            Next
        End Sub
        Public Property Min As Point3d
        Public Property Max As Point3d

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Min.X <= Max.X AndAlso Min.Y <= Max.Y AndAlso Min.Z <= Max.Z
            End Get
        End Property
    End Structure

    Public Structure ComponentIndex
        Public Shared ReadOnly Property Unset As ComponentIndex
            Get
                Return New ComponentIndex
            End Get
        End Property
    End Structure

End Namespace
