' Runs a two-step picking dialog over the active IronCAD scene: the user first selects one cutting
' steel, then the steels it should cut, and then confirms. The trim object passed in through the
' IPROTrim property stores the picks in SteelRef1 and SteelsToTrim, highlights them, resets their
' colours and runs the command on OK. Two Boolean flags record which step is finished, and
' btnNext_Click advances them in order. The Activated and mouse handlers enable Next once
' something is selected. The dialog position is kept between sessions through GetSetting and
' SaveSetting.
Imports System.Windows.Forms
Imports interop
Public Class dlgSteelsCutAndTrim
    ''' <summary>
    ''' Every handler dereferences this object, including FormClosing, so it must be assigned before
    ''' the form is shown.
    ''' </summary>
    Private cIPROTrimSteel As IPROTrim 'CLASSE PER IL TRIM DEL PROFILATO
    ''' <summary>
    ''' Set once a valid cutting steel has been accepted; Load resets it to False.
    ''' </summary>
    Private bSteelToCutAccepted As Boolean
    ''' <summary>
    ''' Set once at least one steel to cut has been accepted; Load resets it to False.
    ''' </summary>
    Private bTrimSteelsAccepted As Boolean
    Public Sub New()
        Utils.setActiveLanguage() 'Impostare la lingua corrente
        InitializeComponent()
        ' Aggiungi le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub
    ''' <summary>
    ''' Write-only: the dialog only passes picks into this object and never reads it back out.
    ''' </summary>
    Public WriteOnly Property IPROTrim() As IPROTrim
        Set(ByVal value As IPROTrim)
            cIPROTrimSteel = value
        End Set
    End Property
    Private Sub dlgCutBySteels_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intW As Integer = 0
        Dim intH As Integer = 0

        ' The default is the current position, so with nothing stored the designer position stays
        ' unchanged.
        Me.Top = Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", CStr(Me.Top)))
        Me.Left = Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", CStr(Me.Left)))

        For intI As Integer = 0 To Screen.AllScreens.Length - 1
            intW += Screen.AllScreens(intI).Bounds.Width
            intH += Screen.AllScreens(intI).Bounds.Height
        Next
        ' The limits are the summed widths and heights of all screens. For example, with two
        ' 1920-wide screens a saved Left of 4000 exceeds 3840 and becomes 960, half the primary
        ' screen.
        If Me.Left > intW Then Me.Left = My.Computer.Screen.Bounds.Width / 2
        If Me.Top > intH Then Me.Top = My.Computer.Screen.Bounds.Height / 2

        ' Also clamps negative or off-left positions to the primary screen's origin.
        If Me.Left < My.Computer.Screen.Bounds.X Then Me.Left = My.Computer.Screen.Bounds.X
        If Me.Top < My.Computer.Screen.Bounds.Y Then Me.Top = My.Computer.Screen.Bounds.Y

        bSteelToCutAccepted = False
        bTrimSteelsAccepted = False
        btnOk.Visible = False
        btnNext.Enabled = False
        lblInfo.Text = My.Resources.SN_SELECTION_CUTTING
        Try
            ' Starting from an empty selection means the Activated handler will not enable Next
            ' until the user picks something.
            Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
            Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
            selMgr.RemoveAllFromSelection()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on activation and on mouse movement over the form, so Next lights up soon after the
    ''' user selects in the scene. It only ever enables the button, and it stops checking once both
    ''' steps are accepted.
    ''' </summary>
    Private Sub dlgSteelsTrim_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.MouseEnter, Me.MouseHover, Me.MouseLeave
        If bTrimSteelsAccepted And bSteelToCutAccepted Then Exit Sub
        Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
        Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
        Dim sels As Object = selMgr.GetSelectedElements()
        ' `sels` is late-bound, so `length` is resolved at run time on whatever the selection
        ' manager returns.
        If sels.length > 0 Then
            btnNext.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Both OK and Cancel close through here, so the position is saved and the steel colours are
    ''' reset in either case.
    ''' </summary>
    Private Sub dlgSteelsTrim_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveSetting("IronPROXT-Steels", "Dialog", "Top", CStr(Me.Top))
        SaveSetting("IronPROXT-Steels", "Dialog", "Left", CStr(Me.Left))
        cIPROTrimSteel.ResetColorSteels()
    End Sub
    ''' <summary>
    ''' Each click handles exactly one step. A failed pick shows a warning and exits without
    ''' changing the flags, so the user repeats the same step.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnNext.Click
        Dim sels
        ' The two flags select the step. Neither set means pick the cutting steel; the first set
        ' means pick the steels to cut.
        If Not bSteelToCutAccepted Then
            Try
                Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
                Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
                sels = selMgr.GetSelectedElements()
                If sels.length > 0 Then
                    ' Only the first selected element is considered as the cutting steel.
                    Dim shape As Object = Utils.XformIZElementToTShape(cIPROTrimSteel.ICPage, sels(0))
                    If Not shape Is Nothing Then
                        If Utils.isAnIronPROSteel(shape.instanceshape) Then
                            cIPROTrimSteel.SteelRef1 = shape.instanceshape
                        End If
                    End If
                End If
                ' SteelRef1 is checked rather than the current pick, so a steel accepted earlier
                ' still counts if this selection is invalid.
                If Not cIPROTrimSteel.SteelRef1 Is Nothing Then
                    btnNext.Enabled = True
                Else
                    btnNext.Enabled = False
                    MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    cIPROTrimSteel.ResetColorSteels()
                    Exit Sub
                End If
            Catch ex As Exception
                btnNext.Enabled = False
                MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cIPROTrimSteel.ResetColorSteels()
                Exit Sub
            End Try
            bSteelToCutAccepted = True
            ' The previous preview image is disposed before it is replaced, to release its
            ' resources.
            If PicturePreview.Image IsNot Nothing Then PicturePreview.Image.Dispose()
            PicturePreview.Image = My.Resources.CutBySteels1
            lblInfo.Text = My.Resources.SN_SELECTION_TOCUT
            Try
                Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
                Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
                ' The selection is cleared so the steels to cut are picked from an empty
                ' selection.
                selMgr.RemoveAllFromSelection()
            Catch ex As Exception
            End Try
            ' Highlighting the cutting steel shows the user which steel the next picks will be cut
            ' by.
            cIPROTrimSteel.HighlightSteelsRef()
            btnNext.Enabled = False
        Else
            Try
                Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
                Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
                Dim vSteels() As Object = Nothing
                sels = selMgr.GetSelectedElements()
                Dim intIdx As Integer = 0
                ' Keeps only IronPRO steels other than the cutting steel, growing the array one
                ' slot at a time. For example, three picks including the cutting steel give two
                ' entries.
                For intI As Integer = 0 To sels.length - 1
                    Dim shape As Object = Utils.XformIZElementToTShape(cIPROTrimSteel.ICPage, sels(intI))
                    If shape IsNot Nothing AndAlso Utils.isAnIronPROSteel(shape.instanceshape) Then
                        If shape.instanceshape IsNot cIPROTrimSteel.SteelRef1 Then
                            ReDim Preserve vSteels(intIdx)
                            vSteels(intIdx) = shape.instanceshape
                            intIdx += 1
                        End If
                    End If
                Next
                ' An empty or invalid selection, or one holding only the cutting steel, leaves
                ' vSteels as Nothing.
                If vSteels IsNot Nothing Then
                    If vSteels.Length > 0 Then
                        cIPROTrimSteel.SteelsToTrim = vSteels
                        btnNext.Enabled = True
                    End If
                Else
                    btnNext.Enabled = False
                    MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Catch ex As Exception
                btnNext.Enabled = False
                MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
            bTrimSteelsAccepted = True
            If PicturePreview.Image IsNot Nothing Then PicturePreview.Image.Dispose()
            ' After this step Next is hidden and replaced by OK, so no further picking step
            ' exists.
            PicturePreview.Image = My.Resources.CutBySteels2
            lblInfo.Text = My.Resources.SN_SELECTION_CONFIRM
            Try
                Dim doc As ICApiIronCAD.IZSceneDoc = cIPROTrimSteel.IZBaseApp.ActiveDoc
                Dim selMgr As ICApiIronCAD.IZSelectionMgr = doc.SelectionMgr
                selMgr.RemoveAllFromSelection()
                cIPROTrimSteel.HighlightSteelsToTrim()
            Catch ex As Exception
            End Try
            btnNext.Visible = False
            btnOk.Visible = True
            btnOk.Enabled = True
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOk.Click
        ' The command runs before Close, and Close then resets the steel colours through
        ' FormClosing.
        cIPROTrimSteel.ApplyCutAndTrimCmd()
        Me.Close()
    End Sub
End Class
