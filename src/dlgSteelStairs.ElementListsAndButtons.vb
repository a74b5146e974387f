' Backs the element and button side of the steel stairs dialog. Text-box Validating handlers parse
' lateral, step and landing values and write them into m_cIPROSteelStairs. Toolbar, drop-down and
' list-view handlers choose library elements and keep view modes and popup sizes in the registry
' through SaveSetting/GetSetting. populateListView fills a list from a folder of .ics files with
' thumbnails. Most edit handlers set m_bUpdateNeed; ConfirmPlacement, called by Apply and OK, does
' nothing unless that flag is set, pushes the remaining control values, runs the placement methods
' and clears the flag.
Imports IPROSteelsC
Imports IPRODialogMgr
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinListView
Imports IPROMain
Imports IPROLibraryData
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports IPROFastenersC
Imports CX_ICAOCommon
Imports System.IO
Imports System.Text
Imports interop.ICApiIronCAD


Partial Public Class dlgSteelStairs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The minimum is 20 in millimetre units and 0.7 otherwise. Out-of-range or non-numeric input
    ''' only resets the text, so LateralWidth keeps its previous value; e.Cancel is never set, so
    ''' focus still leaves. For example, "15" in mm becomes "20" in the box. The reset text reaches
    ''' the object later, when ConfirmPlacement re-reads txtLatWidth for library laterals.
    ''' </summary>
    Private Sub txtLatWidth_Validating(sender As Object, e As CancelEventArgs) Handles txtLatWidth.Validating
        ' Val reads only a period as decimal separator and stops at the first character it can't
        ' parse, so the comma is swapped first: "25,5" gives 25.5, while "abc" gives 0 and takes
        ' the reset branch.
        Dim dVal As Double = Val(txtLatWidth.Text.Replace(",", "."))

        If m_cIPROSteelStairs.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
            If dVal > 0 Then
                If dVal >= 20.0 Then
                    m_cIPROSteelStairs.LateralWidth = dVal
                Else
                    txtLatWidth.Text = "20"
                End If
            Else
                txtLatWidth.Text = "20"
            End If
        Else
            If dVal > 0 Then
                If dVal >= 0.7 Then
                    m_cIPROSteelStairs.LateralWidth = dVal
                Else
                    txtLatWidth.Text = "0.7"
                End If
            Else
                txtLatWidth.Text = "0.7"
            End If
        End If

        ' Set even when the input was rejected, so the next Apply or OK always runs
        ' ConfirmPlacement.
        m_bUpdateNeed = True

    End Sub

    ''' <summary>
    ''' Same pattern as the lateral width: the minimum is 2.0 in millimetres and 0.1 otherwise. A
    ''' rejected value rewrites the text but leaves LateralThickness unchanged.
    ''' </summary>
    Private Sub txtLatTh_Validating(sender As Object, e As CancelEventArgs) Handles txtLatTh.Validating
        Dim dVal As Double = Val(txtLatTh.Text.Replace(",", "."))

        If m_cIPROSteelStairs.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
            If dVal > 0 Then
                If dVal >= 2.0 Then
                    m_cIPROSteelStairs.LateralThickness = dVal
                Else
                    txtLatTh.Text = "2.0"
                End If
            Else
                txtLatTh.Text = "2.0"
            End If
        Else
            If dVal > 0 Then
                If dVal >= 0.1 Then
                    m_cIPROSteelStairs.LateralThickness = dVal
                Else
                    txtLatTh.Text = "0.1"
                End If
            Else
                txtLatTh.Text = "0.1"
            End If
        End If

        m_bUpdateNeed = True

    End Sub

    ''' <summary>
    ''' In millimetres any positive value is stored and anything else resets the box to "25.0". In
    ''' other units any positive value is stored, and zero, negative or unparseable input resets the
    ''' box to "1".
    ''' </summary>
    Private Sub txtLatC_Validating(sender As Object, e As CancelEventArgs) Handles txtLatC.Validating
        Dim dVal As Double = Val(txtLatC.Text.Replace(",", "."))

        If m_cIPROSteelStairs.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
            If dVal > 0 Then
                m_cIPROSteelStairs.LateralFlangeC = dVal
            Else
                txtLatC.Text = "25.0"
            End If
        Else
            If dVal > 0 Then
                If dVal >= 0 Then
                    m_cIPROSteelStairs.LateralFlangeC = dVal
                Else
                    txtLatC.Text = "1"
                End If
            Else
                txtLatC.Text = "1"
            End If
        End If

        m_bUpdateNeed = True
    End Sub

    ''' <summary>
    ''' Step offsets take any number, including zero and negatives; unparseable text becomes 0.
    ''' ConfirmPlacement re-reads all three offset boxes, so these handlers only update the object
    ''' early.
    ''' </summary>
    Private Sub txtStepZOffset_Validating(sender As Object, e As CancelEventArgs) Handles txtStepZOffset.Validating
        Dim dVal As Double = Val(txtStepZOffset.Text.Replace(",", "."))
        m_cIPROSteelStairs.StepOffsetZ = dVal
        m_bUpdateNeed = True
    End Sub

    Private Sub txtStepOffset_Validating(sender As Object, e As CancelEventArgs) Handles txtStepOffset.Validating
        Dim dVal As Double = Val(txtStepOffset.Text.Replace(",", "."))
        m_cIPROSteelStairs.StepOffsetDist = dVal
        m_bUpdateNeed = True
    End Sub

    Private Sub txtStepYOffset_Validating(sender As Object, e As CancelEventArgs) Handles txtStepYOffset.Validating
        Dim dVal As Double = Val(txtStepYOffset.Text.Replace(",", "."))
        m_cIPROSteelStairs.StepOffsetY = dVal
        m_bUpdateNeed = True
    End Sub

    ''' <summary>
    ''' A climb is accepted only if at least two steps fit in the stair height. With a height of
    ''' 3000 and a climb of 1600, Int(1.875) = 1, so the box is restored to the current StepClimb.
    ''' With a climb of 180, Int(16.67) = 16, so it is stored and the resulting real climb is shown.
    ''' Zero, negative or unparseable input changes nothing and leaves the typed text as it is.
    ''' </summary>
    Private Sub txtStepClimb_Validating(sender As Object, e As CancelEventArgs) Handles txtStepClimb.Validating
        Dim dVal As Double = Val(txtStepClimb.Text.Replace(",", "."))
        If dVal > 0 Then
            Dim dStairClimb As Double = m_cIPROSteelStairs.GetStairHeight()
            Dim iSteps As Integer = Int(dStairClimb / dVal)
            If iSteps > 1 Then
                m_cIPROSteelStairs.StepClimb = dVal
                Dim dRealClimb As Double = m_cIPROSteelStairs.GetRealClimb
                ' FormatNumber uses Precision decimals, with a leading zero, no parentheses for
                ' negatives and no digit grouping.
                txtStepRealClimb.Text = FormatNumber(dRealClimb, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            Else
                txtStepClimb.Text = FormatNumber(m_cIPROSteelStairs.StepClimb, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            End If
        End If
        m_bUpdateNeed = True
    End Sub

    ''' <summary>
    ''' Only the Details view needs column fitting and sort indicators. Every view button stores the
    ''' chosen enum under the ViewStep key, so the mode can be restored later.
    ''' </summary>
    Private Sub tsStepListDetails_Click(sender As Object, e As EventArgs) Handles tsStepListDetails.Click
        UltraListViewSteps.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
        UltraListViewSteps.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewSteps.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItemsAndHeader
        UltraListViewSteps.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewStep", UltraListViewSteps.View)
    End Sub
    Private Sub tsStepListIcons_Click(sender As Object, e As EventArgs) Handles tsStepListIcons.Click
        UltraListViewSteps.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.LargeIcons
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewStep", UltraListViewSteps.View)
    End Sub
    Private Sub tsStepListTiles_Click(sender As Object, e As EventArgs) Handles tsStepListTiles.Click
        UltraListViewSteps.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Tile
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewStep", UltraListViewSteps.View)
    End Sub


    ''' <summary>
    ''' Focus moves to the list once it is dropped down, so the keyboard can pick an item at once.
    ''' </summary>
    Private Sub dropBtnStepElement_Click(sender As Object, e As EventArgs) Handles dropBtnStepElement.Click
        dropBtnStepElement.DropDown()
        UltraListViewSteps.Focus()
    End Sub

    ''' <summary>
    ''' Skipped while the list is in a bulk update, so refilling it does not change the model. Only
    ''' the first selected item counts. Its text becomes both the button caption and StepModelName,
    ''' and TimerCloseUp, which the other two lists also use, is enabled. Exceptions are swallowed.
    ''' </summary>
    Private Sub UltraListViewSteps_ItemSelectionChanged(sender As Object, e As ItemSelectionChangedEventArgs) Handles UltraListViewSteps.ItemSelectionChanged
        Try
            If UltraListViewSteps.IsUpdating Then
                Return
            End If

            If e.SelectedItems.Count = 0 Then
                Return
            End If

            Dim node As UltraListViewItem = e.SelectedItems(0)
            dropBtnStepElement.Text = node.Text
            m_cIPROSteelStairs.StepModelName = node.Text
            TimerCloseUp.Enabled = True
            m_bUpdateNeed = True
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Stores the list view's size, not the popup's. The stored values default to 0, so the first
    ''' resize always writes, and later resizes write only the dimension that changed.
    ''' </summary>
    Private Sub PopupContainerStep_AfterDropDownResize(sender As Object, e As EventArgs) Handles PopupContainerStep.AfterDropDownResize
        Dim W, H As Integer
        W = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewStep_W", 0))
        H = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewStep_H", 0))
        If W <> UltraListViewSteps.Width Then SaveSetting("IronPROXT-SteelStairs", "Dialog", "ListViewStep_W", UltraListViewSteps.Width)
        If H <> UltraListViewSteps.Height Then SaveSetting("IronPROXT-SteelStairs", "Dialog", "ListViewStep_H", UltraListViewSteps.Height)

    End Sub
    ''' <summary>
    ''' Mirrors the step list handlers, storing under the ViewLaterals key.
    ''' </summary>
    Private Sub tsLateralListDetails_Click(sender As Object, e As EventArgs) Handles tsLateralListDetails.Click
        UltraListViewLaterals.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
        UltraListViewLaterals.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewLaterals.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItemsAndHeader
        UltraListViewLaterals.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewLaterals", UltraListViewLaterals.View)
    End Sub
    Private Sub tsLateralListIcons_Click(sender As Object, e As EventArgs) Handles tsLateralListIcons.Click
        UltraListViewLaterals.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.LargeIcons
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewLaterals", UltraListViewLaterals.View)
    End Sub
    Private Sub tslateralListTiles_Click(sender As Object, e As EventArgs) Handles tsLateralListTiles.Click
        UltraListViewLaterals.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Tile
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewLaterals", UltraListViewLaterals.View)
    End Sub

    Private Sub dropBtnLateralElement_Click(sender As Object, e As EventArgs) Handles dropBtnLateralElement.Click
        dropBtnLateralElement.DropDown()
        UltraListViewLaterals.Focus()
    End Sub

    ''' <summary>
    ''' Same flow as the step list, but the chosen name goes to LateralModelName.
    ''' </summary>
    Private Sub UltraListViewLaterals_ItemSelectionChanged(sender As Object, e As ItemSelectionChangedEventArgs) Handles UltraListViewLaterals.ItemSelectionChanged
        Try
            If UltraListViewLaterals.IsUpdating Then
                Return
            End If

            If e.SelectedItems.Count = 0 Then
                Return
            End If

            Dim node As UltraListViewItem = e.SelectedItems(0)
            dropBtnLateralElement.Text = node.Text
            m_cIPROSteelStairs.LateralModelName = node.Text
            TimerCloseUp.Enabled = True
            m_bUpdateNeed = True
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same size persistence as the step popup, under the ListViewLateral keys.
    ''' </summary>
    Private Sub PopupContainerLateral_AfterDropDownResize(sender As Object, e As EventArgs) Handles PopupContainerLateral.AfterDropDownResize
        Dim W, H As Integer
        W = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLateral_W", 0))
        H = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLateral_H", 0))
        If W <> UltraListViewLaterals.Width Then SaveSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLateral_W", UltraListViewLaterals.Width)
        If H <> UltraListViewLaterals.Height Then SaveSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLateral_H", UltraListViewLaterals.Height)

    End Sub


    ''' <summary>
    ''' Same size persistence for the landing list, under the ListViewLanding keys.
    ''' </summary>
    Private Sub PopupContainerLanding_AfterDropDownResize(sender As Object, e As EventArgs) Handles PopupContainerLanding.AfterDropDownResize
        Dim W, H As Integer
        W = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLanding_W", 0))
        H = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLanding_H", 0))
        If W <> UltraListViewLanding.Width Then SaveSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLanding_W", UltraListViewLanding.Width)
        If H <> UltraListViewLanding.Height Then SaveSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLanding_H", UltraListViewLanding.Height)

    End Sub


    ''' <summary>
    ''' Builds the steel data file path as library folder + component folder + SteelDataFile. If
    ''' there is no library folder for IDNorma, SteelUserNormative is used when that directory
    ''' exists; otherwise the base stays empty.
    ''' </summary>
    Private Sub PopulateComboMeasure()
        ''---------------------------------------
        ''INIZIALIZZO LA VARIABILI PER LA RICERCA
        ''---------------------------------------
        Dim strLibAppFolder As String = GetLibraryDataFolder(m_cIPROSteelStairs.IDNorma)
        Dim strLibCompFolder As String = GetLibraryCompFolder(0)

        Dim strLibDataFolder As String
        Dim strSteelDataFile As String
        If strLibAppFolder <> "" Then
            ' Adds the separator so that the concatenation below joins cleanly: "C:\Lib" becomes
            ' "C:\Lib\".
            If Not strLibAppFolder.EndsWith("\") Then strLibAppFolder &= "\"
        Else
            Dim strDirUserI As String = m_cIPROSteelStairs.SteelUserNormative
            If Directory.Exists(strDirUserI) Then
                strLibAppFolder = strDirUserI
            End If

        End If


        ' Removes a leading backslash so the join does not give a doubled separator such as
        ' "C:\Lib\\Steel".
        If strLibCompFolder.StartsWith("\") Then strLibCompFolder = strLibCompFolder.Substring(1)


        strLibDataFolder = strLibAppFolder & strLibCompFolder
        strSteelDataFile = strLibDataFolder & m_cIPROSteelStairs.SteelDataFile

        ' The first measure is selected only when populateComboMisure reports success; otherwise
        ' the combo selection is left alone.
        If DataUtils.populateComboMisure(strSteelDataFile, ComboMeasure) Then ComboMeasure.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' The stored Normative is checked whether the dialog closed with OK or not. If it is empty, an
    ''' error is shown and nothing is reloaded.
    ''' </summary>
    Private Sub BtnSettings_Click(sender As Object, e As EventArgs) Handles BtnSettings.Click
        Dim dlgSSetting As New dlgSteelStairsSettings
        dlgSSetting.SteelType = m_cIPROSteelStairs.IPROSteelType

        Dim eRes As System.Windows.Forms.DialogResult = dlgSSetting.ShowDialog
        Dim sNormativa As String = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative", "")
        If sNormativa = "" Then
            MessageBox.Show("Settings are not valid !" & vbCrLf & "Please reselect them...", "IPROSteelChairs", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If eRes = Windows.Forms.DialogResult.OK Then
            ' Defaults are reloaded before the combo is rebuilt, so PopulateComboMeasure reads
            ' m_cIPROSteelStairs after the reload.
            GetDefaultSteelSettings()
            PopulateComboMeasure()
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the lateral options group to match the toggle.
    ''' </summary>
    Private Sub ToggleLaterals_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleLaterals.CheckedChanged
        GroupLateral.Enabled = ToggleLaterals.Checked
        m_bUpdateNeed = True
    End Sub

    ''' <summary>
    ''' Library laterals show their own group and dimension button and disable the landing controls.
    ''' Because ToggleLanding is then disabled, ConfirmPlacement forces PlaceLanding to False.
    ''' </summary>
    Private Sub ToggleLatLibrary_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleLatLibrary.CheckedChanged
        GroupLibLateral.Visible = ToggleLatLibrary.Checked
        dropBtnLatDim.Visible = ToggleLatLibrary.Checked

        ToggleLanding.Enabled = Not ToggleLatLibrary.Checked
        GroupLanding.Enabled = Not ToggleLatLibrary.Checked

        m_bUpdateNeed = True
    End Sub

    ''' <summary>
    ''' Returns at once while m_cIPROSteelStairs is not yet assigned, so a CheckedChanged raised
    ''' before setup does not fail. A landing changes the step count, so txtSteps is refreshed right
    ''' away. Unchecking re-enables ComboPlacement, which landing type 3 locks.
    ''' </summary>
    Private Sub ToggleLanding_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleLanding.CheckedChanged
        If m_cIPROSteelStairs Is Nothing Then Return

        GroupLanding.Enabled = ToggleLanding.Checked

        m_cIPROSteelStairs.PlaceLanding = ToggleLanding.Checked
        txtSteps.Text = m_cIPROSteelStairs.GetNumberOfSteps()

        If Not ToggleLanding.Checked Then
            ComboPlacement.Enabled = True
        End If
        m_bUpdateNeed = True

    End Sub

    ''' <summary>
    ''' Gives focus to the host application's frame window and posts a key-down for virtual-key code
    ''' 121, which is F10 in Win32. Any failure is ignored.
    ''' </summary>
    Private Sub btnTriBall_Click(sender As Object, e As EventArgs) Handles btnTriBall.Click

        Try
            Dim lContainerWnd As Integer = m_cIPROSteelStairs.IZBaseApp.Frame.HWND
            'press tribell window key combination 
            apiSetFocus(lContainerWnd)
            apiPostMessage(lContainerWnd, WM_KEYDOWN, 121, Nothing)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Places pending changes, then removes the preview before closing. m_bApplyPressed is set as
    ''' with Apply.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        SaveSettings()
        ConfirmPlacement()
        m_bApplyPressed = True
        m_cIPROSteelStairs.DeletePreviewElement()

        Me.Close()
    End Sub
    ''' <summary>
    ''' Places the stair and keeps the dialog open. m_bApplyPressed makes a later Cancel remove only
    ''' the preview instead of the whole assembly.
    ''' </summary>
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        SaveSettings()
        ConfirmPlacement()
        m_bApplyPressed = True
    End Sub
    ''' <summary>
    ''' When not editing, a stair that was never applied is deleted completely; after Apply, only
    ''' the preview goes. When editing, Cancel deletes nothing.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If Not m_bOnEdit Then
            If Not m_bApplyPressed Then
                m_cIPROSteelStairs.DeleteStairAssembly()
            Else
                m_cIPROSteelStairs.DeletePreviewElement()
            End If
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns True only when the folder exists and the listing finishes; any other path returns
    ''' the initial False. iLibraryType 1 selects the landing folder, 2 the lateral folder, and any
    ''' other value the steps folder.
    ''' </summary>
    Private Function populateListView(cUltraLV As UltraListView, iLibraryType As Integer) As Boolean
        populateListView = False
        If cUltraLV.Items.Count > 0 Then
            Try
                ' The old images are collected first and disposed only after Items.Clear, so no
                ' item still shows an image while it is being disposed. Their bitmap resources are
                ' freed instead of waiting for the garbage collector.
                Dim oldImages As New System.Collections.Generic.List(Of Image)
                For Each oItem As UltraListViewItem In cUltraLV.Items
                    Dim oImg As Image = TryCast(oItem.Appearance.Image, Image)
                    If oImg IsNot Nothing Then oldImages.Add(oImg)
                Next
                cUltraLV.Items.Clear()
                For Each oImg As Image In oldImages
                    oImg.Dispose()
                Next
            Catch ex As Exception

            End Try
        End If
        Try
            Dim strLCFolder As String
            strLCFolder = GetStairsStepsFolder()
            If iLibraryType = 1 Then
                strLCFolder = GetStairsLandingFolder()

            ElseIf iLibraryType = 2 Then
                strLCFolder = GetStairsLateralFolder()

            End If
            If My.Computer.FileSystem.DirectoryExists(strLCFolder) Then

                Dim dirinfo As DirectoryInfo = New DirectoryInfo(strLCFolder)
                If dirinfo Is Nothing = False Then

                    ' Each .ics file becomes one item whose value is the file name without
                    ' extension. The thumbnail comes from a .jpg with the same base name, if one
                    ' exists.
                    Dim FileC As FileInfo() = dirinfo.GetFiles("*.ics")
                    Dim i As Integer
                    For i = 0 To FileC.Length - 1
                        Dim strItemName As String = System.IO.Path.GetFileNameWithoutExtension(FileC(i).Name)
                        Dim strItemNameJ As String = System.IO.Path.ChangeExtension(FileC(i).FullName, ".jpg")
                        Dim I_item As UltraListViewItem = New UltraListViewItem()
                        I_item.Value = strItemName
                        If System.IO.File.Exists(strItemNameJ) Then
                            ' The image is copied into a new Bitmap and the loaded one is
                            ' disposed, because Bitmap.FromFile keeps the .jpg locked until it is
                            ' disposed.
                            Using imgFile As Image = Bitmap.FromFile(strItemNameJ)
                                I_item.Appearance.Image = New Bitmap(imgFile)
                            End Using
                        Else
                            Try
                                Dim imgItem As Image = Nothing
                                ' Without a .jpg, the host application is asked for a picture of
                                ' the .ics file, and it is converted to a .NET Image. A failure
                                ' leaves the item without an image.
                                Dim obj As stdole.IPictureDisp = m_cIPROSteelStairs.IZBaseApp(FileC(i).FullName)
                                If Not obj Is Nothing Then
                                    imgItem = ConvertImage.Convert(obj)
                                    I_item.Appearance.Image = imgItem
                                End If

                            Catch ex As Exception

                            End Try

                        End If

                        cUltraLV.Items.Add(I_item)

                    Next
                    Return True
                End If
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Skipped entirely when nothing changed since the last placement. The flag is cleared only at
    ''' the very end, so an exception partway through leaves it set and the next Apply tries again.
    ''' </summary>
    Private Sub ConfirmPlacement()

        If m_bUpdateNeed = False Then Exit Sub
        ' With no measure selected, SelectedItem is Nothing and SteelMeasure receives Nothing;
        ' placement and position indexes become -1 in the same case.
        Dim sMeasure As String = ComboMeasure.SelectedItem
        m_cIPROSteelStairs.SteelMeasure = sMeasure

        Dim lLatPlacement As Long = ComboPlacement.SelectedIndex
        m_cIPROSteelStairs.SteelLateralPlacement = lLatPlacement

        Dim lLatPosition As Long = ComboPosition.SelectedIndex
        m_cIPROSteelStairs.SteelLateralPosition = lLatPosition

        ' A disabled landing toggle, as under library laterals, means no landing whatever its
        ' checked state.
        If ToggleLanding.Enabled Then
            m_cIPROSteelStairs.PlaceLanding = ToggleLanding.Checked
        Else
            m_cIPROSteelStairs.PlaceLanding = False
        End If

        If ToggleLaterals.Checked Then
            If Not ToggleLatLibrary.Checked Then

                m_cIPROSteelStairs.PlaceSteelLaterals()

            Else
                ' Library lateral dimensions are re-read from their boxes, and only positive
                ' values overwrite the object. Boxes left at a reset minimum by the validators are
                ' applied here.
                Dim dLateralHeigth As Double = Val(txtLatHeight.Text.Replace(",", "."))
                If dLateralHeigth > 0 Then
                    m_cIPROSteelStairs.LateralHeight = dLateralHeigth
                End If

                Dim dLateralWidth As Double = Val(txtLatWidth.Text.Replace(",", "."))
                If dLateralWidth > 0 Then
                    m_cIPROSteelStairs.LateralWidth = dLateralWidth
                End If

                Dim dLateralTh As Double = Val(txtLatTh.Text.Replace(",", "."))
                If dLateralTh > 0 Then
                    m_cIPROSteelStairs.LateralThickness = dLateralTh
                End If

                Dim dLateralC As Double = Val(txtLatC.Text.Replace(",", "."))
                If dLateralC > 0 Then
                    m_cIPROSteelStairs.LateralFlangeC = dLateralC
                End If

                m_cIPROSteelStairs.LateralModelName = dropBtnLateralElement.Text

                m_cIPROSteelStairs.PlaceLibraryLaterals()

            End If

        Else
            m_cIPROSteelStairs.RemoveLaterals()
        End If


        ' Step offsets are pushed after the lateral work and just before PlaceStepsOnStairs, so
        ' the steps use the current box values.
        Dim dStepZOffset As Double = Val(txtStepZOffset.Text.Replace(",", "."))
        m_cIPROSteelStairs.StepOffsetZ = dStepZOffset

        Dim dStepYOffset As Double = Val(txtStepYOffset.Text.Replace(",", "."))
        m_cIPROSteelStairs.StepOffsetY = dStepYOffset

        Dim dStepOffset As Double = Val(txtStepOffset.Text.Replace(",", "."))
        m_cIPROSteelStairs.StepOffsetDist = dStepOffset

        m_cIPROSteelStairs.PlaceStepsOnStairs()

        m_bUpdateNeed = False

    End Sub

    ''' <summary>
    ''' Tab or Enter moves focus around the landing fields: depth to thickness, thickness to width,
    ''' and width back to depth. SelectionLength 0 keeps the target's text from being highlighted.
    ''' </summary>
    Private Sub txtLandingDepth_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLandingDepth.KeyPress
        If e.KeyChar = ControlChars.Tab Or e.KeyChar = ControlChars.Cr Then
            txtLandingThickness.Focus()
            txtLandingThickness.SelectionLength = 0
        End If
    End Sub
    Private Sub txtLandingthickness_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLandingThickness.KeyPress
        If e.KeyChar = ControlChars.Tab Or e.KeyChar = ControlChars.Cr Then
            txtLandingWidth.Focus()
            txtLandingWidth.SelectionLength = 0
        End If
    End Sub
    Private Sub txtLandingWidth_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLandingWidth.KeyPress
        If e.KeyChar = ControlChars.Tab Or e.KeyChar = ControlChars.Cr Then
            txtLandingDepth.Focus()
            txtLandingDepth.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' From the offset box, Tab or Enter jumps to landing width.
    ''' </summary>
    Private Sub txtLandOffset_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLandOffset.KeyPress
        If e.KeyChar = ControlChars.Tab Or e.KeyChar = ControlChars.Cr Then
            txtLandingWidth.Focus()
            txtLandingWidth.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' The landing must be deeper than the stair depth in txtDepth. With a depth of 1000, 800 is
    ''' refused and e.Cancel keeps focus in the box, while 1200 is stored.
    ''' </summary>
    Private Sub txtLandingDepth_Validating(sender As Object, e As CancelEventArgs) Handles txtLandingDepth.Validating
        Dim dDepth As Double = Val(txtDepth.Text.Replace(",", "."))
        Dim dLandingDepth As Double = Val(txtLandingDepth.Text.Replace(",", "."))

        If dLandingDepth >= 0 And dLandingDepth > dDepth Then
            m_cIPROSteelStairs.LandingDepth = dLandingDepth
            m_bUpdateNeed = True
        Else
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' A positive thickness goes through SetLandingThickness. Any other value is ignored without
    ''' cancelling, so focus still leaves.
    ''' </summary>
    Private Sub txtLandingThickness_Validating(sender As Object, e As CancelEventArgs) Handles txtLandingThickness.Validating
        Dim dThickness As Double = Val(txtLandingThickness.Text.Replace(",", "."))
        If dThickness > 0 Then
            m_cIPROSteelStairs.SetLandingThickness(dThickness)
            m_bUpdateNeed = True
        End If
    End Sub
    ''' <summary>
    ''' The landing must be wider than the stair width in txtWidth; otherwise focus stays in the
    ''' box.
    ''' </summary>
    Private Sub txtLandingWidth_Validating(sender As Object, e As CancelEventArgs) Handles txtLandingWidth.Validating
        Dim dWidth As Double = Val(txtWidth.Text.Replace(",", "."))
        Dim dLandingWidth As Double = Val(txtLandingWidth.Text.Replace(",", "."))
        If dLandingWidth >= 0 And dLandingWidth > dWidth Then
            m_cIPROSteelStairs.LandingWidth = dLandingWidth
            m_bUpdateNeed = True
        Else
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' The offset must leave room inside the extra landing width. With a width of 1000 and a
    ''' landing of 1500, offsets from 0 up to but not including 500 pass, and 500 is refused.
    ''' </summary>
    Private Sub txtLandOffset_Validating(sender As Object, e As CancelEventArgs) Handles txtLandOffset.Validating
        Dim dWidth As Double = Val(txtWidth.Text.Replace(",", "."))
        Dim dLandingWidth As Double = Val(txtLandingWidth.Text.Replace(",", "."))
        Dim dLandOffset As Double = Val(txtLandOffset.Text.Replace(",", "."))
        If dLandOffset >= 0 And dLandingWidth - dWidth - dLandOffset > 0 Then
            m_cIPROSteelStairs.LandingOffset = dLandOffset
            m_bUpdateNeed = True
        Else
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' All offset controls are disabled first and then re-enabled per type. Type 0 fixes the
    ''' landing width and allows ToggleLandingNotLastStep. Type 3 with a landing on enables the
    ''' offset controls, except the text box when ComboLandOffset is 2, and locks ComboPlacement at
    ''' index 0.
    ''' </summary>
    Private Sub ComboLandingType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboLandingType.SelectedIndexChanged
        m_cIPROSteelStairs.LandingType = ComboLandingType.SelectedIndex
        lblOffset.Enabled = False
        lblOffsetX.Enabled = False
        txtLandOffset.Enabled = False
        ComboLandOffset.Enabled = False
        ComboPlacement.Enabled = True

        ToggleLandingNotLastStep.Enabled = False

        If ComboLandingType.SelectedIndex = 0 Then 'same width
            txtLandingWidth.Enabled = False
            ToggleLandingNotLastStep.Enabled = True
        Else
            txtLandingWidth.Enabled = True
        End If

        If ToggleLanding.Checked Then
            If ComboLandingType.SelectedIndex = 3 Then 'Platform with adjoining steps
                lblOffset.Enabled = True
                lblOffsetX.Enabled = True
                txtLandOffset.Enabled = True
                ComboLandOffset.Enabled = True
                If ComboLandOffset.SelectedIndex = 2 Then
                    txtLandOffset.Enabled = False
                End If

                ComboPlacement.SelectedIndex = 0

                ComboPlacement.Enabled = False

            End If
        End If

        ' Shows the preview picture for indexes 0 to 3; any other index keeps the current image.
        Select Case ComboLandingType.SelectedIndex
            Case 0
                PicLanding.Image = My.Resources.Land_001_t
            Case 1
                PicLanding.Image = My.Resources.Land_002_t
            Case 2
                PicLanding.Image = My.Resources.Land_003_t
            Case 3
                PicLanding.Image = My.Resources.Land_004_t

        End Select
        m_bUpdateNeed = True
    End Sub

    Private Sub dropBtnLandingElement_Click(sender As Object, e As EventArgs) Handles dropBtnLandingElement.Click
        dropBtnLandingElement.DropDown()
        UltraListViewLanding.Focus()
    End Sub

    ''' <summary>
    ''' Repeats the Click handler for mouse clicks on the landing drop button.
    ''' </summary>
    Private Sub dropBtnLandingElement_MouseClick(sender As Object, e As MouseEventArgs) Handles dropBtnLandingElement.MouseClick
        dropBtnLandingElement.DropDown()
        UltraListViewLanding.Focus()
    End Sub

    ''' <summary>
    ''' Same flow as the other lists, but the chosen name goes to LandingModelName.
    ''' </summary>
    Private Sub UltraListViewLanding_ItemSelectionChanged(sender As Object, e As ItemSelectionChangedEventArgs) Handles UltraListViewLanding.ItemSelectionChanged
        Try


            If UltraListViewLanding.IsUpdating Then
                Return
            End If

            If e.SelectedItems.Count = 0 Then
                Return
            End If

            Dim node As UltraListViewItem = e.SelectedItems(0)
            dropBtnLandingElement.Text = node.Text

            m_cIPROSteelStairs.LandingModelName = node.Text

            TimerCloseUp.Enabled = True
            m_bUpdateNeed = True
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same Details setup as the other lists, stored under the ViewLanding key.
    ''' </summary>
    Private Sub tsLandingListDetailss_Click(sender As Object, e As EventArgs) Handles tsLandingListDetails.Click
        UltraListViewLanding.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
        UltraListViewLanding.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewLanding.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItemsAndHeader
        UltraListViewLanding.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewLanding", UltraListViewLanding.View)
    End Sub

    Private Sub tsListIcons_Click(sender As Object, e As EventArgs) Handles tsLandingListIcons.Click
        UltraListViewLanding.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.LargeIcons
        SaveSetting("IronPROXT-SteelStairs", "Dialog", "ViewLanding", UltraListViewLanding.View)
    End Sub
End Class
