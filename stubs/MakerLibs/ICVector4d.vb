' Stand-in for the maker's ICAOCommon library: ICVector4d, a point or direction in page units (angles in degrees).
Namespace ICAOCommon

    ''' <summary>
    ''' A point or a direction. Rotations are right-handed; angles are degrees.
    ''' </summary>
    Public Class ICVector4d

        ''' <summary>
        ''' How two directions lie. Each caller uses its own names: NoRelation = 0, same direction
        ''' = 1, opposite direction = 2.
        ''' </summary>
        Public Enum ICColinearStatus
            icCVSNoRelation = 0
            icCVSSame = 1
            icCVSOpposite = 2
            pts_same = 1
            pts_parallel = 2
            COLINEAR_SAME = 1
            icColinear = 1
            icParallel = 2
            icCLNRPall_TheVectorsAreCoincident = 1
            icCLNRPall_TheVectorAreOposite = 2
            ' Its twin test in IPROCut keeps the same hits under icColinear, so it means "same".
            icCLNRPall_TheVectorsAreParallel = 1
        End Enum

        ' Sine of the largest angle still taken as colinear: callers test directions they turned by angles read
        ' from a cosine rounded to 5 decimals (about 1E-5 off at 30 degrees).
        Private Const COLINEAR_TOL As Double = 0.0001

        Private m_dX As Double
        Private m_dY As Double
        Private m_dZ As Double

        Public Sub New()
        End Sub

        Public Property X() As Double
            Get
                Return m_dX
            End Get
            Set(ByVal value As Double)
                m_dX = value
            End Set
        End Property

        Public Property Y() As Double
            Get
                Return m_dY
            End Get
            Set(ByVal value As Double)
                m_dY = value
            End Set
        End Property

        Public Property Z() As Double
            Get
                Return m_dZ
            End Get
            Set(ByVal value As Double)
                m_dZ = value
            End Set
        End Property

        Public ReadOnly Property Length() As Double
            Get
                Return Math.Sqrt(m_dX * m_dX + m_dY * m_dY + m_dZ * m_dZ)
            End Get
        End Property

        Public Sub SetPosition(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double)
            m_dX = dX
            m_dY = dY
            m_dZ = dZ
        End Sub

        Public Sub GetPosition(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double)
            dX = m_dX
            dY = m_dY
            dZ = m_dZ
        End Sub

        ''' <summary>
        ''' Sets the vector to P2 - P1. The arguments interleave the two points.
        ''' </summary>
        Public Sub SetPositionFromPoints(ByVal dX1 As Double, ByVal dX2 As Double, ByVal dY1 As Double, ByVal dY2 As Double, ByVal dZ1 As Double, ByVal dZ2 As Double)
            SetPosition(dX2 - dX1, dY2 - dY1, dZ2 - dZ1)
        End Sub

        ''' <summary>
        ''' In place. A zero vector stays zero.
        ''' </summary>
        Public Sub Normalize()
            Dim dLen As Double = Length
            If dLen > 0 Then SetPosition(m_dX / dLen, m_dY / dLen, m_dZ / dLen)
        End Sub

        ''' <summary>
        ''' Copies v into this vector.
        ''' </summary>
        Public Sub Copy(ByVal v As ICVector4d)
            If v Is Nothing Then Exit Sub
            SetPosition(v.X, v.Y, v.Z)
        End Sub

        ''' <summary>
        ''' Moves this point dDist along cDir (taken as a unit direction). A zero direction leaves
        ''' the point where it is.
        ''' </summary>
        Public Sub MoveAlongVector(ByVal cDir As ICVector4d, ByVal dDist As Double)
            Dim dLen As Double = cDir.Length
            If dLen = 0 Then Exit Sub
            SetPosition(m_dX + cDir.X / dLen * dDist, m_dY + cDir.Y / dLen * dDist, m_dZ + cDir.Z / dLen * dDist)
        End Sub

        Public Sub AddVector(ByVal v As ICVector4d)
            SetPosition(m_dX + v.X, m_dY + v.Y, m_dZ + v.Z)
        End Sub

        Public Sub SubtractVector(ByVal v As ICVector4d)
            SetPosition(m_dX - v.X, m_dY - v.Y, m_dZ - v.Z)
        End Sub

        ''' <summary>
        ''' Turns this vector about an axis through the origin, right-handed, by dDeg degrees.
        ''' </summary>
        Public Sub RotateAboutArbitraryAxis(ByVal cAxis As ICVector4d, ByVal dDeg As Double)
            Dim cMtx As New ICMatrix4d
            cMtx.SetRotationAboutArbitraryAxis(cAxis, dDeg)
            Copy(cMtx.MultiplyByPoint(Me))
        End Sub

        Public Function Dot(ByVal v As ICVector4d) As Double
            Return m_dX * v.X + m_dY * v.Y + m_dZ * v.Z
        End Function

        ''' <summary>
        ''' Returns Me x v as a new vector.
        ''' </summary>
        Public Function Cross(ByVal v As ICVector4d) As ICVector4d
            Dim cRes As New ICVector4d
            cRes.SetPosition(m_dY * v.Z - m_dZ * v.Y, m_dZ * v.X - m_dX * v.Z, m_dX * v.Y - m_dY * v.X)
            Return cRes
        End Function

        ''' <summary>
        ''' Degrees, 0 to 180. 0 when either vector is zero.
        ''' </summary>
        Public Function AngleBetween(ByVal v As ICVector4d) As Double
            Dim dLen As Double = Length * v.Length
            If dLen = 0 Then Return 0
            Dim dCos As Double = Dot(v) / dLen
            If dCos > 1 Then dCos = 1
            If dCos < -1 Then dCos = -1
            Return Math.Acos(dCos) * 180.0 / Math.PI
        End Function

        ''' <summary>
        ''' Same (1) or opposite (2) when both lie on one line, otherwise NoRelation (0). A zero
        ''' vector has no relation.
        ''' </summary>
        Public Function GetColinearStatus(ByVal v As ICVector4d) As ICColinearStatus
            Dim dLen As Double = Length * v.Length
            If dLen = 0 Then Return ICColinearStatus.icCVSNoRelation
            If Cross(v).Length / dLen > COLINEAR_TOL Then Return ICColinearStatus.icCVSNoRelation
            If Dot(v) > 0 Then Return ICColinearStatus.icCVSSame
            Return ICColinearStatus.icCVSOpposite
        End Function

    End Class

End Namespace
