' Stand-in for Infragistics.Win (Infragistics): the Appearance settings object and the shared enums the dialogs set.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum Alpha
        [Default] = 0
        UseAlphaLevel = 1
        Opaque = 2
        Transparent = 3
    End Enum

    Public Enum HAlign
        [Default] = 0
        Left = 1
        Center = 2
        Right = 3
    End Enum

    Public Enum UIElementButtonStyle
        [Default] = 0
        Button = 1
        ButtonSoft = 2
        ButtonSoftFlat = 3
        FlatUIToolbarToggleButton = 4
        TransparentNonFlat = 5
    End Enum

    Public Enum EditCheckStyle
        [Default] = 0
        CheckBox = 1
        ToggleSwitch = 2
    End Enum

    Public Enum DropDownResizeHandleStyle
        [Default] = 0
        None = 1
        VerticalResize = 2
        DiagonalResize = 3
    End Enum

    Public Enum ToolTipImage
        [Default] = 0
        None = 1
        Info = 2
        Warning = 3
        [Error] = 4
    End Enum

    ''' <summary>
    ''' Look of a control or item. Image is an Image (or an image key String, which the stand-in does not draw).
    ''' The controls that use it redraw when a setting changes.
    ''' </summary>
    Public Class Appearance
        Private m_Image As Object
        Private m_BackColor As Color = Color.Empty
        Private m_BackColor2 As Color = Color.Empty
        Private m_ForeColor As Color = Color.Empty
        Private m_BackColorAlpha As Alpha = Alpha.Default
        Private m_ForegroundAlpha As Alpha = Alpha.Default
        Private m_ImageHAlign As HAlign = HAlign.Default

        Friend Event Changed As EventHandler

        Public Property Image As Object
            Get
                Return m_Image
            End Get
            Set(value As Object)
                m_Image = value
                OnChanged()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return m_BackColor
            End Get
            Set(value As Color)
                m_BackColor = value
                OnChanged()
            End Set
        End Property

        Public Property BackColor2 As Color
            Get
                Return m_BackColor2
            End Get
            Set(value As Color)
                m_BackColor2 = value
                OnChanged()
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return m_ForeColor
            End Get
            Set(value As Color)
                m_ForeColor = value
                OnChanged()
            End Set
        End Property

        Public Property BackColorAlpha As Alpha
            Get
                Return m_BackColorAlpha
            End Get
            Set(value As Alpha)
                m_BackColorAlpha = value
                OnChanged()
            End Set
        End Property

        Public Property ForegroundAlpha As Alpha
            Get
                Return m_ForegroundAlpha
            End Get
            Set(value As Alpha)
                m_ForegroundAlpha = value
                OnChanged()
            End Set
        End Property

        Public Property ImageHAlign As HAlign
            Get
                Return m_ImageHAlign
            End Get
            Set(value As HAlign)
                m_ImageHAlign = value
                OnChanged()
            End Set
        End Property

        ''' <summary>The image as a drawable Image, or Nothing (no image, or an image key).</summary>
        Friend ReadOnly Property ImageObject As Image
            Get
                Return TryCast(m_Image, Image)
            End Get
        End Property

        Private Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
