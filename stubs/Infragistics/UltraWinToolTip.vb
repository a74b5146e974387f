' Stand-in for Infragistics.Win.UltraWinToolTip (Infragistics): UltraToolTipManager and UltraToolTipInfo on a Windows
' Forms ToolTip.
Namespace Infragistics.Win.UltraWinToolTip

    ''' <summary>The tool tip of one control: text, title, icon and whether it shows (Enabled False hides it).</summary>
    Public Class UltraToolTipInfo
        Private m_Text As String
        Private m_Title As String
        Private m_Image As ToolTipImage
        Private m_Enabled As DefaultableBoolean

        Friend Event Changed As EventHandler

        Public Sub New()
            Me.New("", ToolTipImage.Default, Nothing, DefaultableBoolean.Default)
        End Sub

        Public Sub New(toolTipText As String, toolTipImage As ToolTipImage, toolTipTitle As String, enabled As DefaultableBoolean)
            m_Text = toolTipText
            m_Image = toolTipImage
            m_Title = toolTipTitle
            m_Enabled = enabled
        End Sub

        Public Property ToolTipText As String
            Get
                Return m_Text
            End Get
            Set(value As String)
                m_Text = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return m_Title
            End Get
            Set(value As String)
                m_Title = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ToolTipImage As ToolTipImage
            Get
                Return m_Image
            End Get
            Set(value As ToolTipImage)
                m_Image = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Enabled As DefaultableBoolean
            Get
                Return m_Enabled
            End Get
            Set(value As DefaultableBoolean)
                m_Enabled = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>Shows each control's UltraToolTipInfo as a tool tip (title and icon per control).</summary>
    Public Class UltraToolTipManager
        Inherits Component

        Private ReadOnly m_Tip As New ToolTip()
        Private ReadOnly m_Infos As New Dictionary(Of Control, UltraToolTipInfo)
        Private m_Containing As ContainerControl

        Public Sub New()
            AddHandler m_Tip.Popup, AddressOf Tip_Popup
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property ContainingControl As ContainerControl
            Get
                Return m_Containing
            End Get
            Set(value As ContainerControl)
                m_Containing = value
            End Set
        End Property

        ''' <summary>Sets (or with Nothing removes) the tool tip of control.</summary>
        Public Sub SetUltraToolTip(control As Control, info As UltraToolTipInfo)
            If control Is Nothing Then Return
            Dim old As UltraToolTipInfo = Nothing
            If m_Infos.TryGetValue(control, old) Then RemoveHandler old.Changed, AddressOf Info_Changed
            If info Is Nothing Then
                m_Infos.Remove(control)
            Else
                m_Infos(control) = info
                AddHandler info.Changed, AddressOf Info_Changed
            End If
            Refresh(control)
        End Sub

        Public Function GetUltraToolTip(control As Control) As UltraToolTipInfo
            Dim info As UltraToolTipInfo = Nothing
            If control IsNot Nothing Then m_Infos.TryGetValue(control, info)
            Return info
        End Function

        Private Sub Refresh(control As Control)
            Dim info As UltraToolTipInfo = GetUltraToolTip(control)
            If info Is Nothing OrElse info.Enabled = DefaultableBoolean.False Then
                m_Tip.SetToolTip(control, Nothing)
            Else
                m_Tip.SetToolTip(control, info.ToolTipText)
            End If
        End Sub

        Private Sub Info_Changed(sender As Object, e As EventArgs)
            For Each kv As KeyValuePair(Of Control, UltraToolTipInfo) In New List(Of KeyValuePair(Of Control, UltraToolTipInfo))(m_Infos)
                If kv.Value Is sender Then Refresh(kv.Key)
            Next
        End Sub

        Private Sub Tip_Popup(sender As Object, e As PopupEventArgs)
            Dim info As UltraToolTipInfo = GetUltraToolTip(e.AssociatedControl)
            If info Is Nothing Then Return
            m_Tip.ToolTipTitle = If(info.ToolTipTitle, "")
            Select Case info.ToolTipImage
                Case ToolTipImage.Info
                    m_Tip.ToolTipIcon = ToolTipIcon.Info
                Case ToolTipImage.Warning
                    m_Tip.ToolTipIcon = ToolTipIcon.Warning
                Case ToolTipImage.Error
                    m_Tip.ToolTipIcon = ToolTipIcon.Error
                Case Else
                    m_Tip.ToolTipIcon = ToolTipIcon.None
            End Select
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then m_Tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
