' Event handlers for the steel-stairs dialog that copy control choices into the m_cIPROSteelStairs
' model and set m_bUpdateNeed so the change is known to be pending. Step-count and landing-offset
' controls also enable or disable related boxes, and the step count is kept at two or more. After
' the library-folder dialog is accepted, the three list views are reloaded and each element model
' name is reset to the first .ics file found in its folder. A timer closes the three element
' drop-down buttons once.
Partial Public Class dlgSteelStairs
    Inherits System.Windows.Forms.Form

#Region " Methods "

    Private Sub tsListTiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsLandingListTiles.Click
        UltraListViewLanding.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Tiles
        ' The chosen view is saved through SaveSetting, so the landing list's tile layout persists
        ' between sessions.
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewLanding", UltraListViewLanding.View)
    End Sub
    Private Sub ComboLandOffset_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboLandOffset.SelectedIndexChanged
        ' Index 2 always disables the offset box. Other indices re-enable it only when the landing
        ' type is index 3; otherwise its enabled state is left as it was.
        If ComboLandOffset.SelectedIndex = 2 Then
            txtLandOffset.Enabled = False
        Else
            If ComboLandingType.SelectedIndex = 3 Then
                txtLandOffset.Enabled = True
            End If
        End If
        ' While m_bOnInit is set, the combo is being filled during setup, so the model is not
        ' written and no update is flagged.
        If Not m_bOnInit Then
            m_cIPROSteelStairs.LandingOffsetPosition = ComboLandOffset.SelectedIndex
            m_bUpdateNeed = True
        End If
    End Sub
    Private Sub ToggleUserSteps_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleUserSteps.CheckedChanged
        ' The box is editable only when the user sets the step count by hand.
        txtSteps.ReadOnly = Not ToggleUserSteps.Checked
        If m_cIPROSteelStairs IsNot Nothing Then
            m_cIPROSteelStairs.StepNumberSetByUser = ToggleUserSteps.Checked
            ' In automatic mode the model recomputes the count, and the climb box shows the
            ' model's climb rounded to Precision digits. In manual mode the climb box is disabled
            ' and mirrors the real-climb text.
            If ToggleUserSteps.Checked = False Then
                txtSteps.Text = m_cIPROSteelStairs.GetNumberOfSteps()
                txtStepClimb.Enabled = True
                lblMinClimb.Enabled = True
                txtStepClimb.Text = FormatNumber(m_cIPROSteelStairs.StepClimb, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            Else
                txtStepClimb.Enabled = False
                lblMinClimb.Enabled = False
                txtStepClimb.Text = txtStepRealClimb.Text
            End If
            m_bUpdateNeed = True
        End If

    End Sub
    Private Sub ToggleLandingNotLastStep_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleLandingNotLastStep.CheckedChanged
        If m_cIPROSteelStairs IsNot Nothing Then
            m_cIPROSteelStairs.LandingDontPlaceLastStep = ToggleLandingNotLastStep.Checked()
            m_bUpdateNeed = True
        End If
    End Sub

    Private Sub txtSteps_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSteps.KeyPress
        ' Tab or Enter moves focus to the depth box and clears any selection there.
        If e.KeyChar = ChrW(Keys.Tab) Or e.KeyChar = ChrW(Keys.Enter) Then
            txtDepth.Focus()
            txtDepth.SelectionLength = 0
        End If
    End Sub

    Private Sub txtSteps_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSteps.Validating
        ' Commas become points and Val reads the leading number, which Int truncates. For example,
        ' "12,7" gives 12.7, then 12, and "" gives 0, which falls to the reset branch.
        Dim iStepsDefault = CInt(Int(Val(txtSteps.Text.Replace(",", "."))))
        If iStepsDefault > 1 Then
            m_cIPROSteelStairs.StepNumber = iStepsDefault

        Else
            ' Fewer than two steps is not accepted, so the box is reset to "2". StepNumber is set
            ' to the same value.
            txtSteps.Text = "2"
            m_cIPROSteelStairs.StepNumber = 2
        End If
        m_bUpdateNeed = True
    End Sub

    Private Sub dlgLibSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dlgLibSetting.Click
        Using dlgSetting As New dlgSteelStairsDir
        Dim res As DialogResult = dlgSetting.ShowDialog()
        If res = Windows.Forms.DialogResult.OK Then
            ' The indices 0, 1 and 2 select the steps, landing and laterals lists for
            ' populateListView.
            Call populateListView(UltraListViewSteps, 0)
            Call populateListView(UltraListViewLanding, 1)
            Call populateListView(UltraListViewLaterals, 2)

            ' Each name is cleared first, so it stays empty when the folder is missing or has no
            ' .ics file.
            m_cIPROSteelStairs.LateralModelName = ""
            Dim strDataFolder = Utils.GetStairsLateralFolder()
            If My.Computer.FileSystem.DirectoryExists(strDataFolder) Then

                Dim dir As New System.IO.DirectoryInfo(strDataFolder)
                If dir IsNot Nothing Then
                    Dim lstFiles() As System.IO.FileInfo = dir.GetFiles("*.ics")
                    If lstFiles.Length > 0 Then
                        ' Only the first match returned by GetFiles is used, stored without its
                        ' extension. "Rail.ics" would become "Rail".
                        m_cIPROSteelStairs.LateralModelName = System.IO.Path.GetFileNameWithoutExtension(lstFiles(0).Name)
                    End If
                End If
            End If
            m_cIPROSteelStairs.StepModelName = ""
            strDataFolder = Utils.GetStairsStepsFolder()
            If My.Computer.FileSystem.DirectoryExists(strDataFolder) Then
                Dim dir As New System.IO.DirectoryInfo(strDataFolder)
                If dir IsNot Nothing Then
                    Dim lstFiles() As System.IO.FileInfo = dir.GetFiles("*.ics")
                    If lstFiles.Length > 0 Then
                        m_cIPROSteelStairs.StepModelName = System.IO.Path.GetFileNameWithoutExtension(lstFiles(0).Name)
                    End If
                End If
            End If
            m_cIPROSteelStairs.LandingModelName = ""
            strDataFolder = Utils.GetStairsLandingFolder()
            If My.Computer.FileSystem.DirectoryExists(strDataFolder) Then
                Dim dir As New System.IO.DirectoryInfo(strDataFolder)
                If dir IsNot Nothing Then
                    Dim lstFiles() As System.IO.FileInfo = dir.GetFiles("*.ics")
                    If lstFiles.Length > 0 Then
                        m_cIPROSteelStairs.LandingModelName = System.IO.Path.GetFileNameWithoutExtension(lstFiles(0).Name)
                    End If
                End If
            End If
            ' The drop-down buttons show the names just chosen, including empty ones.
            dropBtnLateralElement.Text = m_cIPROSteelStairs.LateralModelName
            dropBtnStepElement.Text = m_cIPROSteelStairs.StepModelName
            dropBtnLandingElement.Text = m_cIPROSteelStairs.LandingModelName
        End If
        End Using

    End Sub
    Private Sub ComboPlacement_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboPlacement.SelectedIndexChanged
        m_bUpdateNeed = True
    End Sub
    Private Sub ComboPosition_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboPosition.SelectedIndexChanged
        m_bUpdateNeed = True
    End Sub

    Private Sub ComboMeasure_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboMeasure.SelectedIndexChanged
        m_bUpdateNeed = True
    End Sub
    Private Sub TimerCloseUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCloseUp.Tick
        dropBtnLateralElement.CloseUp()
        dropBtnStepElement.CloseUp()
        dropBtnLandingElement.CloseUp()
        ' Disabling the timer makes this close-up run once each time the timer is started.
        TimerCloseUp.Enabled = False
    End Sub
#End Region

End Class
