' Stand-in for the maker's ICAOCommon library: ICMatrix4d, a 4x4 transform in page units and degrees.
Namespace ICAOCommon

    ''' <summary>
    ''' Row-major 4x4 matrix for row vectors (p' = p·M), translation in row 3. A.MultiplySelfByMatrix(B)
    ''' gives A·B: apply A, then B. New() gives the identity.
    ''' </summary>
    Public Class ICMatrix4d

        Private m_dM(3, 3) As Double

        Public Sub New()
            SetIdentity()
        End Sub

        Public Property Value(ByVal iRow As Integer, ByVal iCol As Integer) As Double
            Get
                Return m_dM(iRow, iCol)
            End Get
            Set(ByVal value As Double)
                m_dM(iRow, iCol) = value
            End Set
        End Property

        Private Sub SetIdentity()
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    m_dM(r, c) = If(r = c, 1.0, 0.0)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Copies a Double(3, 3) into the matrix.
        ''' </summary>
        Public Sub SetMatrix(ByVal dMtx(,) As Double)
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    m_dM(r, c) = dMtx(r, c)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Sets only the translation (row 3). The flag changes nothing.
        ''' </summary>
        Public Sub SetTranslation(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, Optional ByVal bFlag As Boolean = False)
            m_dM(3, 0) = dX
            m_dM(3, 1) = dY
            m_dM(3, 2) = dZ
        End Sub

        Public Sub GetTranslation(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double)
            dX = m_dM(3, 0)
            dY = m_dM(3, 1)
            dZ = m_dM(3, 2)
        End Sub

        ''' <summary>
        ''' Turns about axis 1 (X), 2 (Y) or 3 (Z) by dDeg degrees; see SetRotationAboutArbitraryAxis.
        ''' </summary>
        Public Sub SetRotation(ByVal iAxis As Integer, ByVal dDeg As Double, Optional ByVal bFlag As Boolean = False)
            Dim cAxis As New ICVector4d
            Select Case iAxis
                Case 1
                    cAxis.SetPosition(1, 0, 0)
                Case 2
                    cAxis.SetPosition(0, 1, 0)
                Case Else
                    cAxis.SetPosition(0, 0, 1)
            End Select
            SetRotationAboutArbitraryAxis(cAxis, dDeg, bFlag)
        End Sub

        ''' <summary>
        ''' Composes a right-handed rotation of dDeg degrees about cAxis after the matrix's own
        ''' rotation (rotation part := rotation part · R). The translation is kept, so calls in
        ''' sequence add up in their order; with the flag it turns too (the whole matrix := matrix · R).
        ''' A zero axis changes nothing.
        ''' </summary>
        Public Sub SetRotationAboutArbitraryAxis(ByVal cAxis As ICVector4d, ByVal dDeg As Double, Optional ByVal bFlag As Boolean = False)
            Dim dR(,) As Double = RotationPart(cAxis, dDeg)
            If dR Is Nothing Then Exit Sub
            Dim iLast As Integer = If(bFlag, 3, 2)
            Dim dRes(iLast, 2) As Double
            For r As Integer = 0 To iLast
                For c As Integer = 0 To 2
                    dRes(r, c) = m_dM(r, 0) * dR(0, c) + m_dM(r, 1) * dR(1, c) + m_dM(r, 2) * dR(2, c)
                Next
            Next
            For r As Integer = 0 To iLast
                For c As Integer = 0 To 2
                    m_dM(r, c) = dRes(r, c)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Sets the matrix that carries point cP0 onto cP1 and turns direction cV0 onto cV1 by the
        ''' shortest rotation. A zero direction gives no rotation.
        ''' </summary>
        Public Sub SetRotationFromPtAndVecToPtAndVec(ByVal cP0 As ICVector4d, ByVal cV0 As ICVector4d, ByVal cP1 As ICVector4d, ByVal cV1 As ICVector4d)
            SetIdentity()
            Dim cA As New ICVector4d, cB As New ICVector4d
            cA.Copy(cV0) : cA.Normalize()
            cB.Copy(cV1) : cB.Normalize()
            If cA.Length > 0 AndAlso cB.Length > 0 Then
                Dim cAxis As ICVector4d = cA.Cross(cB)
                Dim dAngle As Double = cA.AngleBetween(cB)
                If cAxis.Length < 0.000000001 AndAlso cA.Dot(cB) < 0 Then
                    ' Opposite directions: half a turn about any axis square to cA.
                    Dim cHelp As New ICVector4d
                    If Math.Abs(cA.X) < 0.9 Then cHelp.SetPosition(1, 0, 0) Else cHelp.SetPosition(0, 1, 0)
                    cAxis = cA.Cross(cHelp)
                    dAngle = 180
                End If
                If cAxis.Length >= 0.000000001 Then SetRotationAboutArbitraryAxis(cAxis, dAngle)
            End If
            ' p0·M = p1: the translation is p1 - p0·R.
            Dim cP0Rot As ICVector4d = MultiplyByPoint(cP0)
            SetTranslation(cP1.X - cP0Rot.X, cP1.Y - cP0Rot.Y, cP1.Z - cP0Rot.Z)
        End Sub

        ''' <summary>
        ''' Axis and angle (degrees, 0 to 180) of the rotation part. No rotation gives the Z axis
        ''' and 0. A Nothing vector is replaced by a new one.
        ''' </summary>
        Public Sub GetVectorAxisAndAngle(ByRef cAxis As ICVector4d, ByRef dDeg As Double)
            Dim dX, dY, dZ As Double
            GetAxisAndAngle(dX, dY, dZ, dDeg)
            If cAxis Is Nothing Then cAxis = New ICVector4d
            cAxis.SetPosition(dX, dY, dZ)
        End Sub

        Public Sub GetAxisAndAngle(ByRef dAxisX As Double, ByRef dAxisY As Double, ByRef dAxisZ As Double, ByRef dDeg As Double)
            ' m_dM holds the transpose of the column-vector rotation Rc: Rc(i, j) = m_dM(j, i).
            Dim dCos As Double = (m_dM(0, 0) + m_dM(1, 1) + m_dM(2, 2) - 1) / 2
            If dCos > 1 Then dCos = 1
            If dCos < -1 Then dCos = -1
            Dim dAng As Double = Math.Acos(dCos)
            Dim dX As Double = m_dM(1, 2) - m_dM(2, 1)
            Dim dY As Double = m_dM(2, 0) - m_dM(0, 2)
            Dim dZ As Double = m_dM(0, 1) - m_dM(1, 0)
            Dim dLen As Double = Math.Sqrt(dX * dX + dY * dY + dZ * dZ)
            If dAng < 0.000000001 Then
                dAxisX = 0 : dAxisY = 0 : dAxisZ = 1 : dDeg = 0
                Exit Sub
            End If
            If dLen < 0.000001 Then
                ' Near half a turn: the axis comes from the symmetric part, u·uT = (Rc + I) / 2.
                dX = Math.Sqrt(Math.Max(0, (m_dM(0, 0) + 1) / 2))
                dY = Math.Sqrt(Math.Max(0, (m_dM(1, 1) + 1) / 2))
                dZ = Math.Sqrt(Math.Max(0, (m_dM(2, 2) + 1) / 2))
                If dX >= dY AndAlso dX >= dZ Then
                    If m_dM(0, 1) < 0 Then dY = -dY
                    If m_dM(0, 2) < 0 Then dZ = -dZ
                ElseIf dY >= dZ Then
                    If m_dM(0, 1) < 0 Then dX = -dX
                    If m_dM(1, 2) < 0 Then dZ = -dZ
                Else
                    If m_dM(0, 2) < 0 Then dX = -dX
                    If m_dM(1, 2) < 0 Then dY = -dY
                End If
                dLen = Math.Sqrt(dX * dX + dY * dY + dZ * dZ)
            End If
            dAxisX = dX / dLen
            dAxisY = dY / dLen
            dAxisZ = dZ / dLen
            dDeg = dAng * 180.0 / Math.PI
        End Sub

        ''' <summary>
        ''' Me := Me·m.
        ''' </summary>
        Public Sub MultiplySelfByMatrix(ByVal m As ICMatrix4d)
            Dim cRes As ICMatrix4d = MultiplyByMatrix(m)
            Copy(cRes)
        End Sub

        ''' <summary>
        ''' Returns Me·m as a new matrix.
        ''' </summary>
        Public Function MultiplyByMatrix(ByVal m As ICMatrix4d) As ICMatrix4d
            Dim cRes As New ICMatrix4d
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    Dim dSum As Double = 0
                    For k As Integer = 0 To 3
                        dSum += m_dM(r, k) * m.Value(k, c)
                    Next
                    cRes.Value(r, c) = dSum
                Next
            Next
            Return cRes
        End Function

        ''' <summary>
        ''' Returns p·M as a new point; p is unchanged.
        ''' </summary>
        Public Function MultiplyByPoint(ByVal p As ICVector4d) As ICVector4d
            Dim cRes As New ICVector4d
            cRes.SetPosition(p.X * m_dM(0, 0) + p.Y * m_dM(1, 0) + p.Z * m_dM(2, 0) + m_dM(3, 0),
                             p.X * m_dM(0, 1) + p.Y * m_dM(1, 1) + p.Z * m_dM(2, 1) + m_dM(3, 1),
                             p.X * m_dM(0, 2) + p.Y * m_dM(1, 2) + p.Z * m_dM(2, 2) + m_dM(3, 2))
            Return cRes
        End Function

        ''' <summary>
        ''' In place. A singular matrix is left as it is.
        ''' </summary>
        Public Sub Invert()
            Dim dA(3, 7) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    dA(r, c) = m_dM(r, c)
                    dA(r, c + 4) = If(r = c, 1.0, 0.0)
                Next
            Next
            For c As Integer = 0 To 3
                Dim iPivot As Integer = c
                For r As Integer = c + 1 To 3
                    If Math.Abs(dA(r, c)) > Math.Abs(dA(iPivot, c)) Then iPivot = r
                Next
                If Math.Abs(dA(iPivot, c)) < 1.0E-15 Then Exit Sub
                If iPivot <> c Then
                    For k As Integer = 0 To 7
                        Dim dTmp As Double = dA(c, k) : dA(c, k) = dA(iPivot, k) : dA(iPivot, k) = dTmp
                    Next
                End If
                Dim dDiv As Double = dA(c, c)
                For k As Integer = 0 To 7
                    dA(c, k) /= dDiv
                Next
                For r As Integer = 0 To 3
                    If r <> c AndAlso dA(r, c) <> 0 Then
                        Dim dF As Double = dA(r, c)
                        For k As Integer = 0 To 7
                            dA(r, k) -= dF * dA(c, k)
                        Next
                    End If
                Next
            Next
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    m_dM(r, c) = dA(r, c + 4)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Copies m into this matrix.
        ''' </summary>
        Public Sub Copy(ByVal m As ICMatrix4d)
            If m Is Nothing Then Exit Sub
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    m_dM(r, c) = m.Value(r, c)
                Next
            Next
        End Sub

        ''' <summary>
        ''' The 3x3 row-vector rotation of dDeg degrees about cAxis (right-handed), or Nothing for
        ''' a zero axis.
        ''' </summary>
        Private Shared Function RotationPart(ByVal cAxis As ICVector4d, ByVal dDeg As Double) As Double(,)
            If cAxis Is Nothing Then Return Nothing
            Dim dLen As Double = cAxis.Length
            If dLen = 0 Then Return Nothing
            Dim x As Double = cAxis.X / dLen, y As Double = cAxis.Y / dLen, z As Double = cAxis.Z / dLen
            Dim dRad As Double = dDeg * Math.PI / 180.0
            Dim c As Double = Math.Cos(dRad), s As Double = Math.Sin(dRad), t As Double = 1 - c
            ' Column-vector Rc = c·I + s·[u]x + t·u·uT, stored transposed for row vectors.
            Dim dR(2, 2) As Double
            dR(0, 0) = c + x * x * t : dR(1, 0) = x * y * t - z * s : dR(2, 0) = x * z * t + y * s
            dR(0, 1) = y * x * t + z * s : dR(1, 1) = c + y * y * t : dR(2, 1) = y * z * t - x * s
            dR(0, 2) = z * x * t - y * s : dR(1, 2) = z * y * t + x * s : dR(2, 2) = c + z * z * t
            Return dR
        End Function

    End Class

End Namespace
