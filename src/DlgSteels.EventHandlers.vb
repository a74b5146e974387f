' Handles the events of the steel-profile dialog. On load it restores the window position and
' options from the registry and fills the combo boxes, then seeds the fields from one of three
' sources: the steel the new one was dropped onto, the saved settings, or the steel being edited.
' Changing the norm, section type, normative, measure or rounding cascades through populate
' helpers that refill the dependent lists, and the status labels keep the INI and DAT paths so
' that clicking them opens those files in Notepad. Apply rebuilds the shape and puts the dialog
' into edit mode, and OK applies and may then sweep the result along a wire. The state shared
' across handlers is m_bOnInit, m_bOnEdit, m_objShapePart and m_cPlacement; closing deletes the
' previewed shape only while m_bOnEdit is still False.
Imports System.Windows.Forms
Imports ICAOCommon
Imports IPROMain
Imports System.IO
Imports Microsoft.Win32
Imports System.Globalization.CultureInfo
Imports CX_ICAORULE
Partial Public Class dlgSteels
    Inherits System.Windows.Forms.Form


#Region "Form Event Handlers"
    ''' <summary>
    ''' m_bOnInit stays True while the combos are filled, so handlers that test it, such as
    ''' ComboRound_SelectedIndexChanged, skip their work; it is cleared near the end of the main Try
    ''' block.
    ''' </summary>
    Private Sub dlgSteels_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_bOnInit = True 'Dont refresh dialog
        Try
            'retrieve base application
            m_cIZBaseApp = Nothing
            Dim appii = m_objPage.application
            ' Each host lookup has its own Try, so a host without ZIronCADApp still gets the
            ' ZInovateApp fallback; if both fail, m_cIZBaseApp stays Nothing and loading
            ' continues.
            Try
                m_cIZBaseApp = appii.ZIronCADApp
            Catch ex As Exception

            End Try
            Try
                If m_cIZBaseApp Is Nothing Then
                    m_cIZBaseApp = appii.ZInovateApp
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try

        ' Options live under IronPROXT-Steels\Dialog and default to 1; Val turns the stored text
        ' into a number, and any nonzero value checks the box.
        Try

            'customtitles
            populateGridComboWithCustomNames(ComboCustomTitles)
            'Triball
            ToggleTriBallOnExit.Checked = (Val(GetSetting("IronPROXT-Steels", "Dialog", "TriBall", 1)) <> 0)
            ToggleTriBallOnStart.Checked = (Val(GetSetting("IronPROXT-Steels", "Dialog", "TriBallSTart", 1)) <> 0)

            ' The saved position defaults to the form's current Top and Left when nothing has been
            ' stored yet.
            Me.Top = Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top))
            Me.Left = Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left))
            Dim m_iTotW As Integer = 0
            Dim m_iTotH As Integer = 0
            ' Adds up the widths and the heights of every monitor, so two 1920x1080 screens give a
            ' total of 3840 by 2160 whatever their layout.
            For iiX = 0 To Screen.AllScreens.Length - 1
                m_iTotW += Screen.AllScreens(iiX).Bounds.Width
                m_iTotH += Screen.AllScreens(iiX).Bounds.Height
            Next

            ' With that total, a saved Left of 5000 exceeds 3840 and moves to half the primary
            ' screen width (960), while a Top of 1500 stays because it is under 2160.
            If Me.Left > m_iTotW Then
                Me.Left = My.Computer.Screen.Bounds.Width / 2
            End If
            If Me.Top > m_iTotH Then
                Me.Top = My.Computer.Screen.Bounds.Height / 2
            End If
            ' Coordinates left of or above the primary screen origin, such as those from a monitor
            ' placed to its left, are pulled back to that origin.
            If Me.Left < My.Computer.Screen.Bounds.X Then
                Me.Left = My.Computer.Screen.Bounds.X
            End If
            If Me.Top < My.Computer.Screen.Bounds.Y Then
                Me.Top = My.Computer.Screen.Bounds.Y
            End If

            ' These are the starting family and component; the cut-toggle rule further down reads
            ' whatever component value getSettings or updateDialog leaves.
            m_iIDFamily = 0
            m_iIDComponent = 1
            initGridCustom()

            'populate combolists
            ComboPNMode.Items.Add(My.Resources.Resources.SN_PARTNUMBER_AUTO)
            ComboPNMode.Items.Add(My.Resources.Resources.SN_PARTNUMBER_CUSTOM)
            ComboPNMode.Items.Add(My.Resources.Resources.SN_PARTNUMBER_CUSTOM1)
            ComboPNMode.Items.Add(My.Resources.Resources.SN_PARTNUMBER_CUSTOM2)
            ' The item order must match the index cases in ComboPNMode_SelectedIndexChanged, so
            ' selecting index 0 here raises that handler and disables both the description and
            ' part number boxes.
            ComboPNMode.SelectedIndex = 0

            'populating start/end section
            ComboOrientStart.Items.Add(My.Resources.Resources.ORIENT_0)
            ComboOrientStart.Items.Add(My.Resources.Resources.ORIENT_1)
            ComboOrientStart.Items.Add(My.Resources.Resources.ORIENT_2)
            ComboOrientStart.Items.Add(My.Resources.Resources.ORIENT_3)
            ComboOrientStart.SelectedIndex = 0

            ' Both ends get the same four orientation entries, so an orientation index means the
            ' same thing on either end when tapers are swapped below.
            ComboOrientEnd.Items.Add(My.Resources.Resources.ORIENT_0)
            ComboOrientEnd.Items.Add(My.Resources.Resources.ORIENT_1)
            ComboOrientEnd.Items.Add(My.Resources.Resources.ORIENT_2)
            ComboOrientEnd.Items.Add(My.Resources.Resources.ORIENT_3)
            ComboOrientEnd.SelectedIndex = 0

            ' With an expired license the data tab is replaced by the notice panel, and the
            ' features that depend on the license are switched off before any data is loaded.
            If m_bLicenseExpired Then
                TabData.Visible = False
                PanelLicExpired.Left = 0
                PanelLicExpired.Visible = True
                ' Mode 1 enables both the description and part number boxes for manual entry.
                ComboPNMode.SelectedIndex = 1
                dropBtnEnds.Enabled = False
                btnTriBall.Enabled = False
                ToggleCreateJTAttach.Enabled = False
                ToggleCreateJTAttach.Checked = False

                btnTop.Enabled = False
                BtnTop1.Enabled = False
                btnTop2.Enabled = False
                ' When both product checks pass, the Normalia name wins because its check runs
                ' last; "%s" in the label text is replaced by the chosen name.
                Dim sAppName As String = "IronPROXT"
                If Utils.IsICMechanical() Then sAppName = "IronCAD-Mechanical"
                If Utils.IsICNormalia() Then sAppName = "IC-Normalia"
                lblLicExpired.Text = lblLicExpired.Text.Replace("%s", sAppName)
            End If

            'populate combonorme
            If populateComboNorme(ComboNorma) Then
                ' If populateComboNorme returns False, none of the seeding below runs, but the
                ' shape is still selected in the scene afterwards.
                ComboNorma.SelectedIndex = 0

                'populate combomisure
                If Not m_bOnEdit Then
                    If Not m_bLicenseExpired Then
                        ' A steel placed over an existing shape inherits that shape's profile when
                        ' the shape is itself a steel; otherwise the saved settings are used.
                        If Not m_cPlacement.TShapeOverDrop Is Nothing Then
                            If Not isIPROSteel(m_cPlacement.TShapeOverDrop.instanceshape) Then
                                getSettings()
                            Else
                                ' The wrapper only feeds updateDialog and is released right after,
                                ' so m_cCompToEdit does not keep pointing at the target shape.
                                m_cCompToEdit = New IPROSteels(m_cPlacement.TShapeOverDrop.instanceshape)
                                If Not (m_cCompToEdit.ShapePart Is Nothing) Then
                                    ' Attaching at the start keeps both tapers only for attach
                                    ' point 0; any other point clears them.
                                    If m_cPlacement.AttachedToStart Then
                                        If m_cPlacement.OverDropAttachPointIndex = 0 Then
                                        Else
                                            m_cCompToEdit.StartTaperAngle = 0
                                            m_cCompToEdit.EndTaperAngle = 0
                                        End If
                                    End If
                                    If m_cPlacement.AttachedToEnd Then
                                        ' Attaching at the end of point 1 swaps the two ends, and
                                        ' orientations 1 and 3 trade places for the new start. For
                                        ' example, start 30 with orientation 1 and end 45 with
                                        ' orientation 3 become start 45 with orientation 1 and end
                                        ' 30 with orientation 1.
                                        If m_cPlacement.OverDropAttachPointIndex = 1 Then
                                            Dim dAngle As Double = m_cCompToEdit.StartTaperAngle
                                            Dim iOrient As Integer = m_cCompToEdit.StartTaperOrientation
                                            m_cCompToEdit.StartTaperAngle = m_cCompToEdit.EndTaperAngle
                                            If m_cCompToEdit.EndTaperOrientation = 3 Then
                                                m_cCompToEdit.StartTaperOrientation = 1
                                            Else
                                                If m_cCompToEdit.EndTaperOrientation = 1 Then
                                                    m_cCompToEdit.StartTaperOrientation = 3
                                                Else
                                                    m_cCompToEdit.StartTaperOrientation = m_cCompToEdit.EndTaperOrientation
                                                End If
                                            End If
                                            m_cCompToEdit.EndTaperAngle = dAngle
                                            m_cCompToEdit.EndTaperOrientation = iOrient
                                        Else
                                            'Same Part
                                            m_cCompToEdit.StartTaperAngle = 0
                                            m_cCompToEdit.EndTaperAngle = 0
                                        End If
                                    End If
                                    ' A drop attached to neither end gets no tapers, and the top
                                    ' buttons are disabled.
                                    If (Not m_cPlacement.AttachedToStart) And (Not m_cPlacement.AttachedToEnd) Then
                                        m_cCompToEdit.StartTaperAngle = 0
                                        m_cCompToEdit.EndTaperAngle = 0
                                        btnTop.Enabled = False
                                        BtnTop1.Enabled = False
                                        btnTop2.Enabled = False
                                    End If
                                    updateDialog()
                                    m_cCompToEdit = Nothing
                                Else
                                    getSettings()
                                End If
                            End If
                        Else
                            ' Without a shape under the drop there is nothing to align to, so the
                            ' top buttons are disabled and the saved settings fill the dialog.
                            btnTop.Enabled = False
                            BtnTop1.Enabled = False
                            btnTop2.Enabled = False
                            getSettings()
                        End If
                    Else
                        getSettings()
                        ' getSettings may restore the saved part number mode and JT attach option,
                        ' so the expired-license limits are applied again after it.
                        If m_bLicenseExpired Then
                            ComboPNMode.SelectedIndex = 1
                            ToggleCreateJTAttach.Checked = False
                        End If
                    End If

                    ' Cut options exist only for components 1 to 6 and 19; for any other component
                    ' they are also unchecked, not just disabled, and the tolerance box is hidden.
                    If ((m_iIDComponent >= 1) And (m_iIDComponent <= 6)) Or (m_iIDComponent = 19) Then
                        ToggleCutEnd.Enabled = True
                        ToggleCutStart.Enabled = True
                        txtCutToll.Visible = True
                        lblCutToll.Visible = True
                    Else
                        ToggleCutEnd.Enabled = False
                        ToggleCutStart.Enabled = False
                        ToggleCutStart.Checked = False
                        ToggleCutEnd.Checked = False
                        txtCutToll.Visible = False
                        lblCutToll.Visible = False
                    End If

                    ' Called directly so the measure and material lists and the status labels are
                    ' filled even when setting the index raised no change event.
                    ComboNormative_SelectedIndexChanged(Nothing, Nothing)
                    updateComponent()
                Else
                    ' In edit mode the existing steel's data is shown, and ComboEditMode appears
                    ' with its first entry selected.
                    btnTop.Enabled = False
                    BtnTop1.Enabled = False
                    btnTop2.Enabled = False

                    ComboEditMode.Visible = True
                    ComboEditMode.SelectedIndex = 0

                    getTaperSettings()
                    updateDialog()
                    populateComboSelectedMaterial()
                End If
            End If

            ' Runs on every path, whether or not the norms loaded, so the working shape is the
            ' current selection when the dialog appears.
            SelectShapeInScene(m_objShapePart)

            If Not m_bLicenseExpired Then
                If Not m_bOnEdit Then
                    'extruded triball attach view 
                    If ToggleTriBallOnStart.Checked Then
                        ' TriBall opens at start only for a new steel on a valid license when the
                        ' saved option is set.
                        btnTriBall_Click(Nothing, Nothing)
                    End If
                    ' The place-along-wire option is offered only when the wire is valid for a
                    ' sweep; btnOk_Click acts on it only while it is visible.
                    If (m_cPlacement.PlacedOnWire) Then
                        If (m_cPlacement.IsWireValidForSweep()) Then
                            TogglePlaceAlongWire.Visible = True
                        End If
                    End If
                End If
            End If
            m_bOnInit = False

            ' The grid editor combos start hidden and are hidden again whenever Apply runs.
            ComboCustomTitles.Visible = False
            ComboCustomValues.Visible = False

        Catch exc As Exception
            ' After an initialisation failure, Apply, OK and TriBall are disabled, leaving Cancel
            ' as the way out; m_bOnInit is not cleared on this path.
            MessageBox.Show(My.Resources.Resources.MSG_INIT_ERROR, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
            btnApply.Enabled = False
            btnOk.Enabled = False
            btnTriBall.Enabled = False
        End Try
    End Sub

    Private Sub dlgSteels_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not m_objShapePart Is Nothing Then
                Dim m_IIcad As Object 'apiIPGCAD
                m_IIcad = m_objShapePart.page
                ' A shape that never reached edit mode, meaning Apply was never clicked, is a
                ' preview and is deleted along with the dialog's references to it.
                If Not m_bOnEdit Then
                    Try
                        Dim cSceneUtils As New ICAOCommon.SceneUtils
                        cSceneUtils.DeleteShape(m_objShapePart)
                        cSceneUtils = Nothing

                        m_cCompToEdit = Nothing
                        m_cPlacement = Nothing
                        m_objShapePart = Nothing
                        m_cIZElement = Nothing
                        ResetInteractor(m_IIcad)
                    Catch ex As Exception

                    End Try
                End If
                Try
                    ' The page was captured before the references were cleared, so focus can still
                    ' return to the host window. The interactor is reset unless TriBall should
                    ' stay active on exit, so a preview may see the reset twice.
                    Dim iHWND As Integer = m_IIcad.application.HWND
                    apiSetFocus(iHWND)
                    If Not ToggleTriBallOnExit.Checked Then
                        ResetInteractor(m_IIcad)
                    End If
                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Re-checks the selection whenever the dialog regains focus, the same check as on mouse entry.
    ''' </summary>
    Private Sub dlgSteels_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            If Not m_objShapePart Is Nothing Then
                verifySelection()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ToggleTriBall_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleTriBallOnExit.CheckedChanged
        ' Stored through Val of the checkbox state, which the load code reads back as nonzero for
        ' checked.
        SaveSetting("IronPROXT-Steels", "Dialog", "TriBall", Val(ToggleTriBallOnExit.Checked))
    End Sub
    Private Sub ToggleTriBallOnStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleTriBallOnStart.CheckedChanged
        SaveSetting("IronPROXT-Steels", "Dialog", "TriBallStart", Val(ToggleTriBallOnStart.Checked))
    End Sub

    'when the mouse enters in the dialog, it verifies the selected steels
    Private Sub dlgSteels_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.MouseEnter, btnApply.MouseEnter, btnOk.MouseEnter
        verifySelection()
    End Sub

    ''' <summary>
    ''' Keeps the scene selection tied to the dialog. In edit mode, picking another steel switches
    ''' the dialog to that steel. In any other case the working shape is reselected, and the dialog
    ''' closes if that throws.
    ''' </summary>
    Private Sub verifySelection()
        Try
            If m_objShapePart Is Nothing Then Exit Sub
            Dim m_IIcad = m_objShapePart.page

            If m_bOnEdit Then
                ' SelectedItems is one-based, so Item(1) is the first selected shape.
                If m_IIcad.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triShape).Count > 0 Then
                    Dim m_iitem As Object = m_IIcad.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triShape).Item(1)

                    If m_iitem IsNot m_objShapePart Then
                        ' A different steel becomes the edited part: a fresh IPROSteels wrapper is
                        ' built for it and updateDialog reloads every field.
                        If isIPROSteel(m_iitem) Then
                            m_objShapePart = m_iitem
                            m_cCompToEdit = Nothing
                            m_cCompToEdit = New IPROSteels(m_objShapePart)
                            updateDialog()
                        Else
                            Try
                                SelectShapeInScene(m_objShapePart)
                            Catch ex As Exception
                                Close()
                            End Try
                        End If
                    End If
                Else
                    Try
                        SelectShapeInScene(m_objShapePart)
                    Catch ex As Exception
                        Close()
                    End Try
                End If
            Else
                Try
                    ' In create mode the preview shape is always forced back as the selection,
                    ' even when the user picked something else.
                    If m_IIcad.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triShape).Count = 0 Then
                        SelectShapeInScene(m_objShapePart)
                    Else
                        If m_IIcad.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triShape).Item(1) IsNot m_objShapePart Then
                            SelectShapeInScene(m_objShapePart)
                        End If
                    End If
                Catch ex As Exception
                    Close()
                End Try
            End If
        Catch ex As Exception
            Close()
        End Try
    End Sub

#End Region

#Region "Type Group Event Handlers"

    ''' <summary>
    ''' One handler serves all nineteen section-type buttons, each identified by its Tag.
    ''' </summary>
    Private Sub OptSSteels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptS5.CheckedChanged, OptS4.CheckedChanged, OptS3.CheckedChanged, OptS2.CheckedChanged, OptS1.CheckedChanged, OptS0.CheckedChanged, OptS12.CheckedChanged, OptS13.CheckedChanged, OptS11.CheckedChanged, OptS10.CheckedChanged, OptS9.CheckedChanged, OptS8.CheckedChanged, OptS6.CheckedChanged, OptS7.CheckedChanged, OptS14.CheckedChanged, OptS18.CheckedChanged, OptS17.CheckedChanged, OptS16.CheckedChanged, OptS15.CheckedChanged

        Dim m_OBJ As RadioButton = CType(sender, RadioButton)

        ' Events raised before the button has been created, or by the button being unchecked, are
        ' ignored, so only the newly checked button drives the update.
        If m_OBJ.Created Then
            If m_OBJ.Checked Then
                ' The Tag holds the component ID, which is also copied to the dropdown together
                ' with the button image so the closed dropdown shows the choice.
                m_iIDComponent = Val(m_OBJ.Tag)
                dropBtnSteel.Appearance.Image = m_OBJ.Image
                dropBtnSteel.Tag = m_OBJ.Tag
                populateComboNormative()
                dropBtnSteel.CloseUp()

                ' Same cut-option rule as in the load handler: only components 1 to 6 and 19 allow
                ' cut ends.
                If (m_iIDComponent >= 1) And (m_iIDComponent <= 6) Or (m_iIDComponent = 19) Then
                    ToggleCutEnd.Enabled = True
                    ToggleCutStart.Enabled = True
                    txtCutToll.Visible = True
                    lblCutToll.Visible = True
                Else
                    ToggleCutEnd.Enabled = False
                    ToggleCutStart.Enabled = False
                    ToggleCutStart.Checked = False
                    ToggleCutEnd.Checked = False
                    txtCutToll.Visible = False
                    lblCutToll.Visible = False
                End If
            End If
        End If
    End Sub

#End Region

#Region "Command Botton Event Handlers"

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub
    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        ' Shows license information from IronPROXT.lic in the application folder; the version
        ' string uses major, minor and revision, for example 3.2.5, without the build number.
        Dim m_iplic As New IPROLic(m_cIZElement.Application)
        m_iplic.showInformations(GetAppFolder() & "\IronPROXT.lic", My.Application.Info.Title, _
                                       My.Application.Info.Version.Major & "." & _
                                       My.Application.Info.Version.Minor & "." & _
                                       My.Application.Info.Version.Revision)
        m_iplic = Nothing
    End Sub

#End Region

#Region "Norm Combobox Event Handlers"

    Private Sub ComboNorma_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboNorma.SelectedIndexChanged
        ' The norm ID is simply the combo index, so the order of ComboNorma's items matters.
        m_iIDNorma = ComboNorma.SelectedIndex
        populateComboNormative()

        Dim dataFolder As String = GetLibraryDataFolder(m_iIDNorma)
        Dim m_sINIFilename As String = GetLibraryINIFile(m_iIDFamily)
        Dim m_sINIFilenameWithPath As String

        ' A configured library folder gets a trailing backslash; without one, the per-norm user
        ' folder Norme\User\<norm name>\ is used if it exists, and if not the INI name stays
        ' relative.
        If dataFolder <> "" Then
            If Not dataFolder.EndsWith("\") Then
                dataFolder = dataFolder + "\"
            End If
        Else
            Dim userfolder As String = GetNormeFolder() + "Norme\User\" & ComboNorma.SelectedItem & "\"
            If Directory.Exists(userfolder) Then
                dataFolder = userfolder
            End If
        End If
        m_sINIFilenameWithPath = dataFolder + m_sINIFilename
        StatusLabel.ToolTipText = dataFolder + m_sINIFilename

        ' Component i enables button OptS(i-1), so component 1 maps to OptS0 and component 19 to
        ' OptS18, according to whether the INI lists it.
        For i As Integer = 1 To 19
            Dim bAvail As Boolean = DataUtils.verifyComponentIsAvailable(m_sINIFilenameWithPath, i)
            Select Case i
                Case 1
                    OptS0.Enabled = bAvail

                Case 2
                    OptS1.Enabled = bAvail

                Case 3
                    OptS2.Enabled = bAvail
                Case 4
                    OptS3.Enabled = bAvail
                Case 5
                    OptS4.Enabled = bAvail
                Case 6
                    OptS5.Enabled = bAvail
                Case 7
                    OptS6.Enabled = bAvail
                Case 8
                    OptS7.Enabled = bAvail
                Case 9
                    OptS8.Enabled = bAvail
                Case 10
                    OptS9.Enabled = bAvail
                Case 11
                    OptS10.Enabled = bAvail
                Case 12
                    OptS11.Enabled = bAvail
                Case 13
                    OptS12.Enabled = bAvail
                Case 14
                    OptS13.Enabled = bAvail
                Case 15
                    OptS14.Enabled = bAvail
                Case 16
                    OptS15.Enabled = bAvail
                Case 17
                    OptS16.Enabled = bAvail
                Case 18
                    OptS17.Enabled = bAvail
                Case 19
                    OptS18.Enabled = bAvail
            End Select
        Next


    End Sub

    ''' <summary>
    ''' Refills the measures and materials first, then shows the selected entry's description and
    ''' works out its DAT path.
    ''' </summary>
    Private Sub ComboNormative_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboNormative.SelectedIndexChanged
        'popola le misure
        populateComboMisure()
        populateComboNormativeMaterial()
        ' ComboNormative's items are NormativeData objects, and their FileDim names the dimension
        ' file.
        Dim m As NormativeData = ComboNormative.SelectedItem
        StatusLabel.Text = m.Description
        Try
            'looking for the dat file
            Dim m_sdatPath As String = GetLibraryDataFolder(m_iIDNorma)
            If m_sdatPath <> "" Then
                If Not m_sdatPath.EndsWith("\") Then
                    m_sdatPath = m_sdatPath + "\"
                End If
            Else
                Dim userfolder As String = GetNormeFolder() + "Norme\User\" & ComboNorma.SelectedItem & "\"
                If Directory.Exists(userfolder) Then
                    m_sdatPath = userfolder
                End If
            End If

            Dim m_sLibFolder As String = GetLibraryCompFolder(m_iIDFamily)
            ' The leading backslash is dropped because the data folder already ends with one; a
            ' component folder of \X\ becomes X\.
            If m_sLibFolder.StartsWith("\") Then
                m_sLibFolder = m_sLibFolder.Substring(1)
            End If
            Dim m_sDATFile As String = m_sdatPath & m_sLibFolder & m.FileDim
            ' Only the tooltip stores the path, and StatusLabelDatFile_Click reads it back from
            ' there.
            StatusLabelDatFile.ToolTipText = m_sDATFile
        Catch ex As Exception

        End Try

    End Sub

    Private Sub StatusLabelDatFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusLabelDatFile.Click
        If My.Computer.FileSystem.FileExists(StatusLabelDatFile.ToolTipText) Then
            Try
                Dim startInfo As New ProcessStartInfo("notepad.exe")
                startInfo.Arguments = StatusLabelDatFile.ToolTipText
                ' If the user declines elevation or Notepad cannot start, the exception is
                ' swallowed and nothing opens.
                startInfo.Verb = "runas" 'requests elevation
                Process.Start(startInfo)
            Catch ex As Exception

            End Try
        End If


    End Sub

    Private Sub StatusLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusLabel.Click
        'gets the folder from the dropdown selection
        Dim m_sPath As String = ""
        m_sPath = GetLibraryDataFolder(m_iIDNorma)
        If m_sPath <> "" Then
            If Not m_sPath.EndsWith("\") Then
                m_sPath = m_sPath + "\"
            End If
        Else
            Dim userfolder As String = GetNormeFolder() + "Norme\User\" & ComboNorma.SelectedItem & "\"
            If Directory.Exists(userfolder) Then
                m_sPath = userfolder
            End If
        End If

        'gets the INI filename
        Dim m_sIniFile As String = GetLibraryINIFile(0)
        ' Uses the same folder resolution as the norm handler, but the INI is looked up for family
        ' 0 and opened only if the file exists.
        If My.Computer.FileSystem.FileExists(m_sPath & m_sIniFile) Then
            Try
                Dim startInfo As New ProcessStartInfo("notepad.exe")
                startInfo.Arguments = m_sPath & m_sIniFile
                startInfo.Verb = "runas" 'requests elevation
                Process.Start(startInfo)
            Catch ex As Exception

            End Try
        End If
    End Sub

#End Region

#Region "Measure/Material Group Event Handlers"

    Private Sub ComboMeasure_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboMeasure.SelectedIndexChanged
        ' Picking a measure clears its not-found marker and error, then refills the thicknesses
        ' that depend on it.
        lblCodeNotFound.Visible = False
        ErrorProvider.SetError(ComboMeasure, "")
        populateComboThickness()
    End Sub

    Private Sub ComboThickness_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboThickness.SelectedIndexChanged
        lblThicknessNotFound.Visible = False
        ErrorProvider.SetError(ComboThickness, "")
    End Sub

    ''' <summary>
    ''' The length box rounded to the chosen number of decimals (the item index), as getSettings
    ''' rounds it.
    ''' </summary>
    Private Sub ComboRound_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboRound.SelectedIndexChanged
        If m_bOnInit Or ComboRound.SelectedIndex < 0 Then Exit Sub
        ' Commas become dots because Val only reads a dot as the decimal separator; "12,3456" with
        ' index 2 becomes 12.35 and is shown as "12.35".
        txtLength.Text = Math.Round(CDec(Val(txtLength.Text.Replace(",", "."))), ComboRound.SelectedIndex).ToString.Replace(",", ".")
    End Sub

    ''' <summary>
    ''' Puts the length of the wire edge into the length box while a steel dropped on a wire is
    ''' placed, else the steel's real length (its extrude's height, which the size box handles may
    ''' have changed).
    ''' </summary>
    Private Sub btnCalcLen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcLen.Click
        Try
            Dim dLength As Double = 0
            ' The wire length applies only while a new steel is being placed on a wire; in every
            ' other case the shape's own length is used.
            If Not m_bOnEdit AndAlso m_cPlacement IsNot Nothing AndAlso m_cPlacement.PlacedOnWire Then
                dLength = m_cPlacement.WireLength
            ElseIf Not m_objShapePart Is Nothing Then
                dLength = New IPROSteels(m_objShapePart).Length
            End If
            ' A zero or negative length, including when there is no shape, leaves the box
            ' unchanged.
            If dLength <= 0 Then Exit Sub
            ' With rounding index 1, a length of 250.46 becomes 250.5.
            If ComboRound.SelectedIndex >= 0 Then dLength = Math.Round(dLength, ComboRound.SelectedIndex)
            txtLength.Text = dLength.ToString.Replace(",", ".")
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "CheckBox Event Handlers"

    Private Sub TogglePNPrefix_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TogglePNPrefix.CheckedChanged
        txtBOMPrefix.Enabled = TogglePNPrefix.Checked
    End Sub
    Private Sub ToggleUserNamePrefix_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToggleUserNamePrefix.CheckedChanged
        txtUserNamePrefix.Enabled = ToggleUserNamePrefix.Checked
    End Sub

#End Region

#Region "OEM Group Event Handlers"

    ''' <summary>
    ''' Mode 0 locks both boxes, 1 opens both, 2 opens only the description and 3 only the part
    ''' number; a disabled box is shown with a WhiteSmoke background.
    ''' </summary>
    Private Sub ComboPNMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboPNMode.SelectedIndexChanged

        If ComboPNMode.SelectedIndex = 0 Then
            txtDescr.Enabled = False
            txtPN.Enabled = False
            txtDescr.BackColor = System.Drawing.Color.WhiteSmoke
            txtPN.BackColor = System.Drawing.Color.WhiteSmoke
        ElseIf ComboPNMode.SelectedIndex = 1 Then
            txtDescr.Enabled = True
            txtPN.Enabled = True
            txtDescr.BackColor = System.Drawing.Color.White
            txtPN.BackColor = System.Drawing.Color.White
        ElseIf ComboPNMode.SelectedIndex = 2 Then
            txtDescr.Enabled = True
            txtPN.Enabled = False
            txtDescr.BackColor = System.Drawing.Color.White
            txtPN.BackColor = System.Drawing.Color.WhiteSmoke
        ElseIf ComboPNMode.SelectedIndex = 3 Then
            txtDescr.Enabled = False
            txtPN.Enabled = True
            txtDescr.BackColor = System.Drawing.Color.WhiteSmoke
            txtPN.BackColor = System.Drawing.Color.White
        End If

    End Sub

#End Region

    Private Sub ToggleStartSection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleStartSection.CheckedChanged
        ' The angle label, orientation and angle box for each end follow that end's checkbox
        ' together.
        lblAngleS.Enabled = ToggleStartSection.Checked
        ComboOrientStart.Enabled = ToggleStartSection.Checked
        txtAngleStart.Enabled = ToggleStartSection.Checked
    End Sub

    Private Sub ToggleEndSection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleEndSection.CheckedChanged
        lblAngleE.Enabled = ToggleEndSection.Checked
        ComboOrientEnd.Enabled = ToggleEndSection.Checked
        txtAngleEnd.Enabled = ToggleEndSection.Checked
    End Sub

#Region "Final Button"

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        'first updates (so we have a updated object)
        btnApply_Click(btnApply, New EventArgs)
        'if isset the "place along wire" option, verifies the object and calls the methods
        If TogglePlaceAlongWire.Visible Then
            ' Apply has already run, so the sweep works on the updated component; nothing is swept
            ' unless the option was shown and checked.
            If TogglePlaceAlongWire.Checked Then
                Try
                    ' A failed sweep is reported to the user. The applied profile stays, and the
                    ' dialog still closes.
                    m_cPlacement.PlaceSteelsOnWire(m_cCompToEdit)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
        Close() 'closes the dialog
    End Sub

    ''' <summary>
    ''' Each Apply rebuilds the shape from the dialog fields, then switches to edit mode so the
    ''' shape survives closing and later applies update the same part.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        'updates geometry
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
        ' The grid editor combos are hidden and the grid selection cleared so no pending cell edit
        ' is shown while the component is rebuilt.
        GridCustom.ClearSelection()
        updateComponent()

        m_bOnEdit = True
        ' m_iIDCurrentComponent records the component type that was last applied.
        m_iIDCurrentComponent = m_iIDComponent

        'saves settings
        saveSettings()

    End Sub

#End Region

End Class
