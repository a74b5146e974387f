' Backs a steel-profile dialog: it edits a custom property grid through floating combo boxes,
' fills the standard, normative, measure, thickness and material lists from library files, and
' saves and restores the user's choices with GetSetting and SaveSetting. updateDialog copies a
' steel object (m_cCompToEdit) into the controls, and updateComponent copies the controls back,
' then creates or rebuilds the part in m_objShapePart. The lists depend on each other in a fixed
' order: the normative list comes from the standard, and the measure, thickness and material lists
' come from the selected normative. When a new steel is dropped on the start or end of another
' steel, m_cPlacement holds that attachment, and the attach-point buttons move the part through
' its named connector points. m_bOnInit keeps event handlers from writing while controls are being
' set up, and m_bOnEdit tells editing an existing part from placing a new one.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports interop.IronCAD
Imports interop.ICApiIronCAD
Imports interop.IMsoft
Partial Public Class dlgSteels
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Copies the text of the floating values combo into the grid cell that CellEnter stored in its
    ''' Tag, both when the user types and when the user picks from the list, so the grid gets the
    ''' value without using its own cell editor. Nothing is written while m_bOnInit is set, or when
    ''' Tag is Nothing, which CellEnter sets when the titles combo takes over.
    ''' </summary>
    Private Sub ComboCustomValues_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboCustomValues.TextChanged, ComboCustomValues.SelectedIndexChanged
        If m_bOnInit Then Exit Sub
        Dim oCell As DataGridViewCell
        oCell = ComboCustomValues.Tag
        If Not oCell Is Nothing Then
            oCell.Value = ComboCustomValues.Text
        End If
    End Sub

    ''' <summary>
    ''' Does the same write-back for the titles column. Only TextChanged is handled here, and it
    ''' also fires when a pick from the list changes the text.
    ''' </summary>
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

    ''' <summary>
    ''' The combos are placed over a cell only once, in CellEnter, so after a scroll they would sit
    ''' over the wrong cell. Hiding them avoids this, and the next CellEnter shows the right one
    ''' again.
    ''' </summary>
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
    ''' Lays a combo box over the entered cell instead of using the grid's own editor. Column 0 gets
    ''' the titles combo, and any other column gets the values combo, whose list depends on the
    ''' title in the same row. The chosen combo is sized to the cell, bound to it through Tag and
    ''' focused. The other combo is hidden and unbound, so typed text reaches only one cell.
    ''' </summary>
    Private Sub GridCustomData_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridCustom.CellEnter
        If m_bOnInit Then Exit Sub
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
        Try
            Dim oRect As System.Drawing.Rectangle
            ' The rectangle is relative to the grid, so the grid's own Left and Top are added
            ' below. The combo is moved into the grid's parent so that it lands exactly over the
            ' cell.
            oRect = GridCustom.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            If e.ColumnIndex = 0 Then
                ComboCustomTitles.Parent = GridCustom.Parent
                ComboCustomTitles.BringToFront()
                ComboCustomTitles.Left = GridCustom.Left + oRect.Left
                ComboCustomTitles.Top = GridCustom.Top + oRect.Top
                ComboCustomTitles.Width = oRect.Width
                ' Tag is set before Text, so the TextChanged raised by the Text assignment writes
                ' the cell's own value back into this cell, not into the cell that was bound
                ' before.
                ComboCustomTitles.Tag = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex)
                ' An empty cell gives an empty combo, instead of keeping the text of the last cell
                ' edited.
                If Not GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value Is Nothing Then
                    ComboCustomTitles.Text = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                Else
                    ComboCustomTitles.Text = ""
                End If

                ' The dropped list is half as wide again as the cell; for example, a 120-pixel
                ' cell gives a 180-pixel list, so long entries stay readable.
                ComboCustomTitles.DropDownWidth = ComboCustomTitles.Width * 1.5
                ComboCustomTitles.Visible = True

                ComboCustomValues.Visible = False
                ComboCustomValues.Tag = Nothing
                ' EndEdit closes any edit the grid started itself, which leaves the combo as the
                ' only editor. Focus is given last so the user can type straight into the combo.
                GridCustom.EndEdit()
                ComboCustomTitles.Focus()
            Else
                Dim sCategory As String
                ' The value column takes its suggestions from the title in the cell to its left.
                ' An empty title passes Nothing as the category.
                sCategory = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value

                ' The values list is refilled before Text is set, so the cell's current value is
                ' applied after the items have changed.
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

    ''' <summary>
    ''' Focuses the CAD application's main window and posts it a key-down message with key code 121,
    ''' so the application handles that key as if the user had pressed it there. PostMessage does
    ''' not wait for the key to be handled. Any exception, such as m_objShapePart still being
    ''' Nothing, is swallowed.
    ''' </summary>
    Private Sub btnTriBall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTriBall.Click
        Dim lngRes As Integer

        Try
            lngRes = m_objShapePart.application.HWND
            apiSetFocus(lngRes)
            apiPostMessage(lngRes, WM_KEYDOWN, 121, vbNullString)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The three attach-point buttons follow the toggle only for a new steel (m_bOnEdit False) that
    ''' was dropped on the start or end of another steel, held in TShapeOverDrop. Without a
    ''' placement, without an attachment, or while editing, the buttons keep their state.
    ''' </summary>
    Private Sub ToggleCreateJTAttach_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleCreateJTAttach.CheckedChanged


        If m_cPlacement Is Nothing Then Exit Sub
        If Not ((m_cPlacement.AttachedToStart = True) Or (m_cPlacement.AttachedToEnd = True)) Then Exit Sub

        If m_bOnEdit = False Then
            If Not m_cPlacement.TShapeOverDrop Is Nothing Then
                btnTop.Enabled = ToggleCreateJTAttach.Checked
                BtnTop1.Enabled = ToggleCreateJTAttach.Checked
                btnTop2.Enabled = ToggleCreateJTAttach.Checked
            End If

            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Sets a fixed pair of attach points. A steel attached at its start joins its landing point 1
    ''' to the other steel's point 0. A steel attached at its end joins landing point 0 to point 1.
    ''' setConnectorPosition then moves the part onto the new pair. If both flags are set, both
    ''' branches run and the end pairing is applied last. Exceptions are shown in a warning box.
    ''' </summary>
    Private Sub btnTop_Click(sender As Object, e As EventArgs) Handles btnTop.Click


        Try
            If m_cPlacement.AttachedToStart Then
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
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Steps the other steel's attach point through four named points while this steel's landing
    ''' point stays at 0. At the start the names run from B1 to B4, and at the end from T1 to T4.
    ''' The index of the new name is looked up on the drop target's element before the part is
    ''' repositioned.
    ''' </summary>
    Private Sub BtnTop1_Click(sender As Object, e As EventArgs) Handles BtnTop1.Click

        Try
            If m_cPlacement.AttachedToStart Then
                m_cPlacement.LandingAttachPointIndex = 0
                Dim idx As Integer = 1
                If m_cPlacement.OverDropAttachPointName.StartsWith("IPROSteels_N (B") Then
                    ' The prefix is 15 characters long, so Substring(15) leaves the number and the
                    ' closing bracket, and Val stops reading at the bracket. For example, B2 gives
                    ' Val("2)") = 2, so idx becomes 3 and the name B3 is built.
                    idx = Val(m_cPlacement.OverDropAttachPointName.Substring(15)) + 1
                End If
                ' The cycle wraps after the fourth point: B4 gives idx 5, which falls back to 1. A
                ' current name without the prefix also starts the cycle at 1.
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
                ' Same cycle over the T points. Here the wrap check sits inside the prefix test,
                ' which gives the same result because idx is otherwise 1.
                If m_cPlacement.OverDropAttachPointName.StartsWith("IPROSteels_N (T") Then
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
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Works like BtnTop1 the other way round. The other steel's point is fixed (0 at the start, 1
    ''' at the end), and this steel's landing point steps from B1 to B4, or from T1 to T4. The
    ''' current landing name gives the starting position, and the index of the next name comes from
    ''' GetConnectorIndexByName.
    ''' </summary>
    Private Sub BtnTop2_Click(sender As Object, e As EventArgs) Handles btnTop2.Click


        Try
            If m_cPlacement.AttachedToStart Then
                m_cPlacement.OverDropAttachPointIndex = 0
                Dim idx As Integer = 1
                If m_cPlacement.LandingAttachPointName.StartsWith("IPROSteels_N (B") Then
                    ' As in BtnTop1, Val reads the digit after the prefix: a current name ending
                    ' in (B3) gives 4, and one ending in (B4) gives 5, which is reset to 1 below.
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
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

#Region "--- UI ---"

    ''' <summary>
    ''' Sets up the custom property grid as two unsortable columns that fill the width, with 25
    ''' empty rows. Users cannot add rows, so updateDialog is the only code here that adds more. The
    ''' grey first column holds the titles. Any error ends the setup silently at the handler label.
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

            .Rows.Clear()
            .Rows.Add(25)

            ' The column names come from the project resources. The selection is cleared so that
            ' no cell is highlighted when the grid first shows.
            .Columns(0).Name = My.Resources.CUSTOM_NAME
            .Columns(1).Name = My.Resources.CUSTOM_VALUE
            .ClearSelection()
            .Refresh()
        End With
        Exit Sub
ErrorHandler:
    End Sub

    ''' <summary>
    ''' Fills the normative list from the family's INI file. The folder comes from the library of
    ''' the selected standard. When the library gives none, a user folder named after the standard
    ''' shown in ComboNorma is used if it exists. When neither gives a folder, the path is just the
    ''' INI file name. The first entry is selected only when the fill reports success.
    ''' </summary>
    Private Sub populateComboNormative()
        Dim libraryDataFolder As String
        Dim libraryINIFile As String

        libraryDataFolder = Utils.GetLibraryDataFolder(m_iIDNorma)
        libraryINIFile = Utils.GetLibraryINIFile(m_iIDFamily)

        Dim sFileAndPathDim As String

        If libraryDataFolder <> "" Then
            ' The separator is added so that the file name is not joined directly onto the
            ' folder's last name.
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

        If DataUtils.populateComboNormative(sFileAndPathDim, m_iIDComponent, ComboNormative) Then
            ComboNormative.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Refills the measure list from the selected normative's dimension file, found under the
    ''' standard's data folder and the family's component folder. The previous measure is kept when
    ''' the new list has a match for it; otherwise the first measure is selected.
    ''' </summary>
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

        ' A leading separator is dropped because the data folder already ends with one, so the two
        ' parts join with a single backslash.
        If libraryCompFolder.StartsWith("\") Then
            libraryCompFolder = libraryCompFolder.Substring(1)
        End If
        ' ComboNormative must have a selected item here, since its FileDim names the dimension
        ' file.
        selNormative = ComboNormative.SelectedItem
        sFileAndPathDim = libraryDataFolder & libraryCompFolder & selNormative.FileDim
        sSelMeasure = ""
        ' The current choice is read before the list is refilled, so it can be restored
        ' afterwards.
        If Not ComboMeasure.SelectedItem Is Nothing Then
            sSelMeasure = ComboMeasure.SelectedItem.ToString()
        End If

        If DataUtils.populateComboMisure(sFileAndPathDim, ComboMeasure) Then
            If sSelMeasure <> "" Then
                Dim idx As Integer
                ' FindString matches the first item whose text begins with the old text, ignoring
                ' case. A measure that the new standard lacks falls back to the first item.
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

    ''' <summary>
    ''' Refills the material list from the selected normative's material file in the material
    ''' folder, using the same combo filler as the measures. The current material is kept when it is
    ''' still listed.
    ''' </summary>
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
        If DataUtils.populateComboMisure(sFileAndPathMat, ComboMaterial) Then
            If selMat <> "" Then
                Dim iIdx As Integer
                iIdx = ComboMaterial.FindString(selMat)
                ' A match at index 0 and no match both end on the first item, so either way gives
                ' the same result.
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

    ''' <summary>
    ''' Works like populateComboNormativeMaterial, but the file and the material to keep come from
    ''' the steel being edited, so an edited part shows its stored material even if another
    ''' normative is selected.
    ''' </summary>
    Private Sub populateComboSelectedMaterial()

        Dim libraryMaterialFolder As String
        Dim selMat As String
        libraryMaterialFolder = Utils.GetMaterialFolder()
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

    ''' <summary>
    ''' Fills the thickness list for the selected measure from the same dimension file as the
    ''' measures. When the measure has thicknesses, the combo and its label are shown and the
    ''' previous thickness is kept if it is present. When it has none, both are hidden; getSettings
    ''' and this method use that visibility to tell whether a thickness applies.
    ''' </summary>
    Private Sub populateComboThickness()
        Dim libraryDataFolder As String
        Dim libraryCompFolder As String
        libraryDataFolder = Utils.GetLibraryDataFolder(m_iIDNorma)
        libraryCompFolder = Utils.GetLibraryCompFolder(m_iIDFamily)
        Dim sFileAndPathDim As String
        Dim sSelThickness As String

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
        ' A hidden combo means the last measure had no thickness, so its old selection is not
        ' carried over.
        If ComboThickness.Visible Then
            If Not ComboThickness.SelectedItem Is Nothing Then
                sSelThickness = ComboThickness.SelectedItem.ToString()
            End If
        End If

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

    ''' <summary>
    ''' Restores the last used choices from the user's settings, under the keys that saveSettings
    ''' writes, with a default for each missing key. The lists are restored in the order they depend
    ''' on each other: first the standard, the steel type and the normative list, then the
    ''' normative, the measure and the material. Any exception stops the rest of the restore
    ''' silently, so later controls keep the values they had.
    ''' </summary>
    Private Sub getSettings()
        Try
            ComboNorma.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "Norme", CStr(0)))
            ' The steel type is stored counting from 1, while getSteelImage takes an index
            ' counting from 0, hence the minus one.
            m_iIDComponent = GetSetting("IronPROXT-Steels", "Steels", "ComponentAct", "1")
            dropBtnSteel.Appearance.Image = getSteelImage(m_iIDComponent - 1)
            populateComboNormative()
            ComboNormative.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDNormative", CStr(0)))

            ComboMeasure.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDMeasure", CStr(0)))
            ComboMaterial.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDMaterial", CStr(0)))
            ' Flags are stored as numbers. saveSettings writes CInt(True), which is -1, and any
            ' value other than 0 reads back as checked.
            TogglePNPrefix.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "AddPrefix", CStr(0))) = 0)
            ToggleBOM.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "AddToBOM", CStr(1))) = 0)
            ComboPNMode.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "PNMode", CStr(0)))
            txtBOMPrefix.Text = GetSetting("IronPROXT-Steels", "Steels", "PNPrefix", "")
            ToggleUserNamePrefix.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "AddUserNamePrefix", CStr(0))) = 0)
            txtUserNamePrefix.Text = GetSetting("IronPROXT-Steels", "Steels", "UserNamePrefix", "")

            If ComboThickness.Visible Then
                ' The saved thickness index is used only when the current measure has a thickness
                ' list.
                ComboThickness.SelectedIndex = Val(GetSetting("IronPROXT-Steels", "Steels", "IDThickness", CStr(0)))
            End If

            txtLength.Text = GetSetting("IronPROXT-Steels", "Steels", "Length", "100")

            ' The decimals setting is an index into ComboRound, and index n rounds lengths to n
            ' decimals, with 3 as the default.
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

            ' For a new steel placed along a wire with a positive length, the wire's length
            ' replaces the saved one, rounded to a whole number by CInt; for example, 250.7
            ' becomes 251.
            If m_bOnEdit = False Then
                Dim length As Double
                length = Val(GetSetting("IronPROXT-Steels", "Steels", "Length", "100"))

                If Not (m_cPlacement Is Nothing) Then
                    If m_cPlacement.WireLength > 0 Then
                        length = CInt(m_cPlacement.WireLength)
                    End If
                End If
                If ComboRound.SelectedIndex >= 0 Then
                    ' The length is rounded to the chosen number of decimals and shown with a dot
                    ' whatever the culture's separator. For example, a saved 12.3456 with 2
                    ' decimals shows as 12.35.
                    txtLength.Text = Math.Round(New Decimal(length), ComboRound.SelectedIndex).ToString.Replace(",", ".")
                Else
                    txtLength.Text = length.ToString.Replace(",", ".")
                End If
                ' Placing along the wire is restored only for a new steel.
                TogglePlaceAlongWire.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "PlaceAlongWire", CStr(1))) = 0)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the keys getSettings reads, and the dialog position Load reads; a length
    ''' updateComponent refused is not kept.
    ''' </summary>
    Private Sub saveSettings()
        SaveSetting("IronPROXT-Steels", "Steels", "Norme", ComboNorma.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "ComponentAct", m_iIDComponent)
        SaveSetting("IronPROXT-Steels", "Steels", "IDNormative", ComboNormative.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "IDMeasure", ComboMeasure.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "IDMaterial", ComboMaterial.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "AddPrefix", CInt(TogglePNPrefix.Checked))
        SaveSetting("IronPROXT-Steels", "Steels", "AddToBOM", CInt(ToggleBOM.Checked))
        SaveSetting("IronPROXT-Steels", "Steels", "PNMode", ComboPNMode.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "PNPrefix", txtBOMPrefix.Text)
        SaveSetting("IronPROXT-Steels", "Steels", "AddUserNamePrefix", CInt(ToggleUserNamePrefix.Checked))
        SaveSetting("IronPROXT-Steels", "Steels", "UserNamePrefix", txtUserNamePrefix.Text)
        SaveSetting("IronPROXT-Steels", "Steels", "IDThickness", ComboThickness.SelectedIndex)
        If ErrorProvider.GetError(txtLength) = "" Then SaveSetting("IronPROXT-Steels", "Steels", "Length", txtLength.Text.Replace(",", "."))
        SaveSetting("IronPROXT-Steels", "Steels", "Decimals", ComboRound.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "StartTaperOn", CInt(ToggleStartSection.Checked))
        SaveSetting("IronPROXT-Steels", "Steels", "EndTaperOn", CInt(ToggleEndSection.Checked))
        SaveSetting("IronPROXT-Steels", "Steels", "IDStartTaperOrient", ComboOrientStart.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "IDEndTaperOrient", ComboOrientEnd.SelectedIndex)
        ' Numbers are stored with a dot because Val, which reads them back, accepts only a dot as
        ' the decimal separator in any culture.
        SaveSetting("IronPROXT-Steels", "Steels", "StartTaperAngle", txtAngleStart.Text.Replace(",", "."))
        SaveSetting("IronPROXT-Steels", "Steels", "EndTaperAngle", txtAngleEnd.Text.Replace(",", "."))
        SaveSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", CInt(ToggleCreateJTAttach.Checked))
        SaveSetting("IronPROXT-Steels", "Steels", "PartNameMode", ComboPartName.SelectedIndex)
        SaveSetting("IronPROXT-Steels", "Steels", "CutTollerance", txtCutToll.Text.Replace(",", "."))
        SaveSetting("IronPROXT-Steels", "Steels", "PlaceAlongWire", CInt(TogglePlaceAlongWire.Checked))
        ' The window position goes in its own Dialog section, apart from the steel choices.
        SaveSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top)
        SaveSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left)
    End Sub

    ''' <summary>
    ''' The picture of steel type iIndex + 1, the one its OptS button shows.
    ''' </summary>
    Private Function getSteelImage(ByVal iIndex As Integer) As Image
        Select Case iIndex
            Case 0 : Return My.Resources.profilati_01
            Case 1 : Return My.Resources.profilati_02
            Case 2 : Return My.Resources.profilati_03
            Case 3 : Return My.Resources.profilati_04
            Case 4 : Return My.Resources.profilati_05
            Case 5 : Return My.Resources.profilati_06
            Case 6 : Return My.Resources.profilati_07
            Case 7 : Return My.Resources.profilati_008
            Case 8 : Return My.Resources.profilati_009
            Case 9 : Return My.Resources.profilati_010
            Case 10 : Return My.Resources.profilati_011
            Case 11 : Return My.Resources.profilati_012
            Case 12 : Return My.Resources.profilati_013
            Case 13 : Return My.Resources.profilati_014
            Case 14 : Return My.Resources.profilati_015
            Case 15 : Return My.Resources.profilati_016
            Case 16 : Return My.Resources.profilati_017
            Case 17 : Return My.Resources.profilati_018
            ' Every index above 17, and every negative index, gets the last picture.
            Case Else : Return My.Resources.profilati_019
        End Select
    End Function

    ''' <summary>
    ''' The steel's end tapers into the ends popup: a section is on when its angle is not 0.
    ''' </summary>
    Private Sub getTaperSettings()
        ToggleStartSection.Checked = (m_cCompToEdit.StartTaperAngle <> 0)
        txtAngleStart.Text = m_cCompToEdit.StartTaperAngle.ToString.Replace(",", ".")
        ' The orientation is stored as the combo index, the same value that updateComponent saves
        ' from SelectedIndex.
        ComboOrientStart.SelectedIndex = m_cCompToEdit.StartTaperOrientation
        ToggleEndSection.Checked = (m_cCompToEdit.EndTaperAngle <> 0)
        txtAngleEnd.Text = m_cCompToEdit.EndTaperAngle.ToString.Replace(",", ".")
        ComboOrientEnd.SelectedIndex = m_cCompToEdit.EndTaperOrientation
    End Sub

    ''' <summary>
    ''' The steel into the controls. A measure or thickness the library no longer lists is marked
    ''' with its "not found" label.
    ''' </summary>
    Private Sub updateDialog()
        Try
            With m_cCompToEdit
                m_iIDComponent = .IDTypeComponent
                dropBtnSteel.Appearance.Image = getSteelImage(m_iIDComponent - 1)
                dropBtnSteel.Tag = CStr(m_iIDComponent)
                ' A user standard has no library folder and is found by its name.
                Dim iIdx As Integer = .IDNormativa
                If Utils.GetLibraryDataFolder(.IDNormativa) = "" Then iIdx = ComboNorma.FindStringExact(.UserNormative)
                ' When the standard is already selected, setting the index would change nothing,
                ' so the normative list is refilled here directly.
                If ComboNorma.SelectedIndex <> iIdx Then
                    ComboNorma.SelectedIndex = iIdx
                Else
                    populateComboNormative()
                End If
                ' The normative is matched by its dimension file. If several entries share that
                ' file, the last match wins; if none matches, the selection stays as it was.
                For i As Integer = 0 To ComboNormative.Items.Count - 1
                    If CType(ComboNormative.Items(i), NormativeData).FileDim = .FileData Then ComboNormative.SelectedIndex = i
                Next

                iIdx = ComboMeasure.FindStringExact(.Code)
                If iIdx >= 0 Then
                    ComboMeasure.SelectedIndex = iIdx
                Else
                    lblCodeNotFound.Visible = True
                    ErrorProvider.SetError(ComboMeasure, lblCodeNotFound.Text)
                End If
                If ComboThickness.Items.Count > 0 Then
                    iIdx = -1
                    For i As Integer = 0 To ComboThickness.Items.Count - 1
                        ' Thicknesses are compared as numbers, so a list entry of "5.0" matches a
                        ' stored 5.
                        If Val(ComboThickness.Items(i).ToString) = .Thickness Then iIdx = i
                    Next
                    If iIdx >= 0 Then
                        ComboThickness.SelectedIndex = iIdx
                    Else
                        lblThicknessNotFound.Visible = True
                        ErrorProvider.SetError(ComboThickness, lblThicknessNotFound.Text)
                    End If
                End If
                iIdx = ComboMaterial.FindStringExact(.Material)
                If iIdx >= 0 Then ComboMaterial.SelectedIndex = iIdx

                ' The stored decimals are used only when they are a valid ComboRound index. For
                ' example, 2 rounds a length of 100.456 to 100.46.
                If .NumOfDecimalInLen >= 0 And .NumOfDecimalInLen < ComboRound.Items.Count Then ComboRound.SelectedIndex = .NumOfDecimalInLen
                If ComboRound.SelectedIndex >= 0 Then
                    txtLength.Text = Math.Round(.Length, ComboRound.SelectedIndex).ToString.Replace(",", ".")
                Else
                    txtLength.Text = .Length.ToString.Replace(",", ".")
                End If

                ToggleCreateJTAttach.Checked = .CreateConnectors
                ToggleCutStart.Checked = .CreateStartCut
                ToggleCutEnd.Checked = .CreateEndCut
                txtCutToll.Text = .CutTollerance.ToString.Replace(",", ".")

                ToggleBOM.Checked = .AddToBOM
                ' The restricted form keeps the part number mode Load forced.
                If Not m_bLicenseExpired Then ComboPNMode.SelectedIndex = .PartNumberAuto
                txtPN.Text = .PartNumber
                txtDescr.Text = .Description
                TogglePNPrefix.Checked = .AddPrefixTOPartNumber
                txtBOMPrefix.Text = .PrefixPartNumber
                ComboPartName.SelectedIndex = .PartNameMode
                ToggleUserNamePrefix.Checked = .AddPrefixTOUserName
                txtUserNamePrefix.Text = .PrefixUserName

                ' The part's custom properties fill the grid from the top; it grows by five rows
                ' when they do not fit.
                GridCustom.Rows.Clear()
                GridCustom.Rows.Add(25)
                Dim tCustoms() As tCustomData = .CustomData
                If Not tCustoms Is Nothing Then
                    Dim iRow As Integer = 0
                    For i As Integer = 0 To tCustoms.Length - 1
                        ' Entries with an empty title are skipped, and in VB a Nothing title
                        ' compares equal to an empty one. updateComponent stores every grid row,
                        ' so the empty rows it saves do not come back as gaps.
                        If tCustoms(i).strTitle <> "" Then
                            ' With 25 rows, writing the 25th title (iRow 24) first adds five rows,
                            ' making 30, so the last row stays empty.
                            If iRow >= GridCustom.RowCount - 1 Then GridCustom.Rows.Add(5)
                            GridCustom.Rows(iRow).Cells(0).Value = tCustoms(i).strTitle
                            GridCustom.Rows(iRow).Cells(1).Value = tCustoms(i).strValue
                            iRow += 1
                        End If
                    Next
                End If
            End With
            ' Taper values are read after the rest of the steel. An exception earlier in the With
            ' block skips this call and is swallowed.
            getTaperSettings()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The controls into the steel, then its geometry: Create makes the part on the first update of
    ''' a new steel and attaches it to the steel it was dropped on; later updates, and an edit,
    ''' rebuild the part in place. A length that is not above 0 is refused and marked on the box.
    ''' </summary>
    Private Sub updateComponent()
        ' Commas become dots because Val reads only a dot as the decimal separator, so "12,5"
        ' gives 12.5. Text that does not start with a number gives 0 and is refused.
        Dim dLength As Double = Val(txtLength.Text.Replace(",", "."))
        If dLength <= 0 Then
            ErrorProvider.SetError(txtLength, lblLen.Text & " > 0")
            Exit Sub
        End If
        ' Clearing the error here is what lets saveSettings keep this length.
        ErrorProvider.SetError(txtLength, "")

        ' A new steel object is made only when none exists yet; later updates overwrite the same
        ' object's fields.
        If m_cCompToEdit Is Nothing Then m_cCompToEdit = New IPROSteels
        With m_cCompToEdit
            .IDTypeComponent = m_iIDComponent
            .IDNormativa = m_iIDNorma
            .UserNormative = ComboNorma.Text
            Dim cNormative As NormativeData = ComboNormative.SelectedItem
            .FileData = cNormative.FileDim
            .FileMaterial = cNormative.FileMat
            .Normative = cNormative.Name
            .NormativeDescription = cNormative.Description
            .Code = ComboMeasure.Text
            ' Without a thickness list, the thickness is stored as 0, and updateDialog looks for a
            ' thickness only when the list has items.
            If ComboThickness.Items.Count > 0 Then
                .Thickness = Val(ComboThickness.Text.Replace(",", "."))
            Else
                .Thickness = 0
            End If
            .Material = ComboMaterial.Text
            .NumOfDecimalInLen = ComboRound.SelectedIndex
            .Length = dLength

            ' Both angles are reset first, so an end that is switched off is stored as 0, which
            ' getTaperSettings reads back as off. A typed angle of 0 with the toggle on is also
            ' read back as off.
            .StartTaperAngle = 0
            .EndTaperAngle = 0
            If ToggleStartSection.Checked Then .StartTaperAngle = Val(txtAngleStart.Text.Replace(",", "."))
            If ToggleEndSection.Checked Then .EndTaperAngle = Val(txtAngleEnd.Text.Replace(",", "."))
            .StartTaperOrientation = ComboOrientStart.SelectedIndex
            .EndTaperOrientation = ComboOrientEnd.SelectedIndex

            .CreateConnectors = ToggleCreateJTAttach.Checked
            .CreateStartCut = ToggleCutStart.Checked
            .CreateEndCut = ToggleCutEnd.Checked
            .CutTollerance = Val(txtCutToll.Text.Replace(",", "."))

            .AddToBOM = ToggleBOM.Checked
            .PartNumberAuto = ComboPNMode.SelectedIndex
            .PartNumber = txtPN.Text
            .Description = txtDescr.Text
            .AddPrefixTOPartNumber = TogglePNPrefix.Checked
            .PrefixPartNumber = txtBOMPrefix.Text
            .PartNameMode = ComboPartName.SelectedIndex
            .AddPrefixTOUserName = ToggleUserNamePrefix.Checked
            .PrefixUserName = txtUserNamePrefix.Text

            ' Density and finish come from the standard's material file in the material folder.
            Dim strMaterialFolder As String = Utils.GetMaterialFolder()
            If Not strMaterialFolder.EndsWith("\") Then strMaterialFolder &= "\"
            Dim strTexture As String = ""
            .Density = DataUtils.GetMaterialDensity(strMaterialFolder & .FileMaterial, .Material, strTexture)
            .Texture = strTexture

            ' There is one entry per grid row, empty rows included. Blank cells give Nothing
            ' strings, which updateDialog skips when it reads the titles back.
            Dim tCustoms(GridCustom.Rows.Count - 1) As tCustomData
            For i As Integer = 0 To GridCustom.Rows.Count - 1
                tCustoms(i).strTitle = GridCustom.Rows(i).Cells(0).Value
                tCustoms(i).strValue = GridCustom.Rows(i).Cells(1).Value
            Next
            .CustomData = tCustoms
        End With

        ' With no part yet, this is a new steel. Create builds it from the placement, and only
        ' then can setConnectorPosition move it onto the drop target's attach points. That move
        ' happens when connectors were requested and the steel was dropped on a start or an end.
        If m_objShapePart Is Nothing Then
            m_objShapePart = m_cCompToEdit.Create(m_cPlacement)
            If (m_cPlacement.AttachedToStart Or m_cPlacement.AttachedToEnd) And m_cCompToEdit.CreateConnectors Then
                m_cCompToEdit.setConnectorPosition(m_cPlacement.TShapeOverDrop.instanceshape, m_objShapePart, m_cPlacement)
            End If
        Else
            ' ComboEditMode 1 and 2 give the steel's data to every steel of the part's former type, in
            ' its assembly or in the whole scene; 0 rebuilds this part only.
            Dim iPartType As Integer = 0
            ' The type is read from the part before CreateInPart rebuilds it, so it holds the type
            ' the part had before this update.
            If ComboEditMode.SelectedIndex > 0 Then iPartType = New IPROSteels(m_objShapePart).IDTypeComponent
            m_cCompToEdit.CreateInPart(m_objShapePart)
            If ComboEditMode.SelectedIndex > 0 Then
                Dim cReplaceSteels As New GARSAVIKReplaceSteels
                cReplaceSteels.MainSteel = m_cCompToEdit
                cReplaceSteels.ICPage = m_objPage
                If ComboEditMode.SelectedIndex = 1 Then cReplaceSteels.ChangeSteelsInAssembly(iPartType, True) Else cReplaceSteels.ChangeSteelsInScene(iPartType, True)
            End If
        End If
        m_cIZElement = m_cCompToEdit.IZElementPart

        ' The automatic part-number modes fill these on the steel.
        txtPN.Text = m_cCompToEdit.PartNumber
        ' These text boxes are refreshed after the part is created or rebuilt, so they show the
        ' values the steel holds once it has been built.
        txtDescr.Text = m_cCompToEdit.Description
    End Sub

#End Region

End Class
