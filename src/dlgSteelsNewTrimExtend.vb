''' <summary>
''' A step-by-step dialog for trimming or extending steels in the active CAD document, with one tab
''' page per step. The IPROTrimExtend property must be set before the form loads, because loading,
''' the selection checks, every button and closing all call into that object. Whenever the form is
''' activated, or the mouse moves over it or over certain tab pages, each step's Next button is
''' enabled only while the document's selection manager holds at least one element. A step button
''' asks the shared object to take the current selection and moves to the next tab if it succeeds,
''' and the confirm buttons run the chosen operation and close. On closing, the dialog saves its
''' position and the tolerance fields to the registry, restores the steel colours, clears the
''' selection and gives focus back to the main CAD frame.
''' </summary>
Public Class dlgSteelsNewTrimExtend

    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
    ''' <summary>
    ''' Shared by every handler and Nothing until the property is set, so the form must not be shown
    ''' before the caller assigns it.
    ''' </summary>
    Private m_cIPRONewTrimExtendSteel As IPRONewTrimExtend

    ''' <summary>
    ''' Index of the tab page to open when the form loads; zero or a negative value keeps the
    ''' designer's default tab.
    ''' </summary>
    Private m_iTabSelected As Integer

    Public WriteOnly Property IPROTrimExtend() As IPRONewTrimExtend
        Set(ByVal value As IPRONewTrimExtend)
            m_cIPRONewTrimExtendSteel = value
        End Set
    End Property
    ''' <summary>
    ''' Called before InitializeComponent, so whatever it sets is already in place when the designer
    ''' builds the controls.
    ''' </summary>
    Sub New()
        Utils.setActiveLanguage()
        InitializeComponent()
    End Sub

    Public WriteOnly Property TabSelected() As Integer
        Set(ByVal value As Integer)
            m_iTabSelected = value
        End Set
    End Property


    ''' <summary>
    ''' Keeps the dialog over the main frame: on each axis where the current corner lies outside the
    ''' frame rectangle, the dialog is centred on that axis. Any exception leaves the position
    ''' unchanged.
    ''' </summary>
    Private Sub SetDialogPosition()
        Try
            Dim objZFrame As interop.ICApiIronCAD.IZFrame
            objZFrame = m_cIPRONewTrimExtendSteel.IZBaseApp.Frame
            Dim X1, Y1, X2, Y2 As Integer
            ' The four values arrive in X1, Y2, X2, Y1 order, so the vertical test below uses Y2
            ' as the lower bound and Y1 as the upper bound.
            objZFrame.GetWindowRect(X1, Y2, X2, Y1)

            Dim X_Left As Integer = Left
            Dim Y_Top As Integer = Top


            If (X_Left < X1) Or (X_Left > X2) Then
                ' Example: a frame from 0 to 1000 and a width of 400 give 500 - 200 = 300. The
                ' Double result is rounded when it is stored in the Integer.
                X_Left = (X1 + X2) / 2 - Width / 2
            End If

            If (Y_Top > Y1) Or (Y_Top < Y2) Then
                Y_Top = (Y1 + Y2) / 2 - Height / 2
            End If

            Left = X_Left
            Top = Y_Top

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub dlgSteelsNewTrimExtend_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' ajust buttons dimension
            HighDpiHelper.AdjustControlImagesDpiScale(Me)

        Catch ex As Exception

        End Try

        ' The saved position defaults to the current one when no value is stored, and
        ' SetDialogPosition then pulls it back if it lies outside the frame.
        Top = Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", [Top]))
        Left = Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", [Left]))
        SetDialogPosition()

        ' Val yields 0 for a missing or non-numeric value. The values are saved in invariant form
        ' with a "." separator, which Val reads.
        txtStartToll.Text = Val(GetSetting("IronPROXT-Steels", "Dialog", "StartToll", 0))
        txtEndToll.Text = Val(GetSetting("IronPROXT-Steels", "Dialog", "EndToll", 0))

        If m_iTabSelected > 0 Then
            TabSelection.SelectTab(m_iTabSelected)
        End If
    End Sub

    ''' <summary>
    ''' Also handles hover events, so the Next buttons follow selections the user makes in the CAD
    ''' window while the dialog stays open. The selection result is late-bound and read through its
    ''' length member.
    ''' </summary>
    Private Sub dlgSteelsNewTrimExtend_Activated(sender As Object, e As EventArgs) Handles Me.Activated, Me.MouseEnter, Me.MouseHover, Me.MouseLeave,
        Trim0.MouseEnter, Trim0.MouseHover, Trim1.MouseEnter, Trim1.MouseHover,
        Extend0.MouseEnter, Extend0.MouseHover, Extend1.MouseEnter, Extend1.MouseHover,
        Extend2.MouseEnter, Extend2.MouseHover
        Dim objZActiveDoc As interop.ICApiIronCAD.IZSceneDoc
        Dim objZSelMgr As interop.ICApiIronCAD.IZSelectionMgr
        Dim cColGetSelection As Object
        objZActiveDoc = m_cIPRONewTrimExtendSteel.IZBaseApp.ActiveDoc
        objZSelMgr = objZActiveDoc.SelectionMgr
        cColGetSelection = objZSelMgr.GetSelectedElements

        ' Trim2 and Extend2, like any other tab name, have no selection-dependent button here.
        Select Case TabSelection.SelectedTab.Name
            Case "Trim0"
                If cColGetSelection.length > 0 Then
                    btnSelTrim.Enabled = True
                Else
                    btnSelTrim.Enabled = False
                End If
            Case "Trim1"
                If cColGetSelection.length > 0 Then
                    BtnSelRefTrim.Enabled = True
                Else
                    BtnSelRefTrim.Enabled = False
                End If
            Case "Trim2"
            Case "Extend0"
                If cColGetSelection.length > 0 Then
                    BtnNextToExtend.Enabled = True
                Else
                    BtnNextToExtend.Enabled = False
                End If
            Case "Extend1"
                If cColGetSelection.length > 0 Then
                    BtnNextExtType.Enabled = True
                Else
                    BtnNextExtType.Enabled = False
                End If
            Case "Extend2"

        End Select
    End Sub

    Private Sub dlgSteelsNewTrimExtend_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveSetting("IronPROXT-Steels", "Dialog", "Top", [Top])
        SaveSetting("IronPROXT-Steels", "Dialog", "Left", [Left])
        ' The comma is replaced because Val only accepts "." as a decimal separator. For example,
        ' "2,5" becomes "2.5", Val gives 2.5, and "2.5" is stored.
        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", Val(txtStartToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        SaveSetting("IronPROXT-Steels", "Dialog", "EndToll", Val(txtEndToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))

        ' ripristino colori del disegno
        m_cIPRONewTrimExtendSteel.ResetColorSteels()

        ' Cleanup is best-effort. Setting the filter back to any type undoes the face-only filter
        ' that ToggleOnlyFaces may have applied.
        Try
            Dim objZActiveDoc As interop.ICApiIronCAD.IZSceneDoc
            Dim objZSelMgr As interop.ICApiIronCAD.IZSelectionMgr

            objZActiveDoc = m_cIPRONewTrimExtendSteel.IZBaseApp.ActiveDoc
            objZSelMgr = objZActiveDoc.SelectionMgr
            objZSelMgr.RemoveAllFromSelection()

            objZSelMgr.SelectionFilterType = interop.ICApiIronCAD.eZSelectionType.Z_SEL_ANY

        Catch ex As Exception

        End Try

        Try

            ' Returns keyboard focus to the main CAD window; any failure is ignored.
            Dim lHwnd As Integer
            lHwnd = m_cIPRONewTrimExtendSteel.IZBaseApp.Frame.HWND
            apiSetFocus(lHwnd)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' On failure the button is disabled, and the next Activated or hover check enables it again
    ''' once something is selected.
    ''' </summary>
    Private Sub btnSelTrim_Click(sender As Object, e As EventArgs) Handles btnSelTrim.Click
        If m_cIPRONewTrimExtendSteel.SetTrimSteelSelection Then
            TabSelection.SelectTab("Trim1")
            Return
        Else
            btnSelTrim.Enabled = False
        End If
    End Sub

    Private Sub BtnSelRefTrim_Click(sender As Object, e As EventArgs) Handles BtnSelRefTrim.Click
        If m_cIPRONewTrimExtendSteel.SetTrimReferenceSelection Then
            TabSelection.SelectTab("Trim2")
            Return
        Else
            BtnSelRefTrim.Enabled = False
        End If
    End Sub

    Private Sub BtnNextToExtend_Click(sender As Object, e As EventArgs) Handles BtnNextToExtend.Click
        If m_cIPRONewTrimExtendSteel.SetFirstExtendElement Then
            TabSelection.SelectTab("Extend1")
            Return
        Else
            BtnNextToExtend.Enabled = False
        End If
    End Sub

    Private Sub BtnNextExtType_Click(sender As Object, e As EventArgs) Handles BtnNextExtType.Click
        Dim iGetResult As Integer

        ' A result of 1 moves to Extend2 and 2 moves to Extend3; any other value disables the
        ' button.
        iGetResult = m_cIPRONewTrimExtendSteel.SetSecondExtendElement
        If iGetResult = 1 Then
            TabSelection.SelectTab("Extend2")
            Return
        ElseIf iGetResult = 2 Then
            TabSelection.SelectTab("Extend3")
            Return
        Else
            BtnNextExtType.Enabled = False
        End If
    End Sub

    Private Sub btnConfirmExtend_Click(sender As Object, e As EventArgs) Handles btnConfirmExtend.Click


        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", Val(txtStartToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        SaveSetting("IronPROXT-Steels", "Dialog", "EndToll", Val(txtEndToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        ' The checked option selects mode 0, 1 or 2. If none is checked, nothing is extended, but
        ' the dialog still closes.
        If CheckCutBoth.Checked = True Then
            m_cIPRONewTrimExtendSteel.ExtendTwoSteels(0)
        ElseIf CheckCutSelected.Checked = True Then
            m_cIPRONewTrimExtendSteel.ExtendTwoSteels(1)
        ElseIf CheckCutReference.Checked = True Then
            m_cIPRONewTrimExtendSteel.ExtendTwoSteels(2)
        End If
        Me.Close()
    End Sub

    Private Sub BtnConfirmExtendToFace_Click(sender As Object, e As EventArgs) Handles BtnConfirmExtendToFace.Click
        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", Val(txtStartToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        SaveSetting("IronPROXT-Steels", "Dialog", "EndToll", Val(txtEndToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        m_cIPRONewTrimExtendSteel.ExtendSteelToFace()
        Me.Close()
    End Sub

    Private Sub BtnConfirmTrim_Click(sender As Object, e As EventArgs) Handles BtnConfirmTrim.Click
        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", Val(txtStartToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        SaveSetting("IronPROXT-Steels", "Dialog", "EndToll", Val(txtEndToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        m_cIPRONewTrimExtendSteel.TrimSteels()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The current selection is cleared before the filter changes, so elements picked under the old
    ''' filter are not kept. The picture is swapped to match the new mode.
    ''' </summary>
    Private Sub ToggleOnlyFaces_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleOnlyFaces.CheckedChanged
        Dim objZActiveDoc As interop.ICApiIronCAD.IZSceneDoc
        Dim objZSelMgr As interop.ICApiIronCAD.IZSelectionMgr
        objZActiveDoc = m_cIPRONewTrimExtendSteel.IZBaseApp.ActiveDoc
        objZSelMgr = objZActiveDoc.SelectionMgr

        objZSelMgr.RemoveAllFromSelection()

        If ToggleOnlyFaces.Checked Then
            objZSelMgr.SelectionFilterType = interop.ICApiIronCAD.eZSelectionType.Z_SEL_FACE
            PictureBox1.Image = My.Resources.Resources.CutSteelSurf
        Else
            objZSelMgr.SelectionFilterType = interop.ICApiIronCAD.eZSelectionType.Z_SEL_ANY
            PictureBox1.Image = My.Resources.Resources.CutSteels2_2
        End If

    End Sub

End Class
