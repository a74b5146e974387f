' Stand-in for Infragistics.Win.Misc (Infragistics): UltraDropDownButton and UltraPopupControlContainer on Windows Forms
' (a Button that shows a control in a ToolStripDropDown).
Namespace Infragistics.Win.Misc

    Public Enum SplitButtonDisplayStyle
        Button = 0
        DropDownButtonOnly = 1
    End Enum

    ''' <summary>
    ''' Holds a control (PopupControl) that is hidden on its form and shown in a drop-down under a button.
    ''' With a resize handle style other than None, dragging the bottom strip resizes the control and then
    ''' raises AfterDropDownResize.
    ''' </summary>
    Public Class UltraPopupControlContainer
        Inherits Component

        Private Const GRIP As Integer = 8

        Private m_PopupControl As Control
        Private m_ResizeStyle As DropDownResizeHandleStyle = DropDownResizeHandleStyle.Default
        Private m_Drop As ToolStripDropDown
        Private m_Host As ToolStripControlHost
        Private m_Panel As ContainerControl
        Private m_bHosting As Boolean
        Private m_OrigParent As Control
        Private m_Owner As Control
        Private m_OrigLocation As Point
        Private m_bResizing As Boolean
        Private m_ResizeStart As Point
        Private m_SizeStart As Size

        Public Event AfterDropDownResize As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        ''' <summary>The control shown in the drop-down; outside the drop-down it is kept hidden.</summary>
        Public Property PopupControl As Control
            Get
                Return m_PopupControl
            End Get
            Set(value As Control)
                If m_PopupControl Is value Then Return
                Close()
                m_Host = Nothing
                If m_PopupControl IsNot Nothing Then RemoveHandler m_PopupControl.ParentChanged, AddressOf PopupControl_ParentChanged
                m_PopupControl = value
                If m_PopupControl IsNot Nothing Then
                    AddHandler m_PopupControl.ParentChanged, AddressOf PopupControl_ParentChanged
                    m_PopupControl.Visible = False
                End If
            End Set
        End Property

        Public Property DropDownResizeHandleStyle As DropDownResizeHandleStyle
            Get
                Return m_ResizeStyle
            End Get
            Set(value As DropDownResizeHandleStyle)
                m_ResizeStyle = value
            End Set
        End Property

        ''' <summary>True while the drop-down is shown.</summary>
        Public ReadOnly Property IsDisplayed As Boolean
            Get
                Return m_Drop IsNot Nothing AndAlso m_Drop.Visible
            End Get
        End Property

        Private ReadOnly Property CanResize As Boolean
            Get
                Return m_ResizeStyle = DropDownResizeHandleStyle.DiagonalResize OrElse m_ResizeStyle = DropDownResizeHandleStyle.VerticalResize
            End Get
        End Property

        ''' <summary>Shows the popup control under owner (does nothing when it is already shown).</summary>
        Public Sub Show(owner As Control)
            If m_PopupControl Is Nothing OrElse IsDisplayed Then Return
            If m_Drop Is Nothing Then
                m_Drop = New PopupDropDown()
                m_Drop.AutoSize = True
                AddHandler m_Drop.Closed, AddressOf Drop_Closed
                AddHandler m_Drop.MouseDown, AddressOf Drop_MouseDown
                AddHandler m_Drop.MouseMove, AddressOf Drop_MouseMove
                AddHandler m_Drop.MouseUp, AddressOf Drop_MouseUp
                AddHandler m_Drop.Paint, AddressOf Drop_Paint
            End If
            m_Drop.Padding = New Padding(1, 1, 1, If(CanResize, GRIP, 1))
            Dim sz As Size = m_PopupControl.Size
            m_bHosting = True
            m_Owner = owner
            If m_PopupControl.Parent IsNot m_Panel Then
                m_OrigParent = m_PopupControl.Parent
                m_OrigLocation = m_PopupControl.Location
            End If
            If m_Host Is Nothing Then
                ' The control sits in a container control, as on a form, so that its boxes validate when the focus leaves them.
                m_Panel = New ContainerControl()
                m_Host = New ToolStripControlHost(m_Panel)
                m_Host.AutoSize = False
                m_Host.Margin = Padding.Empty
                m_Host.Padding = Padding.Empty
                GC.SuppressFinalize(m_Host) ' the host never disposes the popup control; the form does
            End If
            If Not m_Drop.Items.Contains(m_Host) Then m_Drop.Items.Add(m_Host)
            m_Panel.Controls.Add(m_PopupControl)
            m_PopupControl.Location = Point.Empty
            m_Host.Size = sz
            m_PopupControl.Size = sz
            m_PopupControl.Visible = True
            If owner IsNot Nothing Then
                m_Drop.Show(owner, New Point(0, owner.Height))
            Else
                m_Drop.Show(Cursor.Position)
            End If
        End Sub

        ''' <summary>Closes the drop-down and puts the popup control back, hidden, where it was.</summary>
        Public Sub Close()
            If m_Drop IsNot Nothing AndAlso m_Drop.Visible Then m_Drop.Close()
        End Sub

        Private Sub Drop_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs)
            m_bResizing = False
            If m_Host Is Nothing Then Return
            Dim c As Control = m_PopupControl
            Dim sz As Size = c.Size
            Dim bFocus As Boolean = c.ContainsFocus
            ' Closing takes the focus from the popup's box: its boxes validate, as on a form.
            m_Panel.ValidateChildren()
            m_Drop.Items.Remove(m_Host)
            m_bHosting = False
            If m_OrigParent IsNot Nothing AndAlso Not m_OrigParent.IsDisposed Then
                m_OrigParent.Controls.Add(c)
                c.Location = m_OrigLocation
            ElseIf c.Parent IsNot Nothing Then
                c.Parent.Controls.Remove(c)
            End If
            c.Size = sz
            c.Visible = False
            ' The focus goes back to the control that opened the drop-down, so that no hidden box takes keys.
            If bFocus AndAlso m_Owner IsNot Nothing Then m_Owner.Focus()
        End Sub

        Private Sub PopupControl_ParentChanged(sender As Object, e As EventArgs)
            If Not m_bHosting AndAlso m_PopupControl IsNot Nothing Then m_PopupControl.Visible = False
        End Sub

        Private Function InGrip(p As Point) As Boolean
            Return CanResize AndAlso p.Y >= m_Drop.Height - GRIP
        End Function

        Private Sub Drop_MouseDown(sender As Object, e As MouseEventArgs)
            If e.Button = MouseButtons.Left AndAlso m_Host IsNot Nothing AndAlso InGrip(e.Location) Then
                m_bResizing = True
                m_ResizeStart = e.Location
                m_SizeStart = m_PopupControl.Size
                m_Drop.Capture = True
            End If
        End Sub

        Private Sub Drop_MouseMove(sender As Object, e As MouseEventArgs)
            If m_bResizing Then
                Dim p As Point = e.Location
                Dim w As Integer = m_SizeStart.Width
                If m_ResizeStyle = DropDownResizeHandleStyle.DiagonalResize Then w = Math.Max(40, m_SizeStart.Width + p.X - m_ResizeStart.X)
                Dim h As Integer = Math.Max(30, m_SizeStart.Height + p.Y - m_ResizeStart.Y)
                m_Host.Size = New Size(w, h)
                m_PopupControl.Size = New Size(w, h)
            ElseIf m_Drop IsNot Nothing Then
                If InGrip(e.Location) Then
                    m_Drop.Cursor = If(m_ResizeStyle = DropDownResizeHandleStyle.DiagonalResize, Cursors.SizeNWSE, Cursors.SizeNS)
                Else
                    m_Drop.Cursor = Cursors.Default
                End If
            End If
        End Sub

        Private Sub Drop_MouseUp(sender As Object, e As MouseEventArgs)
            If Not m_bResizing Then Return
            m_bResizing = False
            m_Drop.Capture = False
            If m_PopupControl.Size <> m_SizeStart Then RaiseEvent AfterDropDownResize(Me, EventArgs.Empty)
        End Sub

        Private Sub Drop_Paint(sender As Object, e As PaintEventArgs)
            If CanResize Then ControlPaint.DrawSizeGrip(e.Graphics, m_Drop.BackColor, m_Drop.Width - GRIP - 2, m_Drop.Height - GRIP, GRIP, GRIP)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso m_Drop IsNot Nothing Then
                Close()
                m_Drop.Dispose()
                m_Drop = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' The drop-down. Mono makes a shown drop-down the application's keyboard capture and gives it back only when
        ''' the drop-down is dismissed (a click elsewhere, Escape), not when it is closed by code: closed here, it gives
        ''' it back as Escape does, so that a closed popup (disposed with its dialog) takes no part in later dialogs.
        ''' </summary>
        Private Class PopupDropDown
            Inherits ToolStripDropDown

            ''' <summary>Keys but Escape go to the focused box, as on a form: Tab to the next box, Enter to the box itself.</summary>
            Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
                Return keyData = Keys.Escape AndAlso MyBase.ProcessDialogKey(keyData)
            End Function

            Protected Overrides Sub OnClosed(e As ToolStripDropDownClosedEventArgs)
                MyBase.OnClosed(e)
                ProcessDialogKey(Keys.Escape)
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Button that drops down its PopupItemProvider's control. Style DropDownButtonOnly drops down on any click;
    ''' Style Button drops down from the arrow part only (the rest is a plain button). Click is raised in both cases.
    ''' Shows Appearance.Image (scaled to ImageSize when set) before its text.
    ''' </summary>
    Public Class UltraDropDownButton
        Inherits Button

        Private Const ARROW As Integer = 14

        Private m_Appearance As Appearance
        Private m_ButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private m_ImageSize As Size = Size.Empty
        Private m_Style As SplitButtonDisplayStyle = SplitButtonDisplayStyle.Button
        Private m_ShowOutline As Boolean = True
        Private m_UseOsThemes As DefaultableBoolean = DefaultableBoolean.Default
        Private m_UseFlatMode As DefaultableBoolean = DefaultableBoolean.Default
        Private m_PopupItemKey As String = ""
        Private m_Provider As UltraPopupControlContainer
        Private m_bArrowHit As Boolean

        Public Sub New()
            MyBase.New()
            Me.TextImageRelation = TextImageRelation.ImageBeforeText
            Me.Padding = New Padding(2, 2, ARROW, 2)
            Appearance = New Appearance()
        End Sub

        Public Property Appearance As Appearance
            Get
                Return m_Appearance
            End Get
            Set(value As Appearance)
                If m_Appearance IsNot Nothing Then RemoveHandler m_Appearance.Changed, AddressOf Appearance_Changed
                m_Appearance = If(value, New Appearance())
                AddHandler m_Appearance.Changed, AddressOf Appearance_Changed
                SyncImage()
            End Set
        End Property

        Public Property ButtonStyle As UIElementButtonStyle
            Get
                Return m_ButtonStyle
            End Get
            Set(value As UIElementButtonStyle)
                m_ButtonStyle = value
            End Set
        End Property

        ''' <summary>Size the image is drawn at; Empty (0, 0) keeps the image's own size.</summary>
        Public Property ImageSize As Size
            Get
                Return m_ImageSize
            End Get
            Set(value As Size)
                m_ImageSize = value
                SyncImage()
            End Set
        End Property

        Public Property Style As SplitButtonDisplayStyle
            Get
                Return m_Style
            End Get
            Set(value As SplitButtonDisplayStyle)
                m_Style = value
                Invalidate()
            End Set
        End Property

        Public Property ShowOutline As Boolean
            Get
                Return m_ShowOutline
            End Get
            Set(value As Boolean)
                m_ShowOutline = value
            End Set
        End Property

        Public Property UseOsThemes As DefaultableBoolean
            Get
                Return m_UseOsThemes
            End Get
            Set(value As DefaultableBoolean)
                m_UseOsThemes = value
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

        Public Property PopupItemKey As String
            Get
                Return m_PopupItemKey
            End Get
            Set(value As String)
                m_PopupItemKey = value
            End Set
        End Property

        Public Property PopupItemProvider As UltraPopupControlContainer
            Get
                Return m_Provider
            End Get
            Set(value As UltraPopupControlContainer)
                m_Provider = value
            End Set
        End Property

        ''' <summary>True while the provider's drop-down is shown.</summary>
        Public ReadOnly Property IsDroppedDown As Boolean
            Get
                Return m_Provider IsNot Nothing AndAlso m_Provider.IsDisplayed
            End Get
        End Property

        ''' <summary>Shows the provider's popup control under the button (nothing if already shown).</summary>
        Public Sub DropDown()
            If m_Provider IsNot Nothing Then m_Provider.Show(Me)
        End Sub

        ''' <summary>Closes the drop-down.</summary>
        Public Sub CloseUp()
            If m_Provider IsNot Nothing Then m_Provider.Close()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            m_bArrowHit = e.X >= Me.Width - ARROW
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            If m_Style = SplitButtonDisplayStyle.DropDownButtonOnly OrElse m_bArrowHit Then DropDown()
            m_bArrowHit = False
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
            MyBase.OnPaint(pevent)
            Dim x As Integer = Me.Width - ARROW + 3
            Dim y As Integer = Me.Height \ 2 - 2
            Dim pts() As Point = {New Point(x, y), New Point(x + 7, y), New Point(x + 3, y + 4)}
            Using br As New SolidBrush(If(Me.Enabled, Me.ForeColor, SystemColors.GrayText))
                pevent.Graphics.FillPolygon(br, pts)
            End Using
            If m_Style = SplitButtonDisplayStyle.Button Then
                Using pen As New Pen(SystemColors.ControlDark)
                    pevent.Graphics.DrawLine(pen, Me.Width - ARROW, 4, Me.Width - ARROW, Me.Height - 5)
                End Using
            End If
        End Sub

        Private Sub Appearance_Changed(sender As Object, e As EventArgs)
            SyncImage()
        End Sub

        Private Sub SyncImage()
            If m_Appearance Is Nothing Then Return
            Dim img As Image = m_Appearance.ImageObject
            If img IsNot Nothing AndAlso m_ImageSize.Width > 0 AndAlso m_ImageSize.Height > 0 AndAlso img.Size <> m_ImageSize Then
                img = New Bitmap(img, m_ImageSize)
            End If
            MyBase.Image = img
            If Not m_Appearance.BackColor.IsEmpty AndAlso m_Appearance.BackColor <> Color.Transparent Then MyBase.BackColor = m_Appearance.BackColor
            If Not m_Appearance.ForeColor.IsEmpty Then MyBase.ForeColor = m_Appearance.ForeColor
            Invalidate()
        End Sub
    End Class

End Namespace
