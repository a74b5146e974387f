' Keeps the railing dialog's parameter grid, element list views and saved settings in step with
' the railing object held in m_cIPRORailings. An edit in the grid's value column is checked as
' numeric and passed to SetRailingAssemblyParameter. Each row's Tag holds the last accepted value,
' so a rejected edit can be put back. populateListView fills a list view from the .ics files of
' one library folder, taking thumbnails from a matching .jpg or from the railing application, and
' the library-settings handler refills four lists and resets each model name to the first file
' found. initGridParams must lay out the columns before the validation handlers can rely on column
' 0 for the key and column 1 for the value.
Partial Public Class dlgRailings
    Inherits System.Windows.Forms.Form

    'Railings COM interface

#Region "Grid Params"
    ''' <summary>
    ''' A click on the read-only parameter name moves the current cell to the value in the same row,
    ''' and EditOnEnter then opens it for editing. A click on the column header gives a row index of
    ''' -1, so Rows(-1) throws and the Catch ignores it.
    ''' </summary>
    Private Sub GridParams_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridParams.CellClick
        Try
            If (e.ColumnIndex = 0) Then
                GridParams.CurrentCell = GridParams.Rows(e.RowIndex).Cells(1)
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    Private Sub GridParams_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridParams.CellValidated
        Exit Sub
    End Sub
    ''' <summary>
    ''' Runs before a value cell commits. It forwards a changed numeric value to the railing object
    ''' and blocks the edit if the text is not numeric or the railing object refuses it.
    ''' </summary>
    Private Sub GridParams_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles GridParams.CellValidating
        Try
            If (e.ColumnIndex = 1) Then
                'Get the Railing Param Key and new Value on grid
                Dim strKey As String = GridParams.Rows(e.RowIndex).Cells(0).Value
                'Get the Old Value
                Dim strCurrValue As String = GridParams.Rows(e.RowIndex).Tag.ToString()
                ' Val reads only a period as the decimal point, so "1,5" becomes "1.5" and is read
                ' as 1.5 instead of 1.
                Dim strNewValue As String = e.FormattedValue.ToString().Replace(",", ".")
                If IsNumericString(strNewValue) Then
                    ' The comparison is on text, so a value stored as 1.2 and typed as "1.20"
                    ' still counts as a change and is sent to the railing object.
                    If strCurrValue <> strNewValue Then
                        ' The row Tag is moved to the new value only when the railing object
                        ' accepts it. If the call returns False, the cell is restored to the
                        ' last accepted value held in the Tag.
                        If m_cIPRORailings.SetRailingAssemblyParameter(strKey, Val(strNewValue)) Then
                            'Update of parameter on Un-managed railing DLL was successfull, change the Grid value
                            GridParams.Rows(e.RowIndex).Tag = Val(strNewValue)
                        Else
                            GridParams.Rows(e.RowIndex).Cells(1).Value = strCurrValue
                            ' Cancelling keeps the cell from committing and leaves focus in it, so
                            ' the user stays on the restored value.
                            e.Cancel = True
                        End If
                    End If
                Else
                    '  Abort validating and restore the original value.
                    GridParams.Rows(e.RowIndex).Cells(1).Value = strCurrValue
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            ' Any exception here, such as a row whose Tag was never set, ends validation without
            ' cancelling, so the typed text stays in the cell and the railing object is not
            ' updated.
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Accepts digits and any number of periods and commas in any order, so "1.2.3" passes and Val
    ''' then reads it as 1.2. A minus sign fails the check, so negative values cannot be entered.
    ''' Text with no characters passes because the loop has nothing to reject. Char.IsNumber also
    ''' accepts non-ASCII numeric characters.
    ''' </summary>
    Private Function IsNumericString(ByVal s As String) As Boolean
        For k As Integer = 0 To s.Length - 1
            ' Check if the current character "may" conflict with the "special charachter" that are currency and or millions symbol
            If s(k) <> "."c And s(k) <> ","c Then
                ' If it's not a "special charachter" them check if is a number.
                If Not Char.IsNumber(s(k)) Then
                    ' If is not a number, then return as false value.
                    Return False
                End If
            End If
        Next

        ' If the for was passed, then Return as true value
        Return True
    End Function
    ''' <summary>
    ''' Debug.Print writes the row and column to the debug output, and is compiled in only when
    ''' DEBUG is defined.
    ''' </summary>
    Private Sub GridParams_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridParams.CellEndEdit
        Debug.Print(e.RowIndex & " " & e.ColumnIndex)
        Exit Sub
    End Sub
    Private Sub GridParams_CellErrorTextChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridParams.CellErrorTextChanged
        Debug.Print(e.RowIndex & " " & e.ColumnIndex)
        Exit Sub
    End Sub
    Private Sub GridParams_CellErrorTextNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellErrorTextNeededEventArgs) Handles GridParams.CellErrorTextNeeded
        Debug.Print(e.RowIndex & " " & e.ColumnIndex)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Handling DataError stops the grid from showing its default error dialog, and Cancel is set
    ''' so the bad value is not accepted.
    ''' </summary>
    Private Sub GridParams_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles GridParams.DataError
        Debug.Print(e.RowIndex & " " & e.ColumnIndex)
        e.Cancel = True
        Exit Sub
    End Sub

#End Region

    ''' <summary>
    ''' Writes the dialog fields to the Visual Basic application settings store under the
    ''' "IronPROXT-Railings" application and the "Dialog" section, with one key per field. Commas
    ''' are turned into periods before Val, as in the grid.
    ''' </summary>
    Private Sub SaveSettings()
        'Save Data
        SaveSetting("IronPROXT-Railings", "Dialog", "Height", Val(txtHeight.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        ' The other numeric values are converted to text implicitly, so the decimal separator
        ' follows the current culture.
        SaveSetting("IronPROXT-Railings", "Dialog", "StartOffset", Val(txtStart.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-Railings", "Dialog", "EndOffset", Val(txtEnd.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-Railings", "Dialog", "RailingsNumber", UDNumber.Value)
        SaveSetting("IronPROXT-Railings", "Dialog", "StartHandrailExtension", Val(txtStartExtension.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-Railings", "Dialog", "EndStartHandrailExtension", Val(txtEndExtension.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile", dropBtnRailingAss.Text)
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingFile", dropBtnRailingElement.Text)
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedIntermediateRailFile", dropBtnIntermediateRailElement.Text)
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedKickStripFile", dropBtnKickStripElement.Text)
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedHandrailFile", dropBtnHandRailElement.Text)
        SaveSetting("IronPROXT-Railings", "Dialog", "PlaceHandrail", Val(ToggleHandrail.Checked))
        SaveSetting("IronPROXT-Railings", "Dialog", "PlaceIntermediateRail", Val(ToggleIntermediateRail.Checked))
        SaveSetting("IronPROXT-Railings", "Dialog", "PlaceKickStrip", Val(ToggleKickStrip.Checked))
        SaveSetting("IronPROXT-Railings", "Dialog", "IntermediateNumber", UDIntRailNumber.Value)
        SaveSetting("IronPROXT-Railings", "Dialog", "IntermediateStartOffset", Val(txtIntRailOffset.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-Railings", "Dialog", "IntermediateDistance", Val(txtIntRailDist.Text.Replace(",", ".")))
    End Sub

    ''' <summary>
    ''' Returns True only when the folder for iLib exists and every .ics file in it has been added.
    ''' An unknown iLib, an empty or missing folder path, or an exception during the scan all return
    ''' False.
    ''' </summary>
    Private Function populateListView(ByVal cUltraLV As Infragistics.Win.UltraWinListView.UltraListView, ByVal iLib As Integer) As Boolean
        populateListView = False
        '-1 for railing assemblies folder
        ' 0 for railings folder
        ' 1 for handrails folder
        ' 2 for intermediate rails folder
        ' 3 for kick strips folder
        Dim strFolder As String
        Dim i As Integer
        Dim strName As String
        Dim strImgFile As String
        Dim cImage As System.Drawing.Image
        'Remove Item
        If cUltraLV.Items.Count > 0 Then
            Try
                cUltraLV.Items.Clear()
            Catch ex As Exception
            End Try
        End If

        strFolder = ""
        Select Case iLib
            Case -1
                strFolder = Utils.GetStairsAssRailingsFolder()
            Case 0
                strFolder = Utils.GetStairsRailingsFolder()
            Case 1
                strFolder = Utils.GetStairsHandrailFolder()
            Case 2
                strFolder = Utils.GetStairsInterRailFolder()
            Case 3
                strFolder = Utils.GetStairsKickStripFolder()
        End Select

        ' The Select has no Case Else, so any iLib outside -1 to 3 leaves the folder empty and
        ' exits here.
        If strFolder = "" Then Exit Function

        Try
            If My.Computer.FileSystem.DirectoryExists(strFolder) Then
                Dim oDir As New System.IO.DirectoryInfo(strFolder)
                If Not oDir Is Nothing Then
                    ' GetFiles does not guarantee any order, so the list shows files in whatever
                    ' order the file system returns them.
                    Dim aryFI() As System.IO.FileInfo = oDir.GetFiles("*.ics")
                    For i = 0 To aryFI.Length - 1
                        'Remove The Extension
                        strName = System.IO.Path.GetFileNameWithoutExtension(aryFI(i).Name)
                        'Jpg file with same name and in the same folder ?
                        strImgFile = System.IO.Path.ChangeExtension(aryFI(i).FullName, ".jpg")
                        ' Each item's Value is the file name without its extension, the same text
                        ' the model-name properties and drop buttons use.
                        Dim oLvI As New Infragistics.Win.UltraWinListView.UltraListViewItem
                        oLvI.Value = strName
                        'Bitmap in .jpg file
                        If System.IO.File.Exists(strImgFile) Then
                            ' Image.FromFile keeps the .jpg file open for as long as the image
                            ' exists, so a copy is kept and the loaded image is disposed.
                            Using oImg As System.Drawing.Image = System.Drawing.Image.FromFile(strImgFile)
                                oLvI.Appearance.Image = New System.Drawing.Bitmap(oImg)
                            End Using
                        Else
                            'No jpg file, use image stored in the railing .ics file ?
                            Try
                                cImage = Nothing
                                ' The railing application is asked for a picture by the .ics
                                ' file's full path. Any failure is swallowed for this file only,
                                ' and the item is still added without an image.
                                Dim IPDispImg As stdole.IPictureDisp = m_cIPRORailings.IZBaseApp.Item(aryFI(i).FullName)
                                'Set the Image if old file has image
                                If Not IPDispImg Is Nothing Then
                                    cImage = ConvertImage.Convert(IPDispImg)
                                    oLvI.Appearance.Image = cImage
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        cUltraLV.Items.Add(oLvI)
                    Next
                    '
                    populateListView = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The group's controls are enabled only while the part is switched on. The Nothing check lets
    ''' the handler run before the railing object is assigned, which happens if Checked is set
    ''' during setup.
    ''' </summary>
    Private Sub ToggleHandrail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleHandrail.CheckedChanged
        GroupHandrail.Enabled = ToggleHandrail.Checked
        If Not m_cIPRORailings Is Nothing Then
            m_cIPRORailings.PlaceHandrail = ToggleHandrail.Checked
        End If
    End Sub

    Private Sub ToggleIntermediateRail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleIntermediateRail.CheckedChanged
        GroupIntermediateRail.Enabled = ToggleIntermediateRail.Checked
        If Not m_cIPRORailings Is Nothing Then
            m_cIPRORailings.PlaceIntermediateRail = ToggleIntermediateRail.Checked
        End If
    End Sub

    Private Sub ToggleKickStrip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleKickStrip.CheckedChanged
        GroupKickStrip.Enabled = ToggleKickStrip.Checked
        If Not m_cIPRORailings Is Nothing Then
            m_cIPRORailings.PlaceKickStrip = ToggleKickStrip.Checked
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other toggles, this handler writes straight to m_cIPRORailings with no Nothing
    ''' check.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleMirror.CheckedChanged
        m_cIPRORailings.MirroredPlacement = ToggleMirror.Checked
    End Sub

    ''' <summary>
    ''' After the library folder dialog returns OK, the four element lists are refilled (the
    ''' assembly list, iLib -1, is not) and their results are ignored.
    ''' </summary>
    Private Sub dlgLibSetting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dlgLibSetting.Click
        Dim dlgFD As New dlgSteelStairsDir

        Select Case dlgFD.ShowDialog()
            Case Windows.Forms.DialogResult.OK
                'Populate Lists
                populateListView(UltraListViewRailing, 0)
                populateListView(UltraListViewHandrail, 1)
                populateListView(UltraListViewIntermediateRail, 2)
                populateListView(UltraListViewKickStrip, 3)

                'Set new dropbutton text
                m_cIPRORailings.RailingModelName = ""
                Dim strFolder As String = Utils.GetStairsRailingsFolder()
                If My.Computer.FileSystem.DirectoryExists(strFolder) Then
                    Dim oDir As New System.IO.DirectoryInfo(strFolder)
                    If Not oDir Is Nothing Then
                        Dim aryFI() As System.IO.FileInfo = oDir.GetFiles("*.ics")
                        If aryFI.Length > 0 Then
                            m_cIPRORailings.RailingModelName = System.IO.Path.GetFileNameWithoutExtension(aryFI(0).Name)
                        End If
                    End If
                End If

                m_cIPRORailings.HandrailModelName = ""
                strFolder = Utils.GetStairsHandrailFolder()
                If My.Computer.FileSystem.DirectoryExists(strFolder) Then
                    Dim oDir As New System.IO.DirectoryInfo(strFolder)
                    If Not oDir Is Nothing Then
                        Dim aryFI() As System.IO.FileInfo = oDir.GetFiles("*.ics")
                        If aryFI.Length > 0 Then
                            m_cIPRORailings.HandrailModelName = System.IO.Path.GetFileNameWithoutExtension(aryFI(0).Name)
                        End If
                    End If
                End If

                m_cIPRORailings.IntermediateRailModelName = ""
                strFolder = Utils.GetStairsInterRailFolder()
                If My.Computer.FileSystem.DirectoryExists(strFolder) Then
                    Dim oDir As New System.IO.DirectoryInfo(strFolder)
                    If Not oDir Is Nothing Then
                        Dim aryFI() As System.IO.FileInfo = oDir.GetFiles("*.ics")
                        If aryFI.Length > 0 Then
                            m_cIPRORailings.IntermediateRailModelName = System.IO.Path.GetFileNameWithoutExtension(aryFI(0).Name)
                        End If
                    End If
                End If

                m_cIPRORailings.KickStripModelName = ""
                strFolder = Utils.GetStairsKickStripFolder()
                If My.Computer.FileSystem.DirectoryExists(strFolder) Then
                    Dim oDir As New System.IO.DirectoryInfo(strFolder)
                    If Not oDir Is Nothing Then
                        Dim aryFI() As System.IO.FileInfo = oDir.GetFiles("*.ics")
                        If aryFI.Length > 0 Then
                            m_cIPRORailings.KickStripModelName = System.IO.Path.GetFileNameWithoutExtension(aryFI(0).Name)
                        End If
                    End If
                End If

                ' The drop-button captions are copied from the railing object after all four names
                ' are set, so they show what the object holds.
                dropBtnRailingElement.Text = m_cIPRORailings.RailingModelName
                dropBtnHandRailElement.Text = m_cIPRORailings.HandrailModelName
                dropBtnIntermediateRailElement.Text = m_cIPRORailings.IntermediateRailModelName
                dropBtnKickStripElement.Text = m_cIPRORailings.KickStripModelName

        End Select
    End Sub

    ''' <summary>
    ''' Sets up three columns: a read-only parameter name, an editable value and a hidden third
    ''' column. The handlers above read the key from column 0, the value from column 1 and the last
    ''' accepted value from the row Tag, so rows should follow that layout.
    ''' </summary>
    Private Sub initGridParams()
        With GridParams
            .EditMode = DataGridViewEditMode.EditOnEnter
            .ColumnCount = 3
            .Columns(0).DefaultCellStyle.BackColor = Color.WhiteSmoke
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ' Mono refuses a width under MinimumWidth, which .NET clamps to it.
            Try
                .Columns(2).Width = 0
            Catch ex As Exception
            End Try
            '
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            .SelectionMode = DataGridViewSelectionMode.CellSelect

            .Columns(0).Name = My.Resources.SN_PARAMETER
            .Columns(1).Name = My.Resources.SN_VALUE

            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = False
            .Columns(2).ReadOnly = True
            ' Hiding column 2 keeps it out of view even where setting its width to zero fails.
            .Columns(2).Visible = False

            .ClearSelection()
            .Refresh()
        End With
    End Sub


    ''' <summary>
    ''' Closes all four element drop-downs at once, then disables the timer so each start of it
    ''' closes them only once.
    ''' </summary>
    Private Sub TimerCloseUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCloseUp.Tick
        dropBtnRailingElement.CloseUp()
        dropBtnHandRailElement.CloseUp()
        dropBtnIntermediateRailElement.CloseUp()
        dropBtnKickStripElement.CloseUp()
        TimerCloseUp.Enabled = False
    End Sub

End Class
