' Stand-in for the maker's ICAOCommon library: ICShape, ICPosition, ICSurfaceFinish and SceneUtils over IronCAD's Eye shapes (late-bound).
Namespace ICAOCommon

    ''' <summary>
    ''' The transforms of an Eye shape, read from its position and anchor components. Each
    ''' property returns a new matrix.
    ''' </summary>
    Public Class ICShape

        Private m_objShape As Object

        Public Sub New()
        End Sub

        Public Property Shape() As Object
            Get
                Return m_objShape
            End Get
            Set(ByVal value As Object)
                m_objShape = value
            End Set
        End Property

        ''' <summary>
        ''' Rotation then translation from the position component.
        ''' </summary>
        Public ReadOnly Property PositionTransform() As ICMatrix4d
            Get
                Return ComponentMatrix(m_objShape, triPosition)
            End Get
        End Property

        ''' <summary>
        ''' Rotation then translation from the anchor component, in the shape's local coordinates.
        ''' </summary>
        Public ReadOnly Property AnchorTransform() As ICMatrix4d
            Get
                Return ComponentMatrix(m_objShape, triAnchor)
            End Get
        End Property

        ''' <summary>
        ''' Local (size box) to parent: Inverse(Anchor)·Position.
        ''' </summary>
        Public ReadOnly Property SizeboxToParentTransform() As ICMatrix4d
            Get
                Dim cMtx As ICMatrix4d = AnchorTransform
                cMtx.Invert()
                cMtx.MultiplySelfByMatrix(PositionTransform)
                Return cMtx
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A position and rotation (axis and degrees) in page units.
    ''' </summary>
    Public Class ICPosition
        Public Property PosX As Double
        Public Property PosY As Double
        Public Property PosZ As Double
        Public Property RotX As Double
        Public Property RotY As Double
        Public Property RotZ As Double
        Public Property RotAngle As Double
    End Class

    ''' <summary>
    ''' The surface finish of an Eye shape.
    ''' </summary>
    Public Class ICSurfaceFinish

        Private m_objShape As Object

        Public Sub New()
        End Sub

        Public Property Shape() As Object
            Get
                Return m_objShape
            End Get
            Set(ByVal value As Object)
                m_objShape = value
            End Set
        End Property

        ''' <summary>
        ''' Gives the shape back its default look by removing its own finish components.
        ''' </summary>
        Public Sub AssignDefaults()
            If m_objShape Is Nothing Then Exit Sub
            Try
                Dim objType As Object = EyeEnumValue("EyeShapeComponentTypes", "triShapeFinish")
                If objType Is Nothing Then Exit Sub
                Dim objComps As Object = m_objShape.Components(objType)
                For i As Integer = CInt(objComps.Count) To 1 Step -1
                    objComps.Remove(objComps.Item(i))
                Next
            Catch ex As Exception
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Scene helpers over Eye shapes.
    ''' </summary>
    Public Class SceneUtils

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Removes the shape from the scene tree or from its part's history.
        ''' </summary>
        Public Sub DeleteShape(ByVal objShape As Object)
            If objShape Is Nothing Then Exit Sub
            objShape.Delete()
        End Sub

        ''' <summary>
        ''' The parent Eye shape (for a history feature, its part); Nothing at the root.
        ''' </summary>
        Public Function GetShapeParent(ByVal objShape As Object) As Object
            If objShape Is Nothing Then Return Nothing
            Return objShape.ParentShape
        End Function

        ''' <summary>
        ''' The shape's history component (its first triHistory component).
        ''' </summary>
        Public Function GetShapeHistory(ByVal objShape As Object) As Object
            If objShape Is Nothing Then Return Nothing
            Return objShape.Components(triHistory).Item(1)
        End Function

    End Class

End Namespace
