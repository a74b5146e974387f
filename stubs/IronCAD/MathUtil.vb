' Stand-in for IronCAD's matrix arithmetic (used by interop.ICApiIronCAD's Z... classes and the ICStandIn scene):
' 4x4 row-major matrices for row vectors (p' = p·M), translation in 12..14.
Imports interop.ICApiIronCAD

Namespace ICStandIn

    Public Module MathUtil

        Public Function Identity() As Double()
            Return New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
        End Function

        Public Function ToArray(ByVal mtx As Object) As Double()
            If mtx Is Nothing Then Return Identity()
            If TypeOf mtx Is ZMathMatrix Then Return CType(mtx, ZMathMatrix).m
            If TypeOf mtx Is Double() Then Return CType(mtx, Double())
            Dim d(15) As Double
            Dim i As Integer = 0
            For Each v As Object In CType(mtx.Data, System.Array)
                If i > 15 Then Exit For
                d(i) = CDbl(v) : i += 1
            Next
            Return d
        End Function

        Public Function Multiply(ByVal a As Double(), ByVal b As Double()) As Double()
            Dim r(15) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    Dim s As Double = 0
                    For k As Integer = 0 To 3
                        s += a(i * 4 + k) * b(k * 4 + j)
                    Next
                    r(i * 4 + j) = s
                Next
            Next
            Return r
        End Function

        Public Function Invert(ByVal a As Double()) As Double()
            Dim w(3, 7) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    w(i, j) = a(i * 4 + j)
                    w(i, j + 4) = If(i = j, 1.0, 0.0)
                Next
            Next
            For c As Integer = 0 To 3
                Dim p As Integer = c
                For r As Integer = c + 1 To 3
                    If Math.Abs(w(r, c)) > Math.Abs(w(p, c)) Then p = r
                Next
                If Math.Abs(w(p, c)) < 1.0E-300 Then Return Identity()
                If p <> c Then
                    For j As Integer = 0 To 7
                        Dim t As Double = w(c, j) : w(c, j) = w(p, j) : w(p, j) = t
                    Next
                End If
                Dim d As Double = w(c, c)
                For j As Integer = 0 To 7 : w(c, j) /= d : Next
                For r As Integer = 0 To 3
                    If r <> c Then
                        Dim f As Double = w(r, c)
                        If f <> 0 Then
                            For j As Integer = 0 To 7 : w(r, j) -= f * w(c, j) : Next
                        End If
                    End If
                Next
            Next
            Dim res(15) As Double
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    res(i * 4 + j) = w(i, j + 4)
                Next
            Next
            Return res
        End Function

        Public Function TransformPoint(ByVal m As Double(), ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double()
            Return New Double() {x * m(0) + y * m(4) + z * m(8) + m(12), x * m(1) + y * m(5) + z * m(9) + m(13), x * m(2) + y * m(6) + z * m(10) + m(14)}
        End Function

        Public Function TransformVector(ByVal m As Double(), ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double()
            Return New Double() {x * m(0) + y * m(4) + z * m(8), x * m(1) + y * m(5) + z * m(9), x * m(2) + y * m(6) + z * m(10)}
        End Function

        Public Function Translation(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double()
            Dim r As Double() = Identity()
            r(12) = x : r(13) = y : r(14) = z
            Return r
        End Function

        ''' <summary>Rotation by dAngle radians about the axis (ax, ay, az) through the origin, for row vectors.</summary>
        Public Function Rotation(ByVal ax As Double, ByVal ay As Double, ByVal az As Double, ByVal dAngle As Double) As Double()
            Dim l As Double = Math.Sqrt(ax * ax + ay * ay + az * az)
            If l < 1.0E-12 OrElse dAngle = 0 Then Return Identity()
            ax /= l : ay /= l : az /= l
            Dim c As Double = Math.Cos(dAngle), s As Double = Math.Sin(dAngle), t As Double = 1 - c
            ' Column-vector matrix R; the row-vector form is its transpose.
            Dim r00 = t * ax * ax + c, r01 = t * ax * ay - s * az, r02 = t * ax * az + s * ay
            Dim r10 = t * ax * ay + s * az, r11 = t * ay * ay + c, r12 = t * ay * az - s * ax
            Dim r20 = t * ax * az - s * ay, r21 = t * ay * az + s * ax, r22 = t * az * az + c
            Return New Double() {r00, r10, r20, 0, r01, r11, r21, 0, r02, r12, r22, 0, 0, 0, 0, 1}
        End Function

        ''' <summary>Rotation about an axis through a point (row vectors): T(-p)·R·T(p).</summary>
        Public Function RotationAbout(ByVal px As Double, ByVal py As Double, ByVal pz As Double, ByVal ax As Double, ByVal ay As Double, ByVal az As Double, ByVal dAngle As Double) As Double()
            Return Multiply(Multiply(Translation(-px, -py, -pz), Rotation(ax, ay, az, dAngle)), Translation(px, py, pz))
        End Function

        Public Function Determinant3(ByVal m As Double()) As Double
            Return m(0) * (m(5) * m(10) - m(6) * m(9)) - m(1) * (m(4) * m(10) - m(6) * m(8)) + m(2) * (m(4) * m(9) - m(5) * m(8))
        End Function

        ''' <summary>Rotation angle (radians, 0..π) and unit axis of the rotation part of a row-vector matrix.</summary>
        Public Function AxisAngle(ByVal m As Double(), ByRef axis As Double()) As Double
            ' Normalise the rows (drop scale) into the column-vector matrix R = transpose(M).
            Dim rr(2, 2) As Double
            For i As Integer = 0 To 2
                Dim l As Double = Math.Sqrt(m(i * 4) ^ 2 + m(i * 4 + 1) ^ 2 + m(i * 4 + 2) ^ 2)
                If l < 1.0E-12 Then l = 1
                For j As Integer = 0 To 2
                    rr(j, i) = m(i * 4 + j) / l
                Next
            Next
            Dim tr As Double = rr(0, 0) + rr(1, 1) + rr(2, 2)
            Dim cosA As Double = Math.Max(-1.0, Math.Min(1.0, (tr - 1) / 2))
            Dim ang As Double = Math.Acos(cosA)
            Dim x As Double = rr(2, 1) - rr(1, 2), y As Double = rr(0, 2) - rr(2, 0), z As Double = rr(1, 0) - rr(0, 1)
            Dim n As Double = Math.Sqrt(x * x + y * y + z * z)
            If ang < 0.000000001 Then
                axis = New Double() {0, 0, 1}
                Return 0
            End If
            If n < 0.000001 Then
                ' Angle near π: axis from the diagonal.
                x = Math.Sqrt(Math.Max(0, (rr(0, 0) + 1) / 2))
                y = Math.Sqrt(Math.Max(0, (rr(1, 1) + 1) / 2))
                z = Math.Sqrt(Math.Max(0, (rr(2, 2) + 1) / 2))
                If x >= y AndAlso x >= z Then
                    y = If(rr(0, 1) < 0, -y, y) : z = If(rr(0, 2) < 0, -z, z)
                ElseIf y >= z Then
                    x = If(rr(0, 1) < 0, -x, x) : z = If(rr(1, 2) < 0, -z, z)
                Else
                    x = If(rr(0, 2) < 0, -x, x) : y = If(rr(1, 2) < 0, -y, y)
                End If
                n = Math.Sqrt(x * x + y * y + z * z)
            End If
            axis = New Double() {x / n, y / n, z / n}
            Return ang
        End Function

        ''' <summary>Eye placement matrix: Rotation(axis, angle in degrees) then Translation, translation scaled by dScale.</summary>
        Public Function PlacementMatrix(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal rx As Double, ByVal ry As Double, ByVal rz As Double, ByVal dAngleDeg As Double, ByVal dScale As Double) As Double()
            Dim r As Double() = Rotation(rx, ry, rz, dAngleDeg * Math.PI / 180)
            r(12) = x * dScale : r(13) = y * dScale : r(14) = z * dScale
            Return r
        End Function

        ''' <summary>Splits a matrix into the Eye placement values (translation divided by dScale, angle in degrees).
        ''' A mirrored matrix (negative determinant) is split after flipping its local Y row; bMirror tells it.</summary>
        Public Sub SplitPlacement(ByVal mIn As Double(), ByVal dScale As Double, ByRef v As Double(), ByRef bMirror As Boolean)
            Dim m As Double() = CType(mIn.Clone(), Double())
            bMirror = Determinant3(m) < 0
            If bMirror Then
                For c As Integer = 0 To 2 : m(4 + c) = -m(4 + c) : Next
            End If
            Dim ax As Double() = Nothing
            Dim ang As Double = AxisAngle(m, ax)
            If dScale = 0 Then dScale = 1
            v = New Double() {m(12) / dScale, m(13) / dScale, m(14) / dScale, ax(0), ax(1), ax(2), ang * 180 / Math.PI}
            For i As Integer = 0 To 6
                If Math.Abs(v(i)) < 0.000000000001 Then v(i) = 0
            Next
        End Sub

        Public Function Cross(ByVal a As Double(), ByVal b As Double()) As Double()
            Return New Double() {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
        End Function

        Public Function Dot(ByVal a As Double(), ByVal b As Double()) As Double
            Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
        End Function

        Public Function Normalize(ByVal a As Double()) As Double()
            Dim l As Double = Math.Sqrt(Dot(a, a))
            If l < 1.0E-15 Then Return New Double() {0, 0, 0}
            Return New Double() {a(0) / l, a(1) / l, a(2) / l}
        End Function

        ''' <summary>A frame (row-vector matrix) with origin o, local Z along z and local X along x (made orthogonal).</summary>
        Public Function Frame(ByVal o As Double(), ByVal z As Double(), ByVal x As Double()) As Double()
            Dim zz As Double() = Normalize(z)
            If Dot(zz, zz) = 0 Then zz = New Double() {0, 0, 1}
            Dim xx As Double() = If(x Is Nothing, New Double() {0, 0, 0}, x)
            Dim d As Double = Dot(xx, zz)
            xx = Normalize(New Double() {xx(0) - d * zz(0), xx(1) - d * zz(1), xx(2) - d * zz(2)})
            If Dot(xx, xx) = 0 Then
                xx = If(Math.Abs(zz(0)) < 0.9, New Double() {1, 0, 0}, New Double() {0, 1, 0})
                d = Dot(xx, zz)
                xx = Normalize(New Double() {xx(0) - d * zz(0), xx(1) - d * zz(1), xx(2) - d * zz(2)})
            End If
            Dim yy As Double() = Cross(zz, xx)
            Return New Double() {xx(0), xx(1), xx(2), 0, yy(0), yy(1), yy(2), 0, zz(0), zz(1), zz(2), 0, o(0), o(1), o(2), 1}
        End Function

        ''' <summary>Reads three numbers from a point/vector object or an array.</summary>
        Public Function XYZ(ByVal o As Object) As Double()
            If o Is Nothing Then Return New Double() {0, 0, 0}
            If TypeOf o Is IZMathPoint Then
                Dim p As IZMathPoint = CType(o, IZMathPoint)
                Return New Double() {p.X, p.Y, p.Z}
            End If
            If TypeOf o Is IZMathVector Then
                Dim p As IZMathVector = CType(o, IZMathVector)
                Return New Double() {p.X, p.Y, p.Z}
            End If
            If TypeOf o Is System.Array Then
                Dim a As System.Array = CType(o, System.Array)
                Dim r(2) As Double
                For i As Integer = 0 To Math.Min(2, a.Length - 1)
                    r(i) = CDbl(a.GetValue(a.GetLowerBound(0) + i))
                Next
                Return r
            End If
            Return New Double() {CDbl(o.X), CDbl(o.Y), CDbl(o.Z)}
        End Function

    End Module

End Namespace
