' Handles the close and activation of a steel-stair dialog and the parsing of its numeric boxes,
' with m_cIPROSteelStairs as the object every handler reads from and writes to. When the form
' closes it saves the window position, unregisters the dialog, discards an assembly that was never
' applied, removes the preview and returns focus to the host frame. On activation it re-selects
' the preview part and copies the stair's current geometry back into the text boxes. Tab or Enter
' moves focus along fixed chains of related boxes, and leaving a box runs its Validating handler,
' which parses the text with a comma accepted as decimal point and pushes the value into the
' stair. Every change path sets the shared m_bUpdateNeed flag, and settings are read and written
' under one registry key with lengths stored in millimetres.
Imports System.ComponentModel
Imports IPROSteelsC.Utils
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Shared

Partial Public Class dlgSteelStairs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mono's close validates every box, even those without the focus; as on .NET, only the box with the focus may
    ''' refuse, and a click on OK or Cancel has already left it: no refusal cancels the close.
    ''' </summary>
    Private Sub dlgSteelStairs_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Several Validating handlers below set e.Cancel = True when a setter rejects a value;
        ' clearing it here means such a rejection can never keep the form open.
        e.Cancel = False
    End Sub

    Private Sub dlgSteelStairs_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Top and Left go under the same application key and Dialog section that SaveSettings
        ' uses, as plain integer strings.
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "Top", CStr(Me.Top))
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "Left", CStr(Me.Left))
        ' A failure to unregister is swallowed so that the cleanup steps below still run.
        Try
            Dim oIPRODialog As IPRODialogMgr.IPRODialogMgr = New IPRODialogMgr.IPRODialogMgr
            oIPRODialog.RemoveIPRODialog(m_cIPROSteelStairs.IZBaseApp, Me.Name)
        Catch ex As Exception

        End Try

        ' The interactor is reset on the page before any element is deleted.
        ResetInteractor(m_cIPROSteelStairs.Page)
        ' Deletion happens only when the dialog created a new stair (not editing) and Apply was
        ' never pressed; an edited stair, or one applied at least once, is kept.
        If Not m_bOnEdit Then
            If Not m_bApplyPressed Then
                m_cIPROSteelStairs.DeleteStairAssembly()
            End If
        End If
        ' Unlike the assembly, the preview element is removed on every close, committed or not.
        m_cIPROSteelStairs.DeletePreviewElement()

        Try
            Dim lhwnd As Integer
            ' The frame handle is narrowed to Integer with CInt before it is passed to
            ' apiSetFocus; any error here is ignored because the form is already closed.
            lhwnd = CInt(m_cIPROSteelStairs.IZBaseApp.Frame.HWND)
            apiSetFocus(lhwnd)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Re-syncs the dialog with the stair each time the form regains focus, for example after the
    ''' user moves or reshapes the part in the scene, and sets m_bUpdateNeed if any shown value
    ''' changed.
    ''' </summary>
    Private Sub dlgSteelStairActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Try

            ' Without a preview part there is no stair to read, so the boxes are left as they are.
            If (m_cIPROSteelStairs.PreviewPart Is Nothing) Then Exit Sub

            Dim dblLength As Double

            ' The Or keeps a flag that is already True; a changed placement matrix also counts as
            ' a change.
            m_bUpdateNeed = m_bUpdateNeed Or m_cIPROSteelStairs.IsMatrixPositionChanged()

            ' The preview is re-selected before the values are read.
            verifySelection()

            ' The change test compares text, not numbers: with Precision 2 a stair length of 1500
            ' formats as "1500.00" (no digit grouping, leading zero kept), so a box holding "1500"
            ' counts as changed even though the value is equal.
            If Not (txtLength.Text = FormatNumber(m_cIPROSteelStairs.GetStairLength(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)) Then
                m_bUpdateNeed = True
            End If
            txtLength.Text = FormatNumber(m_cIPROSteelStairs.GetStairLength(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            If Not (txtHeight.Text = FormatNumber(m_cIPROSteelStairs.GetStairHeight(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)) Then
                m_bUpdateNeed = True
            End If
            txtHeight.Text = FormatNumber(m_cIPROSteelStairs.GetStairHeight(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            ' The angle is first rounded to 2 decimals and then padded to Precision digits, e.g.
            ' 33.6901 becomes 33.69 and, with Precision 3, "33.690".
            If Not (txtAngle.Text = FormatNumber(Math.Round(m_cIPROSteelStairs.GetStairAngle(), 2), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)) Then
                m_bUpdateNeed = True
            End If
            txtAngle.Text = FormatNumber(Math.Round(m_cIPROSteelStairs.GetStairAngle(), 2), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            If Not (txtWidth.Text = FormatNumber(m_cIPROSteelStairs.GetStairWidth(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)) Then
                m_bUpdateNeed = True
            End If
            txtWidth.Text = FormatNumber(m_cIPROSteelStairs.GetStairWidth(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            ' The step count is overwritten without a comparison, so a different count alone does
            ' not set m_bUpdateNeed.
            txtSteps.Text = CStr(m_cIPROSteelStairs.GetNumberOfSteps())
            dblLength = m_cIPROSteelStairs.GetRealClimb()
            ' An empty real-climb box (nothing shown yet) is not treated as a change; only a
            ' different non-empty value is.
            If Not (txtStepRealClimb.Text = "") Then
                If Not (txtStepRealClimb.Text = FormatNumber(dblLength, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)) Then
                    m_bUpdateNeed = True
                End If
            End If
            txtStepRealClimb.Text = FormatNumber(dblLength, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            ' With user steps on, the step-climb box mirrors the computed real climb just written;
            ' otherwise it shows the stair's StepClimb property.
            If (ToggleUserSteps.Checked) Then
                txtStepClimb.Text = txtStepRealClimb.Text
            Else
                txtStepClimb.Text = FormatNumber(m_cIPROSteelStairs.StepClimb, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Makes the preview part the selected element: if nothing is selected, or the first selected
    ''' element has a different Id, the selection is cleared, the preview is added and the document
    ''' is updated.
    ''' </summary>
    Private Sub verifySelection()

        Try
            If (m_cIPROSteelStairs.PreviewPart Is Nothing) Then Exit Sub
            Try
                Dim zActiveDoc As interop.ICApiIronCAD.IZSceneDoc
                zActiveDoc = m_cIPROSteelStairs.IZBaseApp.ActiveDoc

                Dim zSelectionMgr As interop.ICApiIronCAD.IZSelectionMgr = zActiveDoc.SelectionMgr
                Dim selElem As interop.ICApiIronCAD.IZElement = Nothing
                Dim oSelected As Object = zSelectionMgr.GetSelectedElements()
                If (oSelected IsNot Nothing) Then
                    ' oSelected is a late-bound Object, so length and the (0) index are resolved
                    ' at run time; any failure falls into the catch below.
                    If (oSelected.length > 0) Then
                        selElem = oSelected(0)
                    End If
                End If
                If (selElem Is Nothing) Then
                    zSelectionMgr.RemoveAllFromSelection()
                    zSelectionMgr.AddElementToSelection(m_cIPROSteelStairs.PreviewPart, True)
                    zActiveDoc.Update()
                Else
                    ' Only the first selected element is checked, so if the preview comes first in
                    ' a larger selection the selection is left unchanged.
                    If (selElem.Id <> m_cIPROSteelStairs.PreviewPart.Id) Then
                        zSelectionMgr.RemoveAllFromSelection()
                        zSelectionMgr.AddElementToSelection(m_cIPROSteelStairs.PreviewPart, True)
                        zActiveDoc.Update()
                    End If
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the steel profile defaults from the LateralSteel section; SteelType defaults to 3 and
    ''' IDNorma to 0, and Val then CInt turns a non-numeric stored text into 0.
    ''' </summary>
    Private Sub GetDefaultSteelSettings()
        m_cIPROSteelStairs.IPROSteelType = CInt(Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "SteelType", CStr(3))))
        m_cIPROSteelStairs.IDNorma = CInt(Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "IDNorma", CStr(0))))
        m_cIPROSteelStairs.SteelNormative = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative", "")
        m_cIPROSteelStairs.SteelUserNormative = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "UserLibFolder", "")
        m_cIPROSteelStairs.SteelDataFile = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "DataFile", "")
        m_cIPROSteelStairs.SteelMaterial = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Material", "")
    End Sub
    ''' <summary>
    ''' Persists the dialog choices and dimensions under the same application key used by
    ''' GetDefaultSteelSettings and FormClosed; combo boxes are stored by SelectedIndex, not by
    ''' text.
    ''' </summary>
    Private Sub SaveSettings()

        ' The checked state is passed through Val and stored as a number string rather than as
        ' "True" or "False".
        SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "PlaceLaterals", CStr(Val(CObj(ToggleLaterals.Checked))))
        SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "IDMeasure", CStr(ComboMeasure.SelectedIndex))
        SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "Placement", CStr(ComboPlacement.SelectedIndex))
        SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "Position", CStr(ComboPosition.SelectedIndex))
        ' With the library toggle off the stored lateral file is cleared; with it on but the drop
        ' button empty, the previously stored file name is left unchanged.
        If Not (ToggleLatLibrary.Checked) Then
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "SelectedLateralFile", "")
        Else
            If Not (dropBtnLateralElement.Text = "") Then
                SaveSetting("IronPROXT-SteelStairs", "Dialog", "SelectedLateralFile", dropBtnLateralElement.Text)
            End If
        End If

        ' Step and landing file names are stored as shown, even when empty.
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "SelectedStepFile", dropBtnStepElement.Text)
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "SelectedLandingFile", dropBtnLandingElement.Text)
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "PlaceLanding", CStr(Val(CObj(ToggleLanding.Checked))))
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingType", CStr(ComboLandingType.SelectedIndex))
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingOffsetPosition", CStr(ComboLandOffset.SelectedIndex))
        ' In millimetre documents the typed text is stored directly, only with commas turned into
        ' dots, so every stored length is a dot-decimal millimetre value.
        If (m_cIPROSteelStairs.LengthUnit = interop.ICApiIronCAD.eZLengthUnit.Z_MILLERMETER) Then
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepDepth", txtDepth.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepThickness", txtStepThickness.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingThickness", txtLandingThickness.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetZ", txtStepZOffset.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepOffset", txtStepOffset.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetY", txtStepYOffset.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepClimb", txtStepClimb.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingDepth", txtLandingDepth.Text.Replace(",", "."))
            ' Landing width is stored only for landing types above index 0; at index 0 the earlier
            ' stored width is kept.
            If (ComboLandingType.SelectedIndex > 0) Then
                SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingWidth", txtLandingWidth.Text.Replace(",", "."))
            End If
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingOffset", txtLandOffset.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralHeight", txtLatHeight.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralWidth", txtLatWidth.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralThickness", txtLatTh.Text.Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralFlangeC", txtLatC.Text.Replace(",", "."))
        Else
            ' In other units each box is parsed with Val (non-numeric text becomes 0) and
            ' converted from page units to millimetres before saving, so the stored values are in
            ' millimetres whatever the document unit.
            Dim dblDepth As Double = Val(txtDepth.Text.Replace(",", "."))
            Dim dblStepThickness As Double = Val(txtStepThickness.Text.Replace(",", "."))
            Dim dblLandingThickness As Double = Val(txtLandingThickness.Text.Replace(",", "."))
            Dim dblLandingDepth As Double = Val(txtLandingDepth.Text.Replace(",", "."))
            Dim dblLandingWidth As Double = Val(txtLandingWidth.Text.Replace(",", "."))
            Dim dblLandOffset As Double = Val(txtLandOffset.Text.Replace(",", "."))
            Dim dblStepOffsetZ As Double = Val(txtStepZOffset.Text.Replace(",", "."))
            Dim dblStepOffset As Double = Val(txtStepOffset.Text.Replace(",", "."))
            Dim dblStepOffsetY As Double = Val(txtStepYOffset.Text.Replace(",", "."))
            Dim dblStepClimb As Double = Val(txtStepClimb.Text.Replace(",", "."))
            Dim dblLateralHeight As Double = Val(txtLatHeight.Text.Replace(",", "."))
            Dim dblLateralWidth As Double = Val(txtLatWidth.Text.Replace(",", "."))
            Dim dblLateralThickness As Double = Val(txtLatTh.Text.Replace(",", "."))
            Dim dblLateralFlangeC As Double = Val(txtLatC.Text.Replace(",", "."))
            Dim zActiveDoc As interop.ICApiIronCAD.IZSceneDoc = m_cIPROSteelStairs.IZBaseApp.ActiveDoc
            Dim oUtils As New IPROUnits(zActiveDoc)

            Dim dblDepthMM As Double = oUtils.ConvertUnits(Nothing, dblDepth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblStepThicknessMM As Double = oUtils.ConvertUnits(Nothing, dblStepThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLandingThicknessMM As Double = oUtils.ConvertUnits(Nothing, dblLandingThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLandingDepthMM As Double = oUtils.ConvertUnits(Nothing, dblLandingDepth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLandingWidthMM As Double = oUtils.ConvertUnits(Nothing, dblLandingWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLandOffsetMM As Double = oUtils.ConvertUnits(Nothing, dblLandOffset, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblStepOffsetZMM As Double = oUtils.ConvertUnits(Nothing, dblStepOffsetZ, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblStepOffsetMM As Double = oUtils.ConvertUnits(Nothing, dblStepOffset, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblStepOffsetYMM As Double = oUtils.ConvertUnits(Nothing, dblStepOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLateralHeightMM As Double = oUtils.ConvertUnits(Nothing, dblLateralHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLateralWidthMM As Double = oUtils.ConvertUnits(Nothing, dblLateralWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLateralThicknessMM As Double = oUtils.ConvertUnits(Nothing, dblLateralThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblStepClimbMM As Double = oUtils.ConvertUnits(Nothing, dblStepClimb, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            Dim dblLateralFlangeCMM As Double = oUtils.ConvertUnits(Nothing, dblLateralFlangeC, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)

            ' Double.ToString follows the current culture, so the Replace turns a comma decimal
            ' separator into a dot to match the millimetre branch.
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepDepth", dblDepthMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepThickness", dblStepThicknessMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingThickness", dblLandingThicknessMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepClimb", dblStepClimbMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingDepth", dblLandingDepthMM.ToString().Replace(",", "."))
            If (ComboLandingType.SelectedIndex > 0) Then
                SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingWidth", dblLandingWidthMM.ToString().Replace(",", "."))
            End If
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LandingOffset", dblLandOffsetMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetZ", dblStepOffsetZMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetY", dblStepOffsetYMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "StepOffset", dblStepOffsetMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralHeight", dblLateralHeightMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralWidth", dblLateralWidthMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralThickness", dblLateralThicknessMM.ToString().Replace(",", "."))
            SaveSetting("IronPROXT-SteelStairs", "Dialog", "LateralFlangeC", dblLateralFlangeCMM.ToString().Replace(",", "."))
        End If
    End Sub
    ''' <summary>
    ''' Tab (Chr 9) or Enter (Chr 13) sends focus to the height box; leaving this box runs its
    ''' Validating handler.
    ''' </summary>
    Private Sub txtRealLength_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRealLength.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtHeight.Focus()
            ' Clearing the selection keeps the next keystroke from replacing the whole text of the
            ' box that just got focus.
            txtHeight.SelectionLength = 0
        End If

    End Sub
    Private Sub txtLength_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLength.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtHeight.Focus()
            txtHeight.SelectionLength = 0
        End If

    End Sub
    Private Sub txtAngle_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAngle.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtHeight.Focus()
            txtHeight.SelectionLength = 0
        End If

    End Sub
    ''' <summary>
    ''' Height and width send focus to each other, so Tab or Enter cycles between these two boxes.
    ''' </summary>
    Private Sub txtHeight_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtHeight.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtWidth.Focus()
            txtWidth.SelectionLength = 0
        End If

    End Sub
    Private Sub txtWidth_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtWidth.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtHeight.Focus()
            txtHeight.SelectionLength = 0
        End If

    End Sub
    ''' <summary>
    ''' Depth, step thickness and step climb form a cycle: depth to thickness, thickness to climb,
    ''' climb back to depth.
    ''' </summary>
    Private Sub txtDepth_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDepth.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtStepThickness.Focus()
            txtStepThickness.SelectionLength = 0
        End If

    End Sub
    Private Sub txtThickness_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStepThickness.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtStepClimb.Focus()
            txtStepClimb.SelectionLength = 0
        End If

    End Sub
    Private Sub txtStepClimb_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStepClimb.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtDepth.Focus()
            txtDepth.SelectionLength = 0
        End If

    End Sub

    ''' <summary>
    ''' The four lateral boxes form a cycle: height, width, thickness, flange C and back to height.
    ''' </summary>
    Private Sub txtLatheight_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLatHeight.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtLatWidth.Focus()
            txtLatWidth.SelectionLength = 0
        End If

    End Sub
    Private Sub txtLatWidth_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLatWidth.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtLatTh.Focus()
            txtLatTh.SelectionLength = 0
        End If

    End Sub
    Private Sub txtLatTh_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLatTh.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtLatC.Focus()
            txtLatC.SelectionLength = 0
        End If

    End Sub
    Private Sub txtLatC_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLatC.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtLatHeight.Focus()
            txtLatHeight.SelectionLength = 0
        End If

    End Sub

    ''' <summary>
    ''' The Z offset leads to the Y offset, and both the Y offset and the plain step offset lead on
    ''' to step climb.
    ''' </summary>
    Private Sub txtStepZOffset_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStepZOffset.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtStepYOffset.Focus()
            txtStepYOffset.SelectionLength = 0
        End If

    End Sub
    Private Sub txtStepYOffset_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStepYOffset.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtStepClimb.Focus()
            txtStepClimb.SelectionLength = 0
        End If

    End Sub
    Private Sub txtStepOffset_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStepOffset.KeyPress

        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtStepClimb.Focus()
            txtStepClimb.SelectionLength = 0
        End If

    End Sub


    ''' <summary>
    ''' Parses the real length (a comma is accepted, e.g. "12,5" becomes 12.5; text Val cannot read
    ''' becomes 0) and sets m_bUpdateNeed even when the value is negative and skipped, unlike the
    ''' other handlers, which exit before setting it.
    ''' </summary>
    Private Sub txtRealLength_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRealLength.Validating

        Dim dblLength As Double

        dblLength = Val(txtRealLength.Text.Replace(",", "."))
        If (dblLength >= 0) Then
            ' A rejected value cancels validation, which keeps focus in the box; an accepted one
            ' is reformatted from what the stair reports.
            If Not (m_cIPROSteelStairs.SetStairRealLength(dblLength)) Then
                e.Cancel = True
            Else
                txtRealLength.Text = FormatNumber(m_cIPROSteelStairs.GetStairRealLength(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            End If
        End If
        m_bUpdateNeed = True

    End Sub
    Private Sub txtLength_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLength.Validating

        Dim dblLength As Double

        dblLength = Val(txtLength.Text.Replace(",", "."))
        ' A negative length leaves without touching the stair or m_bUpdateNeed.
        If (dblLength < 0) Then Exit Sub
        If Not (m_cIPROSteelStairs.SetStairLength(dblLength)) Then
            e.Cancel = True
        Else
            txtLength.Text = FormatNumber(m_cIPROSteelStairs.GetStairLength(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        End If
        m_bUpdateNeed = True

    End Sub

    Private Sub txtHeight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHeight.Validating

        Dim dblHeight As Double

        dblHeight = Val(txtHeight.Text.Replace(",", "."))
        If (dblHeight < 0) Then Exit Sub
        ' Both branches rewrite the box from the stair, so a rejected height reverts to the
        ' stair's current height instead of cancelling and holding focus.
        If Not (m_cIPROSteelStairs.SetStairHeight(dblHeight)) Then
            txtHeight.Text = FormatNumber(m_cIPROSteelStairs.GetStairHeight(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Else
            txtHeight.Text = FormatNumber(m_cIPROSteelStairs.GetStairHeight(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        End If
        m_bUpdateNeed = True

    End Sub
    Private Sub txtWidth_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtWidth.Validating

        Dim dblWidth As Double

        dblWidth = Val(txtWidth.Text.Replace(",", "."))
        If (dblWidth < 0) Then Exit Sub
        ' On success the width box is not reformatted, so it keeps the text as typed.
        If Not (m_cIPROSteelStairs.SetStairWidth(dblWidth)) Then
            e.Cancel = True
        End If
        m_bUpdateNeed = True

    End Sub

    Private Sub txtAngle_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAngle.Validating

        Dim dblAngle As Double

        dblAngle = Val(txtAngle.Text.Replace(",", "."))
        If (dblAngle < 0) Then Exit Sub
        ' An accepted angle changes the stair's height, so the height box is refreshed; the angle
        ' box itself keeps the typed text.
        If Not (m_cIPROSteelStairs.SetStairAngle(dblAngle)) Then
            e.Cancel = True
        Else
            txtHeight.Text = FormatNumber(m_cIPROSteelStairs.GetStairHeight(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        End If
        m_bUpdateNeed = True

    End Sub

    Private Sub txtDepth_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDepth.Validating

        Dim dblDepth As Double

        ' There is no range check here: whatever Val yields, including 0 for unreadable text or a
        ' negative number, goes to SetStepDepth.
        dblDepth = Val(txtDepth.Text.Replace(",", "."))
        m_cIPROSteelStairs.SetStepDepth(dblDepth)
        m_bUpdateNeed = True

    End Sub
    Private Sub txtThickness_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtStepThickness.Validating

        Dim dblThickness As Double

        ' As with depth, step thickness goes to the stair without any range check.
        dblThickness = Val(txtStepThickness.Text.Replace(",", "."))
        m_cIPROSteelStairs.SetStepThickness(dblThickness)
        m_bUpdateNeed = True

    End Sub

    ''' <summary>
    ''' Enforces a minimum lateral height: 60 in millimetre documents, 2.3 in other units.
    ''' </summary>
    Private Sub txtLatHeight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLatHeight.Validating

        Dim dblThickness As Double

        dblThickness = Val(txtLatHeight.Text.Replace(",", "."))
        If (m_cIPROSteelStairs.LengthUnit = interop.ICApiIronCAD.eZLengthUnit.Z_MILLERMETER) Then
            If dblThickness > 0 Then
                ' A value at or above the minimum is assigned to LateralHeight; one below it, or
                ' zero or negative, only resets the box text, so LateralHeight keeps its previous
                ' value. For example "45" in millimetres shows 60 but leaves the stair unchanged.
                If dblThickness >= 60 Then
                    m_cIPROSteelStairs.LateralHeight = dblThickness
                Else
                    txtLatHeight.Text = "60"
                End If
            Else
                txtLatHeight.Text = "60"
            End If
        Else
            If dblThickness > 0 Then
                If dblThickness >= 2.3 Then
                    m_cIPROSteelStairs.LateralHeight = dblThickness
                Else
                    txtLatHeight.Text = "2.3"
                End If
            Else
                txtLatHeight.Text = "2.3"
            End If
        End If
        ' The flag is set whether or not the value was accepted.
        m_bUpdateNeed = True

    End Sub


End Class
