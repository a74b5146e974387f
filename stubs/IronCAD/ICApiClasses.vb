' Stand-in for IronCAD's ICApi interop (interop.ICApiIronCAD): the Z... classes (math matrix, point, vector, array,
' surface finish, ray-test context). Real arithmetic: 16 doubles row-major, row vectors (p' = p·M), translation in
' 12..14, A.MultiplyBy(B) makes A := A·B.
Namespace interop.ICApiIronCAD

    Public Class ZMathMatrix
        Implements IZMathMatrix

        Friend m As Double()

        Public Sub New()
            m = ICStandIn.MathUtil.Identity()
        End Sub

        Friend Sub New(ByVal d As Double())
            m = CType(d.Clone(), Double())
        End Sub

        Public Function Copy() As ZMathMatrix Implements IZMathMatrix.Copy
            Return New ZMathMatrix(m)
        End Function

        Public Sub Invert() Implements IZMathMatrix.Invert
            m = ICStandIn.MathUtil.Invert(m)
        End Sub

        Public Sub MultiplyBy(ByVal other As IZMathMatrix) Implements IZMathMatrix.MultiplyBy
            m = ICStandIn.MathUtil.Multiply(m, ICStandIn.MathUtil.ToArray(other))
        End Sub

        ''' <summary>Mirrors the local Z axis (pre-multiplies by diag(1,1,-1,1)).</summary>
        Public Sub MirrorAboutXYPlane() Implements IZMathMatrix.MirrorAboutXYPlane
            For c As Integer = 0 To 3 : m(8 + c) = -m(8 + c) : Next
        End Sub

        ''' <summary>Mirrors the local Y axis (pre-multiplies by diag(1,-1,1,1)).</summary>
        Public Sub MirrorAboutZXPlane() Implements IZMathMatrix.MirrorAboutZXPlane
            For c As Integer = 0 To 3 : m(4 + c) = -m(4 + c) : Next
        End Sub

        Public Sub SetTranslation(ByVal x As Double, ByVal y As Double, ByVal z As Double) Implements IZMathMatrix.SetTranslation
            m(12) = x : m(13) = y : m(14) = z
        End Sub

        Public Sub GetTranslation(ByRef x As Double, ByRef y As Double, ByRef z As Double) Implements IZMathMatrix.GetTranslation
            x = m(12) : y = m(13) : z = m(14)
        End Sub

        ''' <summary>Angle in radians; the axis vector is filled in place.</summary>
        Public Sub GetRotationAngleAxis(ByRef dAngle As Double, ByVal axis As IZMathVector) Implements IZMathMatrix.GetRotationAngleAxis
            Dim ax As Double() = Nothing
            dAngle = ICStandIn.MathUtil.AxisAngle(m, ax)
            If axis IsNot Nothing Then
                axis.X = ax(0) : axis.Y = ax(1) : axis.Z = ax(2)
            End If
        End Sub

        Public Function IsEqual(ByVal other As IZMathMatrix, ByVal dTol As Double) As Boolean Implements IZMathMatrix.IsEqual
            Dim o As Double() = ICStandIn.MathUtil.ToArray(other)
            For i As Integer = 0 To 15
                If Math.Abs(o(i) - m(i)) > dTol Then Return False
            Next
            Return True
        End Function

        Public Property Data As Object Implements IZMathMatrix.Data
            Get
                Return m.Clone()
            End Get
            Set(ByVal value As Object)
                Dim d(15) As Double
                Dim i As Integer = 0
                For Each v As Object In CType(value, System.Array)
                    If i > 15 Then Exit For
                    d(i) = CDbl(v) : i += 1
                Next
                m = d
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return String.Join(" ", m.Select(Function(v) v.ToString("0.######", Globalization.CultureInfo.InvariantCulture)))
        End Function
    End Class

    Public Class ZMathPoint
        Implements IZMathPoint

        Public Sub New()
        End Sub

        Friend Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Property X As Double Implements IZMathPoint.X
        Public Property Y As Double Implements IZMathPoint.Y
        Public Property Z As Double Implements IZMathPoint.Z

        Public Sub TransformBy(ByVal mtx As IZMathMatrix) Implements IZMathPoint.TransformBy
            Dim p As Double() = ICStandIn.MathUtil.TransformPoint(ICStandIn.MathUtil.ToArray(mtx), Me.X, Me.Y, Me.Z)
            Me.X = p(0) : Me.Y = p(1) : Me.Z = p(2)
        End Sub

        Public Function Copy() As ZMathPoint Implements IZMathPoint.Copy
            Return New ZMathPoint(Me.X, Me.Y, Me.Z)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.######}, {1:0.######}, {2:0.######})", Me.X, Me.Y, Me.Z)
        End Function
    End Class

    Public Class ZMathVector
        Implements IZMathVector

        Public Sub New()
        End Sub

        Friend Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Property X As Double Implements IZMathVector.X
        Public Property Y As Double Implements IZMathVector.Y
        Public Property Z As Double Implements IZMathVector.Z

        ''' <summary>Rotates (and scales) the vector; the translation part is ignored.</summary>
        Public Sub TransformBy(ByVal mtx As IZMathMatrix) Implements IZMathVector.TransformBy
            Dim v As Double() = ICStandIn.MathUtil.TransformVector(ICStandIn.MathUtil.ToArray(mtx), Me.X, Me.Y, Me.Z)
            Me.X = v(0) : Me.Y = v(1) : Me.Z = v(2)
        End Sub

        Public Function Copy() As ZMathVector Implements IZMathVector.Copy
            Return New ZMathVector(Me.X, Me.Y, Me.Z)
        End Function

        Public ReadOnly Property Length As Double Implements IZMathVector.Length
            Get
                Return Math.Sqrt(Me.X * Me.X + Me.Y * Me.Y + Me.Z * Me.Z)
            End Get
        End Property

        Public Function Dot(ByVal v As IZMathVector) As Double Implements IZMathVector.Dot
            Return Me.X * v.X + Me.Y * v.Y + Me.Z * v.Z
        End Function

        Public Function Cross(ByVal v As IZMathVector) As ZMathVector Implements IZMathVector.Cross
            Return New ZMathVector(Me.Y * v.Z - Me.Z * v.Y, Me.Z * v.X - Me.X * v.Z, Me.X * v.Y - Me.Y * v.X)
        End Function

        ''' <summary>Makes the vector unit length; a zero vector stays zero.</summary>
        Public Sub NormalizeSelf() Implements IZMathVector.NormalizeSelf
            Dim l As Double = Length
            If l > 0 Then Me.X /= l : Me.Y /= l : Me.Z /= l
        End Sub

        Public Sub SetPosition(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        ''' <summary>Sets the vector to P2 − P1; note the interleaved argument order.</summary>
        Public Sub SetPositionFromPoints(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double, ByVal z1 As Double, ByVal z2 As Double)
            Me.X = x2 - x1 : Me.Y = y2 - y1 : Me.Z = z2 - z1
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "<{0:0.######}, {1:0.######}, {2:0.######}>", Me.X, Me.Y, Me.Z)
        End Function
    End Class

    ''' <summary>0-based array of objects (IZArray); Count and Get never throw.</summary>
    Public Class ZArray
        Implements IZArray

        Friend Items As New List(Of Object)

        Public Sub New()
        End Sub

        Public Sub AddElement(ByVal obj As Object)
            Items.Add(obj)
        End Sub

        Public Sub Count(ByRef lCount As Long) Implements IZArray.Count
            lCount = Items.Count
        End Sub

        Public Sub [Get](ByVal index As Integer, ByRef obj As Object) Implements IZArray.Get
            If index >= 0 AndAlso index < Items.Count Then obj = Items(index) Else obj = Nothing
        End Sub
    End Class

    ''' <summary>A part's surface finish; also the Eye shape-finish component's SurfaceFinish (SurfaceColor).</summary>
    Public Class ZSurfaceFinish
        Implements IZSurfaceFinish

        Private m_iColor As Integer = RGB(192, 192, 192)
        Private m_dTransparency As Double = 0
        Private m_strTexture As String = ""

        Public Sub New()
        End Sub

        Public Property Color As Integer Implements IZSurfaceFinish.Color
            Get
                Return m_iColor
            End Get
            Set(ByVal value As Integer)
                m_iColor = value
            End Set
        End Property

        Public Property SurfaceColor As Integer
            Get
                Return m_iColor
            End Get
            Set(ByVal value As Integer)
                m_iColor = value
            End Set
        End Property

        Public Property Transparency As Double Implements IZSurfaceFinish.Transparency
            Get
                Return m_dTransparency
            End Get
            Set(ByVal value As Double)
                m_dTransparency = value
            End Set
        End Property

        Public ReadOnly Property Texture As String
            Get
                Return m_strTexture
            End Get
        End Property

        Public Sub CreateTexture(ByVal strPath As String)
            m_strTexture = strPath
        End Sub

        Public Sub RemoveTexture()
            m_strTexture = ""
        End Sub
    End Class

    ''' <summary>Ray-test request: a point and direction in global metres.</summary>
    Public Class ZRayTestContext
        Public Property RayPoint As IZMathPoint
        Public Property RayDirection As IZMathVector
        Public Property MaxHitNumber As Integer = 100
        Public Property RayRadius As Double = 0.000001
        Public Property RayTestRequestTypes As Integer
        Public Property SortResults As Boolean = True
    End Class

End Namespace
