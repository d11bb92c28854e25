' Stand-in of the AutoCAD host's .NET API, namespace Autodesk.AutoCAD.Geometry: points, vectors,
' matrices and the few geometric helpers the plug-ins use. Plain arithmetic; it is not the host.

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Vector2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared Operator /(ByVal v As Vector2d, ByVal d As Double) As Vector2d
            Return New Vector2d(v.X / d, v.Y / d)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure

    Public Structure Point2d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared Operator +(ByVal p As Point2d, ByVal v As Vector2d) As Point2d
            Return New Point2d(p.X + v.X, p.Y + v.Y)
        End Operator

        Public Shared Operator -(ByVal p As Point2d, ByVal q As Point2d) As Vector2d
            Return New Vector2d(p.X - q.X, p.Y - q.Y)
        End Operator

        Public Shared Operator =(ByVal a As Point2d, ByVal b As Point2d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y
        End Operator

        Public Shared Operator <>(ByVal a As Point2d, ByVal b As Point2d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure

    Public Structure Vector3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Function GetNormal() As Vector3d
            Dim d = Length
            Return If(d = 0, Me, New Vector3d(X / d, Y / d, Z / d))
        End Function

        Public Function CrossProduct(ByVal v As Vector3d) As Vector3d
            Return New Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
        End Function

        Public Shared Operator *(ByVal v As Vector3d, ByVal d As Double) As Vector3d
            Return New Vector3d(v.X * d, v.Y * d, v.Z * d)
        End Operator

        Public Shared Operator -(ByVal v As Vector3d) As Vector3d
            Return New Vector3d(-v.X, -v.Y, -v.Z)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Point3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Function GetVectorTo(ByVal p As Point3d) As Vector3d
            Return New Vector3d(p.X - X, p.Y - Y, p.Z - Z)
        End Function

        Public Function DistanceTo(ByVal p As Point3d) As Double
            Return GetVectorTo(p).Length
        End Function

        Public Function TransformBy(ByVal m As Matrix3d) As Point3d
            Return m.ApplyPoint(Me)
        End Function

        Public Shared Operator +(ByVal p As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator

        Public Shared Operator -(ByVal p As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
        End Operator

        Public Shared Operator -(ByVal p As Point3d, ByVal q As Point3d) As Vector3d
            Return q.GetVectorTo(p)
        End Operator

        Public Shared Operator =(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            ' Coordinates are compared exactly here, unlike the host, whose equality operator
            ' compares points within the global tolerance, so points that differ only by rounding
            ' count as different in this stub.
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator

        Public Shared Operator <>(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure

    Public Structure Scale3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Sub New(ByVal d As Double)
            Me.New(d, d, d)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As Double
            Get
                Return If(i = 0, X, If(i = 1, Y, Z))
            End Get
        End Property
    End Structure

    ''' <summary>A 4x4 transformation, row-major, points as columns (p' = M p).</summary>
    Public Structure Matrix3d
        Private ReadOnly mdValues As Double()

        Public Sub New(ByVal data As Double())
            If data Is Nothing OrElse data.Length <> 16 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput)
            mdValues = CType(data.Clone(), Double())
        End Sub

        Private ReadOnly Property V As Double()
            Get
                Return If(mdValues, New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As Double
            Get
                Return V(row * 4 + column)
            End Get
        End Property

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
            End Get
        End Property

        Friend Function ApplyPoint(ByVal p As Point3d) As Point3d
            Dim m = V
            Return New Point3d(m(0) * p.X + m(1) * p.Y + m(2) * p.Z + m(3),
                               m(4) * p.X + m(5) * p.Y + m(6) * p.Z + m(7),
                               m(8) * p.X + m(9) * p.Y + m(10) * p.Z + m(11))
        End Function

        Friend Function ApplyVector(ByVal p As Vector3d) As Vector3d
            Dim m = V
            Return New Vector3d(m(0) * p.X + m(1) * p.Y + m(2) * p.Z,
                                m(4) * p.X + m(5) * p.Y + m(6) * p.Z,
                                m(8) * p.X + m(9) * p.Y + m(10) * p.Z)
        End Function

        Public Shared Function Displacement(ByVal v As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z, 0, 0, 0, 1})
        End Function

        ''' <summary>Uniform scaling about a point.</summary>
        Public Shared Function Scaling(ByVal scaleAll As Double, ByVal center As Point3d) As Matrix3d
            Return Displacement(Point3d.Origin.GetVectorTo(center)) *
                New Matrix3d(New Double() {scaleAll, 0, 0, 0, 0, scaleAll, 0, 0, 0, 0, scaleAll, 0, 0, 0, 0, 1}) *
                Displacement(center.GetVectorTo(Point3d.Origin))
        End Function

        ''' <summary>Rotation by an angle (radians) about an axis through a point.</summary>
        Public Shared Function Rotation(ByVal angle As Double, ByVal axis As Vector3d, ByVal center As Point3d) As Matrix3d
            Dim u = axis.GetNormal()
            Dim c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c
            Dim r = New Double() {
                t * u.X * u.X + c, t * u.X * u.Y - s * u.Z, t * u.X * u.Z + s * u.Y, 0,
                t * u.X * u.Y + s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z - s * u.X, 0,
                t * u.X * u.Z - s * u.Y, t * u.Y * u.Z + s * u.X, t * u.Z * u.Z + c, 0,
                0, 0, 0, 1}
            Return Displacement(Point3d.Origin.GetVectorTo(center)) * New Matrix3d(r) * Displacement(center.GetVectorTo(Point3d.Origin))
        End Function

        ''' <summary>Reflection in the vertical plane through a line (the line's XY direction).</summary>
        Public Shared Function Mirroring(ByVal line As Line3d) As Matrix3d
            Dim d = line.Direction.GetNormal()
            Dim n = New Vector3d(-d.Y, d.X, 0).GetNormal()
            Dim r = New Double() {
                1 - 2 * n.X * n.X, -2 * n.X * n.Y, 0, 0,
                -2 * n.X * n.Y, 1 - 2 * n.Y * n.Y, 0, 0,
                0, 0, 1, 0,
                0, 0, 0, 1}
            Dim p = line.PointOnLine
            Return Displacement(Point3d.Origin.GetVectorTo(p)) * New Matrix3d(r) * Displacement(p.GetVectorTo(Point3d.Origin))
        End Function

        ''' <summary>From the plane with the given normal (through the origin) to world coordinates.</summary>
        Public Shared Function PlaneToWorld(ByVal normal As Vector3d) As Matrix3d
            Dim z = normal.GetNormal()
            ' Arbitrary axis rule: the X axis lies in the world XY plane where it can.
            Dim x As Vector3d
            If Math.Abs(z.X) < 1.0 / 64 AndAlso Math.Abs(z.Y) < 1.0 / 64 Then
                x = New Vector3d(0, 1, 0).CrossProduct(z).GetNormal()
            Else
                x = New Vector3d(0, 0, 1).CrossProduct(z).GetNormal()
            End If
            Dim y = z.CrossProduct(x).GetNormal()
            Return New Matrix3d(New Double() {x.X, y.X, z.X, 0, x.Y, y.Y, z.Y, 0, x.Z, y.Z, z.Z, 0, 0, 0, 0, 1})
        End Function

        Public Function Inverse() As Matrix3d
            Dim m = V
            Dim a(3, 7) As Double
            For i = 0 To 3
                For j = 0 To 3
                    a(i, j) = m(i * 4 + j)
                Next
                a(i, 4 + i) = 1
            Next
            For c = 0 To 3
                Dim p = c
                For r = c + 1 To 3
                    If Math.Abs(a(r, c)) > Math.Abs(a(p, c)) Then p = r
                Next
                If Math.Abs(a(p, c)) < 1.0E-300 Then Throw New Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "singular matrix")
                For j = 0 To 7
                    Dim t = a(c, j) : a(c, j) = a(p, j) : a(p, j) = t
                Next
                Dim d = a(c, c)
                For j = 0 To 7
                    a(c, j) /= d
                Next
                For r = 0 To 3
                    If r <> c Then
                        Dim f = a(r, c)
                        For j = 0 To 7
                            a(r, j) -= f * a(c, j)
                        Next
                    End If
                Next
            Next
            Dim o(15) As Double
            For i = 0 To 3
                For j = 0 To 3
                    o(i * 4 + j) = a(i, 4 + j)
                Next
            Next
            Return New Matrix3d(o)
        End Function

        Public Shared Operator *(ByVal a As Matrix3d, ByVal b As Matrix3d) As Matrix3d
            Dim x = a.V, y = b.V
            Dim o(15) As Double
            For i = 0 To 3
                For j = 0 To 3
                    Dim s As Double = 0
                    For k = 0 To 3
                        s += x(i * 4 + k) * y(k * 4 + j)
                    Next
                    o(i * 4 + j) = s
                Next
            Next
            Return New Matrix3d(o)
        End Operator

        Public Shared Operator =(ByVal a As Matrix3d, ByVal b As Matrix3d) As Boolean
            ' All sixteen entries must match exactly here, unlike the host, whose matrix equality
            ' allows the global tolerance; a matrix built from the default value compares equal to
            ' Identity, because the stub reads its missing array as the identity.
            Return a.V.SequenceEqual(b.V)
        End Operator

        Public Shared Operator <>(ByVal a As Matrix3d, ByVal b As Matrix3d) As Boolean
            Return Not a = b
        End Operator

        ''' <summary>The uniform scale of the matrix (length of its transformed X axis).</summary>
        Friend ReadOnly Property ScaleX As Double
            Get
                Return ApplyVector(New Vector3d(1, 0, 0)).Length
            End Get
        End Property
    End Structure

    Public Class Line3d
        Public ReadOnly Property PointOnLine As Point3d
        Public ReadOnly Property Direction As Vector3d

        Public Sub New(ByVal point1 As Point3d, ByVal point2 As Point3d)
            PointOnLine = point1
            Direction = point1.GetVectorTo(point2)
        End Sub
    End Class

    Public Class Point3dCollection
        Inherits List(Of Point3d)
    End Class

    Public Class Point2dCollection
        Inherits List(Of Point2d)
    End Class

    ''' <summary>A 2D curve (a boundary edge): a line segment between two points.</summary>
    Public Class Curve2d
        Public Overridable ReadOnly Property StartPoint As Point2d
        Public Overridable ReadOnly Property EndPoint As Point2d

        Public Sub New(ByVal startPoint As Point2d, ByVal endPoint As Point2d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub
    End Class

    Public Class LineSegment2d
        Inherits Curve2d

        Public Sub New(ByVal startPoint As Point2d, ByVal endPoint As Point2d)
            MyBase.New(startPoint, endPoint)
        End Sub
    End Class

    Public Class Curve2dCollection
        Inherits List(Of Curve2d)
    End Class

End Namespace
