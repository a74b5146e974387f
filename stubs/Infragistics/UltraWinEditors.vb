' Stand-in for Infragistics.Win.UltraWinEditors (Infragistics): UltraCheckEditor, a Windows Forms CheckBox that shows
' Appearance.Image, or CheckedAppearance.Image while checked.
Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' Check box (Style ToggleSwitch: a toggle button). Checked and CheckedChanged are the CheckBox's own.
    ''' </summary>
    Public Class UltraCheckEditor
        Inherits CheckBox
        Implements ISupportInitialize

        Private m_Appearance As Appearance
        Private m_CheckedAppearance As Appearance
        Private m_ButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private m_Style As EditCheckStyle = EditCheckStyle.Default
        Private m_UseFlatMode As DefaultableBoolean = DefaultableBoolean.Default

        Public Sub New()
            MyBase.New()
            Appearance = New Appearance()
            CheckedAppearance = New Appearance()
        End Sub

        Public Shadows Property Appearance As Appearance
            Get
                Return m_Appearance
            End Get
            Set(value As Appearance)
                If m_Appearance IsNot Nothing Then RemoveHandler m_Appearance.Changed, AddressOf Appearance_Changed
                m_Appearance = If(value, New Appearance())
                AddHandler m_Appearance.Changed, AddressOf Appearance_Changed
                SyncLook()
            End Set
        End Property

        Public Property CheckedAppearance As Appearance
            Get
                Return m_CheckedAppearance
            End Get
            Set(value As Appearance)
                If m_CheckedAppearance IsNot Nothing Then RemoveHandler m_CheckedAppearance.Changed, AddressOf Appearance_Changed
                m_CheckedAppearance = If(value, New Appearance())
                AddHandler m_CheckedAppearance.Changed, AddressOf Appearance_Changed
                SyncLook()
            End Set
        End Property

        Public Property ButtonStyle As UIElementButtonStyle
            Get
                Return m_ButtonStyle
            End Get
            Set(value As UIElementButtonStyle)
                ' ButtonStyle is only stored and changes nothing on screen in this stub, unlike
                ' Infragistics, where it sets how the check editor's button is drawn.
                m_ButtonStyle = value
            End Set
        End Property

        Public Property Style As EditCheckStyle
            Get
                Return m_Style
            End Get
            Set(value As EditCheckStyle)
                m_Style = value
                MyBase.Appearance = If(value = EditCheckStyle.ToggleSwitch, System.Windows.Forms.Appearance.Button, System.Windows.Forms.Appearance.Normal)
            End Set
        End Property

        Public Property UseFlatMode As DefaultableBoolean
            Get
                Return m_UseFlatMode
            End Get
            Set(value As DefaultableBoolean)
                m_UseFlatMode = value
                Me.FlatStyle = If(value = DefaultableBoolean.True, FlatStyle.Flat, FlatStyle.Standard)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            SyncLook()
        End Sub

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            SyncLook()
            MyBase.OnCheckedChanged(e)
        End Sub

        Private Sub Appearance_Changed(sender As Object, e As EventArgs)
            SyncLook()
        End Sub

        ''' <summary>
        ''' Only the image and its horizontal alignment are applied here; unlike Infragistics, the
        ''' other Appearance settings, such as colors and fonts, do not reach the control.
        ''' </summary>
        Private Sub SyncLook()
            If m_Appearance Is Nothing OrElse m_CheckedAppearance Is Nothing Then Return
            Dim app As Appearance = m_Appearance
            If Me.Checked AndAlso m_CheckedAppearance.ImageObject IsNot Nothing Then app = m_CheckedAppearance
            MyBase.Image = app.ImageObject
            Select Case app.ImageHAlign
                Case HAlign.Center
                    Me.ImageAlign = ContentAlignment.MiddleCenter
                Case HAlign.Right
                    Me.ImageAlign = ContentAlignment.MiddleRight
                Case HAlign.Left
                    Me.ImageAlign = ContentAlignment.MiddleLeft
            End Select
        End Sub
    End Class

End Namespace
