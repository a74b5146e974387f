Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports interop.IronCAD
Imports interop.ICApiIronCAD
Imports interop.IMsoft
Partial Public Class dlgSteels
    Inherits System.Windows.Forms.Form

    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    Private Sub ComboCustomValues_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboCustomValues.TextChanged
        ' During init, filling the combo text must not write back into a grid cell.
        If m_bOnInit Then Exit Sub
        Dim oCell As DataGridViewCell
        oCell = ComboCustomValues.Tag
        If Not oCell Is Nothing Then
            oCell.Value = ComboCustomValues.Text
        End If
    End Sub

    Private Sub ComboCustomTitles_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboCustomTitles.TextChanged
        If m_bOnInit Then Exit Sub
        Dim oCell As DataGridViewCell
        oCell = ComboCustomTitles.Tag
        If Not oCell Is Nothing Then
            oCell.Value = ComboCustomTitles.Text
        End If
    End Sub

    Private Sub GridCustomData_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridCustom.Leave
        GridCustom.ClearSelection()
    End Sub

    Private Sub GridCustom_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles GridCustom.Scroll
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
    End Sub

    Private Sub TabData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabData.Click
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
        GridCustom.ClearSelection()
    End Sub

    ''' <summary>
    ''' The cell is covered by a floating combo instead of being edited in place. Column 0 gets the
    ''' title combo and column 1 gets the value combo. Both are hidden first, so if anything fails
    ''' they stay hidden.
    ''' </summary>
    Private Sub GridCustomData_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridCustom.CellEnter
        If m_bOnInit Then Exit Sub
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
        Try
            Dim oRect As System.Drawing.Rectangle
            oRect = GridCustom.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            If e.ColumnIndex = 0 Then
                ' The combo is moved into the grid's container because its position is the grid's
                ' offset plus the cell rectangle, both in that container's coordinates.
                ComboCustomTitles.Parent = GridCustom.Parent
                ComboCustomTitles.BringToFront()
                ComboCustomTitles.Left = GridCustom.Left + oRect.Left
                ComboCustomTitles.Top = GridCustom.Top + oRect.Top
                ComboCustomTitles.Width = oRect.Width
                ' The Tag holds the target cell, and the TextChanged handlers write the combo text
                ' back into it.
                ComboCustomTitles.Tag = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex)
                If Not GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value Is Nothing Then
                    ComboCustomTitles.Text = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                Else
                    ComboCustomTitles.Text = ""
                End If

                ' The drop-down is half again as wide as the cell. A 120-pixel cell gives a
                ' 180-pixel list.
                ComboCustomTitles.DropDownWidth = ComboCustomTitles.Width * 1.5
                ComboCustomTitles.Visible = True

                ComboCustomValues.Visible = False
                ComboCustomValues.Tag = Nothing
                GridCustom.EndEdit()
                ComboCustomTitles.Focus()
            Else
                Dim sCategory As String
                ' The value list depends on the title typed in the same row. An empty title gives
                ' an empty category.
                sCategory = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value

                DataUtils.populateComboItems(sCategory, ComboCustomValues)

                ComboCustomValues.Parent = GridCustom.Parent
                ComboCustomValues.BringToFront()
                ComboCustomValues.Left = GridCustom.Left + oRect.Left
                ComboCustomValues.Top = GridCustom.Top + oRect.Top
                ComboCustomValues.Width = oRect.Width
                ComboCustomValues.Tag = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex)
                If Not GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value Is Nothing Then
                    ComboCustomValues.Text = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                Else
                    ComboCustomValues.Text = ""
                End If
                ComboCustomValues.DropDownWidth = ComboCustomValues.Width * 1.5
                ComboCustomValues.Visible = True

                ComboCustomTitles.Visible = False
                ComboCustomTitles.Tag = Nothing
                GridCustom.EndEdit()
                ComboCustomValues.Focus()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnTriBall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTriBall.Click
        Dim lngRes As Integer

        ' The shape part is late-bound. Its application window gets focus before the key message
        ' is posted to it.
        lngRes = m_objShapePart.application.HWND
        apiSetFocus(lngRes)
        apiPostMessage(lngRes, WM_KEYDOWN, 121, vbNullString)
    End Sub


    Private Sub ToggleCreateJTAttach_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleCreateJTAttach.CheckedChanged


        If m_cPlacement Is Nothing Then Exit Sub
        ' This only matters when the profile is attached to another one at its start or end.
        If Not ((m_cPlacement.AttachedToStart = True) Or (m_cPlacement.AttachedToEnd = True)) Then Exit Sub

        ' When placing a new profile, the three attach-point buttons follow this checkbox, but
        ' only when there is a profile to drop onto. In edit mode nothing changes here.
        If m_bOnEdit = False Then
            If Not m_cPlacement.TShapeOverDrop Is Nothing Then
                btnTop.Enabled = ToggleCreateJTAttach.Checked
                BtnTop1.Enabled = ToggleCreateJTAttach.Checked
                btnTop2.Enabled = ToggleCreateJTAttach.Checked
            End If

            Exit Sub
        End If

    End Sub

    Private Sub btnTop_Click(sender As Object, e As EventArgs) Handles btnTop.Click


        ' Start and end are checked separately. If both flags are set, both branches run and the
        ' end branch's indexes are the ones left in place.
        Try
            If m_cPlacement.AttachedToStart Then
                ' Attached at the start, the landing uses point 1 and the dropped profile uses
                ' point 0. At the end the two are swapped.
                m_cPlacement.LandingAttachPointIndex = 1
                m_cPlacement.OverDropAttachPointIndex = 0

                m_cCompToEdit.setConnectorPosition(m_cPlacement.TShapeOverDrop.instanceshape, m_objShapePart, m_cPlacement)


            End If
            If m_cPlacement.AttachedToEnd Then
                m_cPlacement.LandingAttachPointIndex = 0
                m_cPlacement.OverDropAttachPointIndex = 1

                m_cCompToEdit.setConnectorPosition(m_cPlacement.TShapeOverDrop.instanceshape, m_objShapePart, m_cPlacement)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BtnTop1_Click(sender As Object, e As EventArgs) Handles BtnTop1.Click

        Try
            If m_cPlacement.AttachedToStart Then
                m_cPlacement.LandingAttachPointIndex = 0
                Dim idx As Integer = 1
                If m_cPlacement.OverDropAttachPointName.StartsWith("IPROSteels_N (B") Then
                    ' The prefix "IPROSteels_N (B" is 15 characters, so Substring(15) leaves the
                    ' digit and the closing bracket, and Val stops at the bracket. For example,
                    ' "IPROSteels_N (B3)" gives 3 and moves to B4, and B4 wraps back to B1. Any
                    ' other name starts again at B1.
                    idx = Val(m_cPlacement.OverDropAttachPointName.Substring(15)) + 1
                End If
                If idx > 4 Then
                    idx = 1
                End If
                Dim sAttachPointName As String = "IPROSteels_N (B" & idx & ")"
                Dim overDropAttachPointIndex As Integer = m_cPlacement.GetConnectorIndexByName(m_cPlacement.IZElementOverDrop, sAttachPointName)
                m_cPlacement.OverDropAttachPointIndex = overDropAttachPointIndex
                m_cCompToEdit.setConnectorPosition(m_cPlacement.TShapeOverDrop.instanceshape, m_objShapePart, m_cPlacement)


            End If
            If m_cPlacement.AttachedToEnd Then
                m_cPlacement.LandingAttachPointIndex = 0
                Dim idx As Integer = 1
                If m_cPlacement.OverDropAttachPointName.StartsWith("IPROSteels_N (T") Then
                    ' Same cycle on the T points, T1 to T4. A name without the T prefix starts at
                    ' T1.
                    idx = Val(m_cPlacement.OverDropAttachPointName.Substring(15)) + 1
                    If idx > 4 Then
                        idx = 1
                    End If
                End If
                Dim sAttachPointName As String = "IPROSteels_N (T" & idx & ")"
                Dim overDropAttachPointIndex As Integer = m_cPlacement.GetConnectorIndexByName(m_cPlacement.IZElementOverDrop, sAttachPointName)
                m_cPlacement.OverDropAttachPointIndex = overDropAttachPointIndex

                m_cCompToEdit.setConnectorPosition(m_cPlacement.TShapeOverDrop.instanceshape, m_objShapePart, m_cPlacement)

            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub BtnTop2_Click(sender As Object, e As EventArgs) Handles btnTop2.Click


        Try
            If m_cPlacement.AttachedToStart Then
                m_cPlacement.OverDropAttachPointIndex = 0
                Dim idx As Integer = 1
                If m_cPlacement.LandingAttachPointName.StartsWith("IPROSteels_N (B") Then
                    ' The landing point cycles B1 to B4 in the same way, read from the current
                    ' landing point name.
                    idx = Val(m_cPlacement.LandingAttachPointName.Substring(15)) + 1
                End If
                If idx > 4 Then
                    idx = 1
                End If
                Dim sAttachPointName As String = "IPROSteels_N (B" & idx & ")"
                Dim landingAttachPointIndex As Integer = m_cPlacement.GetConnectorIndexByName(m_cPlacement.IZElementOverDrop, sAttachPointName)
                m_cPlacement.LandingAttachPointIndex = landingAttachPointIndex
                m_cCompToEdit.setConnectorPosition(m_cPlacement.TShapeOverDrop.instanceshape, m_objShapePart, m_cPlacement)


            End If
            If m_cPlacement.AttachedToEnd Then
                m_cPlacement.OverDropAttachPointIndex = 1
                Dim idx As Integer = 1
                If m_cPlacement.LandingAttachPointName.StartsWith("IPROSteels_N (T") Then
                    idx = Val(m_cPlacement.LandingAttachPointName.Substring(15)) + 1
                    If idx > 4 Then
                        idx = 1
                    End If
                End If
                Dim sAttachPointName As String = "IPROSteels_N (T" & idx & ")"
                Dim landingttachPointIndex As Integer = m_cPlacement.GetConnectorIndexByName(m_cPlacement.IZElementOverDrop, sAttachPointName)
                m_cPlacement.LandingAttachPointIndex = landingttachPointIndex

                m_cCompToEdit.setConnectorPosition(m_cPlacement.TShapeOverDrop.instanceshape, m_objShapePart, m_cPlacement)

            End If
        Catch ex As Exception

        End Try

    End Sub

#Region "--- UI ---"

    ''' <summary>
    ''' Any error while setting up the grid is ignored, and the grid is left as far as it got.
    ''' </summary>
    Private Sub initGridCustom()
        On Error GoTo ErrorHandler
        With GridCustom
            .ColumnCount = 2
            .Columns(0).DefaultCellStyle.BackColor = Color.WhiteSmoke
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            .SelectionMode = DataGridViewSelectionMode.CellSelect

            ' The grid always has exactly 25 rows, because users cannot add rows.
            .Rows.Clear()
            .Rows.Add(25)

            .Columns(0).Name = My.Resources.CUSTOM_NAME
            .Columns(1).Name = My.Resources.CUSTOM_VALUE
            .ClearSelection()
            .Refresh()
        End With
        Exit Sub
ErrorHandler:
    End Sub

    Private Sub populateComboNormative()
        Dim libraryDataFolder As String
        Dim libraryINIFile As String

        libraryDataFolder = Utils.GetLibraryDataFolder(m_iIDNorma)
        libraryINIFile = Utils.GetLibraryINIFile(m_iIDFamily)

        Dim sFileAndPathDim As String

        ' If no library data folder is configured, the user standards folder for the selected
        ' Norma is used. If that folder does not exist either, the path is just the INI file name.
        If libraryDataFolder <> "" Then
            If Not libraryDataFolder.EndsWith("\") Then
                libraryDataFolder = libraryDataFolder & "\"
            End If
        Else
            Dim userNormFolder As String = Utils.GetNormeFolder() & "Norme\User\" & ComboNorma.SelectedItem & "\"
            If Directory.Exists(userNormFolder) Then
                libraryDataFolder = userNormFolder
            End If
        End If

        sFileAndPathDim = libraryDataFolder & libraryINIFile

        ' The first standard is selected only when the list was filled.
        If DataUtils.populateComboNormative(sFileAndPathDim, m_iIDComponent, ComboNormative) Then
            ComboNormative.SelectedIndex = 0
        End If

    End Sub

    Private Sub populateComboMisure()
        Dim libraryDataFolder As String
        Dim libraryCompFolder As String

        libraryDataFolder = Utils.GetLibraryDataFolder(m_iIDNorma)
        libraryCompFolder = Utils.GetLibraryCompFolder(m_iIDFamily)
        Dim selNormative As NormativeData

        Dim sFileAndPathDim As String
        Dim sSelMeasure As String

        If libraryDataFolder <> "" Then
            If Not libraryDataFolder.EndsWith("\") Then
                libraryDataFolder = libraryDataFolder & "\"
            End If
        Else
            Dim userNormFolder As String = Utils.GetNormeFolder() & "Norme\User\" & ComboNorma.SelectedItem & "\"
            If Directory.Exists(userNormFolder) Then
                libraryDataFolder = userNormFolder
            End If
        End If

        ' The data folder already ends in a backslash. Stripping a leading one here avoids a
        ' doubled separator, for example "Lib\" & "\Beams" becomes "Lib\Beams".
        If libraryCompFolder.StartsWith("\") Then
            libraryCompFolder = libraryCompFolder.Substring(1)
        End If
        ' A standard must be selected, because its FileDim is read with no null check.
        selNormative = ComboNormative.SelectedItem
        sFileAndPathDim = libraryDataFolder & libraryCompFolder & selNormative.FileDim
        ' The current size is remembered before the list is refilled, then found again by
        ' FindString. FindString picks the first item that starts with that text, ignoring case.
        ' If there is no match, the first size is chosen.
        sSelMeasure = ""
        If Not ComboMeasure.SelectedItem Is Nothing Then
            sSelMeasure = ComboMeasure.SelectedItem.ToString()
        End If

        If DataUtils.populateComboMisure(sFileAndPathDim, ComboMeasure) Then
            If sSelMeasure <> "" Then
                Dim idx As Integer
                idx = ComboMeasure.FindString(sSelMeasure)
                If idx >= 0 Then
                    ComboMeasure.SelectedIndex = idx
                Else
                    ComboMeasure.SelectedIndex = 0
                End If

            Else
                ComboMeasure.SelectedIndex = 0
            End If

        End If
    End Sub

    Private Sub populateComboNormativeMaterial()

        Dim libraryMaterialFolder As String
        Dim selMat As String
        libraryMaterialFolder = Utils.GetMaterialFolder()
        selMat = ComboMaterial.SelectedItem

        If Not libraryMaterialFolder.EndsWith("\") Then
            libraryMaterialFolder = libraryMaterialFolder & "\"
        End If
        Dim selNormative As NormativeData
        selNormative = ComboNormative.SelectedItem
        Dim sFileAndPathMat As String
        sFileAndPathMat = libraryMaterialFolder & selNormative.FileMat
        ' Materials are loaded by the same list routine as sizes, from the material folder plus
        ' the standard's material file. No current selection is treated as empty, which selects
        ' the first material.
        If DataUtils.populateComboMisure(sFileAndPathMat, ComboMaterial) Then
            If selMat <> "" Then
                Dim iIdx As Integer
                iIdx = ComboMaterial.FindString(selMat)
                If iIdx > 0 Then
                    ComboMaterial.SelectedIndex = iIdx
                Else
                    ComboMaterial.SelectedIndex = 0
                End If
            Else
                ComboMaterial.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub populateComboSelectedMaterial()

        Dim libraryMaterialFolder As String
        Dim selMat As String
        libraryMaterialFolder = Utils.GetMaterialFolder()
        ' In edit mode, the material and its file come from the component being edited, not from
        ' the selected standard.
        selMat = m_cCompToEdit.Material

        If Not libraryMaterialFolder.EndsWith("\") Then
            libraryMaterialFolder = libraryMaterialFolder & "\"
        End If
        Dim selNormative As NormativeData
        selNormative = ComboNormative.SelectedItem
        Dim sFileAndPathMat As String
        sFileAndPathMat = libraryMaterialFolder & m_cCompToEdit.FileMaterial
        If DataUtils.populateComboMisure(sFileAndPathMat, ComboMaterial) Then
            If selMat <> "" Then
                Dim iIdx As Integer
                iIdx = ComboMaterial.FindString(selMat)
                If iIdx > 0 Then
                    ComboMaterial.SelectedIndex = iIdx
                Else
                    ComboMaterial.SelectedIndex = 0
                End If
            Else
                ComboMaterial.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub populateComboThickness()
        Dim libraryDataFolder As String
        Dim libraryCompFolder As String
        libraryDataFolder = Utils.GetLibraryDataFolder(m_iIDNorma)
        libraryCompFolder = Utils.GetLibraryCompFolder(m_iIDFamily)
        Dim sFileAndPathDim As String
        Dim sSelThickness As String

        ' Unlike sizes and standards, this path has no user-folder fallback.
        If Not libraryDataFolder.EndsWith("\") Then
            libraryDataFolder = libraryDataFolder & "\"
        End If
        If libraryCompFolder.StartsWith("\") Then
            libraryCompFolder = libraryCompFolder.Substring(1)
        End If
        Dim selNormative As NormativeData
        selNormative = ComboNormative.SelectedItem

        sFileAndPathDim = libraryDataFolder & libraryCompFolder & selNormative.FileDim
        sSelThickness = ""
        ' A previous thickness is kept only while the combo is visible, so moving from a size
        ' without thicknesses starts again at the first one.
        If ComboThickness.Visible Then
            If Not ComboThickness.SelectedItem Is Nothing Then
                sSelThickness = ComboThickness.SelectedItem.ToString()
            End If
        End If

        ' The thicknesses depend on the selected size, so the size list must be filled first. When
        ' no thicknesses come back, the combo and its label are hidden.
        If DataUtils.populateComboThickness(sFileAndPathDim, ComboMeasure.SelectedItem, ComboThickness) Then
            ComboThickness.Visible = True
            lblTh.Visible = True
            If sSelThickness <> "" Then
                Dim idx As Integer
                idx = ComboThickness.FindString(sSelThickness)
                If idx >= 0 Then
                    ComboThickness.SelectedIndex = idx
                Else
                    ComboThickness.SelectedIndex = 0
                End If

            Else
                ComboThickness.SelectedIndex = 0
            End If
        Else
            ComboThickness.Visible = False
            lblTh.Visible = False
        End If

    End Sub

    Private Sub getSettings()
        Try
            ' Every default is read from the per-user VB registry store under
            ' "IronPROXT-Steels\Steels". Any exception ends the method, so the settings after the
            ' failing line keep their current values.
            ComboNorma.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "Norme", CStr(0)))
            m_iIDComponent = GetSetting("IronPROXT-Steels", "Steels", "ComponentAct", "1")
            ' Component IDs start at 1 while image indexes start at 0, so component 1 uses image
            ' 0.
            dropBtnSteel.Appearance.Image = getSteelImage(m_iIDComponent - 1)
            ' The standard list must be filled before its saved index is applied, and it depends
            ' on the Norma index set just above.
            populateComboNormative()
            ComboNormative.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDNormative", CStr(0)))

            ComboMeasure.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDMeasure", CStr(0)))
            ComboMaterial.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDMaterial", CStr(0)))
            ' Flags are stored as numbers, and any non-zero value means checked.
            TogglePNPrefix.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "AddPrefix", CStr(0))) = 0)
            ToggleBOM.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "AddToBOM", CStr(1))) = 0)
            ComboPNMode.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "PNMode", CStr(0)))
            txtBOMPrefix.Text = GetSetting("IronPROXT-Steels", "Steels", "PNPrefix", "")
            ToggleUserNamePrefix.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "AddUserNamePrefix", CStr(0))) = 0)
            txtUserNamePrefix.Text = GetSetting("IronPROXT-Steels", "Steels", "UserNamePrefix", "")

            ' A thickness index is restored only when the chosen size has thicknesses.
            If ComboThickness.Visible Then
                ComboThickness.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDThickness", CStr(0)))
            End If

            txtLength.Text = GetSetting("IronPROXT-Steels", "Steels", "Length", "100")

            ' This value is converted without Val, so stored text that is not a number throws and
            ' ends the restore.
            ComboRound.SelectedIndex = (GetSetting("IronPROXT-Steels", "Steels", "Decimals", CStr(3)))
            ToggleStartSection.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "StartTaperOn", CStr(0))) = 0)
            ToggleEndSection.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "EndTaperOn", CStr(0))) = 0)

            ComboOrientStart.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDStartTaperOrient", CStr(0)))
            ComboOrientEnd.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDEndTaperOrient", CStr(0)))

            txtAngleStart.Text = GetSetting("IronPROXT-Steels", "Steels", "StartTaperAngle", "45")
            txtAngleEnd.Text = GetSetting("IronPROXT-Steels", "Steels", "EndTaperAngle", "45")

            ToggleCreateJTAttach.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", CStr(1))) = 0)
            ComboPartName.SelectedIndex = GetSetting("IronPROXT-Steels", "Steels", "PartNameMode", CStr(0))

            txtCutToll.Text = GetSetting("IronPROXT-Steels", "Steels", "CutTollerance", "3")

            ' Only for a new placement: a wire length above zero replaces the stored length. CInt
            ' rounds it, so 250.6 becomes 251. Replace turns a comma decimal separator into a
            ' point.
            If m_bOnEdit = False Then
                Dim length As Integer
                length = Val(GetSetting("IronPROXT-Steels", "Steels", "Length", "100"))

                If Not (m_cPlacement Is Nothing) Then
                    If m_cPlacement.WireLength > 0 Then
                        length = CInt(m_cPlacement.WireLength)
                    End If
                End If
                If ComboRound.SelectedIndex >= 0 Then
                    ' ComboRound's index is used directly as the number of decimals. The setting
                    ' defaults to 3, which is the fourth item.
                    txtLength.Text = Math.Round(New Decimal(length), ComboRound.SelectedIndex).ToString.Replace(",", ".")
                Else
                    txtLength.Text = length.ToString.Replace(",", ".")
                End If
                TogglePlaceAlongWire.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "PlaceAlongWire", CStr(1))) = 0)
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
