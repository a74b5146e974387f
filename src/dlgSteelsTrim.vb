Imports interop
''' <summary>
''' The trim wizard: the first Next takes the reference steels (one or two), the second the steels
''' to trim, and OK trims them between the references (IPROTrim.ApplyTrimCmd).
''' </summary>
Public Class dlgSteelsTrim
    ''' <summary>
    ''' Assigned through the write-only IPROTrim property. Load, Activated, Next and FormClosing all
    ''' dereference it without a check, so it must be set before the form is shown.
    ''' </summary>
    Private cIPROTrimSteel As IPROTrim 'CLASSE PER IL TRIM DEL PROFILATO
    ''' <summary>
    ''' The two flags mark the wizard stage. Both False means references are being picked. Only
    ''' bRefSteelsAccepted True means the steels to trim are being picked. Both True means the
    ''' dialog waits for OK.
    ''' </summary>
    Private bRefSteelsAccepted As Boolean
    Private bTrimSteelsAccepted As Boolean
    Public Sub New()
        Utils.setActiveLanguage() 'Impostare la lingua corrente
        InitializeComponent()
    End Sub
    Public WriteOnly Property IPROTrim() As IPROTrim
        Set(ByVal value As IPROTrim)
            cIPROTrimSteel = value
        End Set
    End Property
    Private Sub dlgSteelsTrim_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intW As Integer = 0
        Dim intH As Integer = 0

        ' Restores the position last saved by FormClosing; on the first run the current position
        ' is the default.
        Me.Top = Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", CStr(Me.Top)))
        Me.Left = Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", CStr(Me.Left)))
        ' Sums the sizes of all screens as a crude bound. For example, two 1920x1080 screens give
        ' intW 3840, so a saved Left of 4000 is moved to half the primary screen's width.
        For intI As Integer = 0 To Screen.AllScreens.Length - 1
            intW += Screen.AllScreens(intI).Bounds.Width
            intH += Screen.AllScreens(intI).Bounds.Height
        Next
        If Me.Left > intW Then Me.Left = My.Computer.Screen.Bounds.Width / 2
        If Me.Top > intH Then Me.Top = My.Computer.Screen.Bounds.Height / 2
        If Me.Left < My.Computer.Screen.Bounds.X Then Me.Left = My.Computer.Screen.Bounds.X
        If Me.Top < My.Computer.Screen.Bounds.Y Then Me.Top = My.Computer.Screen.Bounds.Y

        ' Reset on every load, so the wizard always starts at the reference stage.
        bRefSteelsAccepted = False
        bTrimSteelsAccepted = False
        btnOk.Visible = False
        btnNext.Enabled = False
        lblInfo.Text = My.Resources.SN_SELECTION_CUTTING
        ' Empties any selection made before the dialog opened, so the first Next does not take it
        ' as the references. Any failure here, such as having no active document, is swallowed.
        Try
            Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
            Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
            selMgr.RemoveAllFromSelection()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Also wired to mouse events, as the user selects in the CAD window: Next is enabled once
    ''' something is selected.
    ''' </summary>
    Private Sub dlgSteelsTrim_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.MouseEnter, Me.MouseHover, Me.MouseLeave
        ' Once both stages are accepted, selection changes must not bring Next back.
        If bTrimSteelsAccepted And bRefSteelsAccepted Then Exit Sub
        Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
        Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
        Dim sels As Object = selMgr.GetSelectedElements()
        ' This handler only enables Next; it is disabled again by btnNext_Click after each stage
        ' or on an invalid pick.
        If sels.length > 0 Then
            btnNext.Enabled = True
        End If
    End Sub
    Private Sub dlgSteelsTrim_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveSetting("IronPROXT-Steels", "Dialog", "Top", CStr(Me.Top))
        SaveSetting("IronPROXT-Steels", "Dialog", "Left", CStr(Me.Left))
        ' FormClosing runs after Cancel, after OK and on the window's own close, so the highlight
        ' colours are reset on every exit.
        cIPROTrimSteel.ResetColorSteels()
    End Sub
    ''' <summary>
    ''' First press: the first two IronPRO steels picked are the references. Second press: the
    ''' other IronPRO steels picked are the steels to trim.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnNext.Click
        Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
        Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
        Dim sels As Object = selMgr.GetSelectedElements()
        Dim vSteels() As Object = Nothing
        Dim intIdx As Integer = 0
        ' Clears old references at the first stage, so the exclusion test below does not skip
        ' steels picked in an earlier attempt.
        If Not bRefSteelsAccepted Then
            cIPROTrimSteel.SteelRef1 = Nothing
            cIPROTrimSteel.SteelRef2 = Nothing
        End If
        ' Keeps only elements that convert to a shape whose instance is an IronPRO steel, in
        ' selection order. At the trim stage the references are excluded, so reselecting a
        ' reference does not add it to the steels to trim.
        For intI As Integer = 0 To sels.length - 1
            Dim shape As Object = Utils.XformIZElementToTShape(cIPROTrimSteel.ICPage, sels(intI))
            If shape IsNot Nothing Then
                If Utils.isAnIronPROSteel(shape.instanceshape) Then
                    If shape.instanceshape IsNot cIPROTrimSteel.SteelRef1 And shape.instanceshape IsNot cIPROTrimSteel.SteelRef2 Then
                        ReDim Preserve vSteels(intIdx)
                        vSteels(intIdx) = shape.instanceshape
                        intIdx += 1
                    End If
                End If
            End If
        Next
        ' Nothing qualified. The stage stays unchanged and the user must select again.
        If vSteels Is Nothing Then
            btnNext.Enabled = False
            MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If Not bRefSteelsAccepted Then
            ' With three valid picks, the first two become references and the third is ignored.
            ' With one pick, SteelRef2 stays Nothing, because it was cleared above.
            cIPROTrimSteel.SteelRef1 = vSteels(0)
            If vSteels.Length > 1 Then cIPROTrimSteel.SteelRef2 = vSteels(1)
            bRefSteelsAccepted = True
            If PicturePreview.Image IsNot Nothing Then PicturePreview.Image.Dispose()
            PicturePreview.Image = My.Resources.CutSteels2_2
            lblInfo.Text = My.Resources.SN_SELECTION_TOCUT
            ' The selection is cleared so the references are not counted as the next stage's
            ' selection. Only then are the references highlighted.
            selMgr.RemoveAllFromSelection()
            cIPROTrimSteel.HighlightSteelsRef()
            ' Next stays disabled until the Activated handler sees a new selection.
            btnNext.Enabled = False
        Else
            ' Every valid, non-reference pick becomes a steel to trim.
            cIPROTrimSteel.SteelsToTrim = vSteels
            bTrimSteelsAccepted = True
            If PicturePreview.Image IsNot Nothing Then PicturePreview.Image.Dispose()
            PicturePreview.Image = My.Resources.CutSteels3_2
            lblInfo.Text = My.Resources.SN_SELECTION_CONFIRM
            selMgr.RemoveAllFromSelection()
            cIPROTrimSteel.HighlightSteelsToTrim()
            ' Next is gone from here on, so OK, which runs ApplyTrimCmd, or Cancel are the only
            ' ways left.
            btnNext.Visible = False
            btnOk.Visible = True
            btnOk.Enabled = True
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOk.Click
        ' The trim runs before Close, and FormClosing then resets the colours.
        cIPROTrimSteel.ApplyTrimCmd()
        Me.Close()
    End Sub
End Class
