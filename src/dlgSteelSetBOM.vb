' A Windows Forms dialog that restores part-number and naming options and its last screen position
' from stored settings when it loads. The host application object must be set through ICBaseApp
' before loading, because positioning reads its frame window; if it is missing, the error is
' swallowed and the stored position stays. OK closes with an OK result, and Cancel just closes.
Imports interop.ICApiIronCAD
Imports Infragistics.Win.UltraWinListView
Public Class dlgSteelSetBOM
    Private m_cIZBaseApp As IZBaseApp

    Public WriteOnly Property ICBaseApp() As IZBaseApp
        Set(ByVal Value As IZBaseApp)
            Me.m_cIZBaseApp = Value
        End Set
    End Property

    ''' <summary>
    ''' Centres the dialog on the host frame along any axis where its stored corner falls outside
    ''' the frame rectangle. For example, a frame spanning 0 to 1000 with a dialog width of 400
    ''' gives Left = 500 - 200 = 300.
    ''' </summary>
    Private Sub SetDialogPosition()

        Try


            Dim cIZFrame As interop.ICApiIronCAD.IZFrame = Me.m_cIZBaseApp.Frame

            Dim lLeftF As Integer, lTopF As Integer, lRightF As Integer, lBottomF As Integer
            cIZFrame.GetWindowRect(lLeftF, lTopF, lRightF, lBottomF)


            Dim iLeftDialog As Integer = Me.Left
            Dim iTopDialog As Integer = Me.Top

            If iLeftDialog < lLeftF Or iLeftDialog > lRightF Then iLeftDialog = CInt((lLeftF + lRightF) / 2 - Me.Width / 2)
            If iTopDialog > lBottomF Or iTopDialog < lTopF Then iTopDialog = CInt((lBottomF + lTopF) / 2 - Me.Height / 2)

            Me.Left = iLeftDialog
            Me.Top = iTopDialog

        Catch ex As Exception

        End Try

    End Sub

#Region "Routine di inizializzazione e caricamento"
    Public Sub New()
        Utils.setActiveLanguage()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub dlgSteelSetBOM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception
        End Try

        ' If nothing is stored, the current position is the fallback, and Val turns non-numeric
        ' text into 0.
        Top = CInt(Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top)))
        Left = CInt(Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left)))

        ' This runs after the stored position is restored, so an off-screen saved position is
        ' pulled back inside the frame.
        SetDialogPosition()

        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_AUTO)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM1)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM2)
        ' This default is replaced by the stored mode read below.
        ComboPNMode.SelectedIndex = 0

        ComboPartName.SelectedIndex = CInt(GetSetting("IronPROXT-Steels", "Steels", "PartNameMode", 0))

        ' Any nonzero stored value turns the toggle on.
        TogglePNPrefix.Checked = CDbl(Val(GetSetting("IronPROXT-Steels", "Steels", "AddPrefix", 0))) <> 0
        ComboPNMode.SelectedIndex = CDbl(Val(GetSetting("IronPROXT-Steels", "Steels", "PNMode", 0)))
        txtBOMPrefix.Text = GetSetting("IronPROXT-Steels", "Steels", "PNPrefix", "")

        ToggleUserNamePrefix.Checked = CDbl(Val(GetSetting("IronPROXT-Steels", "Steels", "AddUserNamePrefix", 0))) <> 0
        txtUserNamePrefix.Text = GetSetting("IronPROXT-Steels", "Steels", "UserNamePrefix", "")
    End Sub

#End Region



    Private Sub TogglePNPrefix_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TogglePNPrefix.CheckedChanged
        ' The prefix text is editable only while its toggle is checked.
        txtBOMPrefix.Enabled = TogglePNPrefix.Checked
    End Sub


    Private Sub ToggleUserNamePrefix_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleUserNamePrefix.CheckedChanged
        txtUserNamePrefix.Enabled = ToggleUserNamePrefix.Checked

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Setting OK before Close lets a ShowDialog caller tell confirmation apart from Cancel or
        ' the close box.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
