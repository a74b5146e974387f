' Restores the dialog's last saved position on load, pulls an off-screen position back toward the
' primary screen, and saves the position on closing under the same keys.
Imports CDSControls
Imports INFRAG = Infragistics.Win
Imports INFRAGUI = Infragistics.Win.UltraWinGrid
Imports INFRAED = Infragistics.Win.UltraWinEditors

Public Class dlgTollAttach
  Public Sub New()
    ' Chiamata richiesta da Progettazione Windows Form.
    Utils.setActiveLanguage()
    InitializeComponent()

    ' Aggiungere qualsiasi inizializzazione che segue la chiamata InitializeComponent().
  End Sub

  Private Sub dlgTollAttach_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' When nothing is stored yet, GetSetting returns the current Top, so the designer position is
    ' kept.
    Me.Top = Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top))
    Me.Left = Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left))

    Dim wdth As Integer = 0
    Dim heigh As Integer = 0
    ' Widths and heights of all monitors are summed; two 1920x1080 screens give limits of 3840 by
    ' 2160.
    For i As Integer = 0 To Screen.AllScreens.Length - 1
      wdth += Screen.AllScreens(i).Bounds.Width
      heigh += Screen.AllScreens(i).Bounds.Height
    Next

    If Me.Left > wdth Then Me.Left = CInt(My.Computer.Screen.Bounds.Width / 2)
    If Me.Top > heigh Then Me.Top = CInt(My.Computer.Screen.Bounds.Height / 2)

    ' Positions left of or above the primary screen's origin snap to that origin.
    If Me.Left < My.Computer.Screen.Bounds.X Then Me.Left = My.Computer.Screen.Bounds.X
    If Me.Top < My.Computer.Screen.Bounds.Y Then Me.Top = My.Computer.Screen.Bounds.Y
  End Sub

  Private Sub dlgTollAttach_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' Load reads these values back the next time the dialog opens.
    SaveSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top)
    SaveSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left)
  End Sub
End Class
