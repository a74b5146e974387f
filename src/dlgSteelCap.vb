' Drives a dialog that creates or edits a steel end cap held in an IPROSteelEndCap object, which
' the caller must assign before the form loads. On load the controls are filled either from
' last-used registry settings, for a new cap that is built at once, or from the object's current
' values when editing. OK and Apply run GetUpdateMode to find what changed, then UpdateSteelCap
' copies every control value into the object and triggers a full rebuild, a BOM-only refresh or a
' thickness update. Closing a new cap that was never applied deletes it. m_bOnEdit, m_bOnInit and
' m_bApplyPressed are shared by the handlers to choose these paths.
Imports interop.ICApiIronCAD


Public Class dlgSteelCap

    ''' <summary>
    ''' False while the dialog is creating a new cap; True when editing an existing one or after the
    ''' first Apply, so closing keeps the element.
    ''' </summary>
    Private m_bOnEdit As Boolean
    ''' <summary>
    ''' True only while the Load handler fills controls, so the grid and overlay-combo handlers
    ''' ignore the events that filling raises.
    ''' </summary>
    Private m_bOnInit As Boolean
    ''' <summary>
    ''' Set by UpdateComponent; FormClosed checks it to decide whether an unapplied new cap is
    ''' deleted.
    ''' </summary>
    Private m_bApplyPressed As Boolean
    ''' <summary>
    ''' The cap being edited; almost every handler reads it, so it must be assigned before the form
    ''' is shown.
    ''' </summary>
    Private m_cIPROSteelCap As IPROSteelEndCap


    ''' <summary>
    ''' Write-only injection point for the cap object; Load dereferences it without a null check, so
    ''' assign it before showing the form.
    ''' </summary>
    Public WriteOnly Property IPROSteelEndCap() As IPROSteelEndCap
        Set(ByVal Value As IPROSteelEndCap)
            m_cIPROSteelCap = Value

        End Set
    End Property

    ''' <summary>
    ''' Tells Load to read the values from the existing cap instead of from the registry defaults;
    ''' also decides whether FormClosed may delete the element.
    ''' </summary>
    Public WriteOnly Property OnEdit() As Boolean

        Set(ByVal Value As Boolean)
            m_bOnEdit = Value
        End Set

    End Property

    ''' <summary>
    ''' setActiveLanguage runs before InitializeComponent, so whatever it sets is in place when the
    ''' designer code creates the controls.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Window Form.
        setActiveLanguage()
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Keeps a restored position usable: only the dialog's top-left corner is tested against the
    ''' main frame rectangle, and each axis that falls outside is centred on the frame. Example:
    ''' frame left 0, right 1000, dialog width 400, saved Left 1200; 1200 &gt; 1000, so Left becomes
    ''' 500 - 200 = 300. Any failure, such as a missing frame, leaves the position unchanged.
    ''' </summary>
    Private Sub SetDialogPosition()
        Try
            Dim iZFrame As IZFrame = Me.m_cIPROSteelCap.IZBaseApp.Frame
            Dim iLeftF As Integer
            Dim iLeftR As Integer
            Dim iTopF As Integer
            Dim iTopR As Integer

            ' Output order is left, top, right, bottom, so iLeftR and iTopR hold the right and
            ' bottom edges.
            Call iZFrame.GetWindowRect(iLeftF, iTopF, iLeftR, iTopR)

            Dim iLeft As Integer = Me.Left
            Dim iTop As Integer = Me.Top
            ' The horizontal and vertical checks are independent, so one axis can be recentred
            ' while the other keeps its saved value.
            If iLeft < iLeftF Or iLeft > iLeftR Then iLeft = CInt(((iLeftF + iLeftR) / 2) - (Me.Width / 2))
            If iTop > iTopR Or iTop < iTopF Then iTop = CInt((iTopR + iTopF) / 2 - (Me.Height / 2))

            Me.Left = iLeft
            Me.Top = iTop
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Order matters here: the position is restored and clamped first, m_bOnInit is raised before
    ''' any control is filled, and the part-number and material combos are populated before
    ''' GetSettings selects indexes in them.
    ''' </summary>
    Private Sub dlgSteelCap_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' DPI SCALE Ridimensionamento icone
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception

        End Try

        ' The stored value falls back to the designer position on first use; Val turns a bad or
        ' empty string into 0.
        Me.Top = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Top", Me.Top))
        Me.Left = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Left", Me.Left))

        SetDialogPosition()

        m_bOnInit = True
        initGridCustom()

        ' The order of these four items sets the index meaning used by
        ' ComboPNMode_SelectedIndexChanged and stored in the cap's PartNumberAuto.
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_AUTO)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM1)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM2)
        ComboPNMode.SelectedIndex = 0

        Call populateComboSelectedMaterial()
        Call populateComboCapThickness()

        ' ComboShapePos is offered only for the steel types listed here; SetItemCapState later
        ' shows it only when it is enabled.
        If m_cIPROSteelCap.SteelType = 1 Or m_cIPROSteelCap.SteelType = 2 Or m_cIPROSteelCap.SteelType = 5 Or m_cIPROSteelCap.SteelType = 6 Or m_cIPROSteelCap.SteelType = 15 Then
            ComboShapePos.Enabled = True
            ComboShapePos.Visible = True
        Else
            ComboShapePos.Enabled = False
        End If

        ' Same gating for the triangular option with its own type list; Enabled is what
        ' SetItemCapState tests before making it visible.
        If m_cIPROSteelCap.SteelType = 5 Or m_cIPROSteelCap.SteelType = 4 Or m_cIPROSteelCap.SteelType = 6 Or m_cIPROSteelCap.SteelType = 15 Then
            ToggleTriangular.Visible = True
            ToggleTriangular.Enabled = True
        Else
            ToggleTriangular.Enabled = False
        End If

        txtCapHeight.Text = m_cIPROSteelCap.CapHeight
        txtCapWidth.Text = m_cIPROSteelCap.CapWidth

        ' New cap: restore last-used values, size the cap from the steel section box plus the
        ' offset, and build it straight away with a full update.
        If Not m_bOnEdit Then
            Call GetSettings()

            Dim dOffSet As Double

            ' Commas are replaced because Val only accepts a dot as the decimal separator.
            ' Example: "5,5" becomes 5.5.
            dOffSet = Val(TxtOffsetCap.Text.Replace(",", "."))

            ' per valutare lo spessore
            txtCapWidth.Text = m_cIPROSteelCap.SteelSBoxWidth + dOffSet
            ' Example: section box 80 x 120 with offset 5.5 gives cap width 85.5 and height 125.5.
            txtCapHeight.Text = m_cIPROSteelCap.SteelSBoxHeight + dOffSet

            ' Mode 1 runs the full UpdateSteelCap on the object, so a new cap appears as soon as
            ' the dialog opens.
            Call UpdateSteelCap(1)

            ' Aggiorna lo stato dei connectors
            If m_cIPROSteelCap.CreateConnectors Then
                m_cIPROSteelCap.UpdateConnectorState()
            End If

        Else
            ' Editing: every control is loaded from the cap so GetUpdateMode can later compare
            ' against the same values.
            ComboType.SelectedIndex = m_cIPROSteelCap.CapType

            If m_cIPROSteelCap.PlacementType = 0 Then
                ' Inverse of the sizing done for a new cap: width 85.5 on an 80 section box gives
                ' back an offset of 5.5; height is not used here.
                TxtOffsetCap.Text = m_cIPROSteelCap.CapWidth - m_cIPROSteelCap.SteelSBoxWidth
            End If
            ComboThickness.Text = m_cIPROSteelCap.CapThickness.ToString.Replace(",", ".")
            txtOffset.Text = m_cIPROSteelCap.Offset.ToString.Replace(",", ".")

            ' A zero chamfer or round size falls back to the last stored parameter, or 10 when
            ' none is stored.
            If m_cIPROSteelCap.CapChamferRound > 0 Then
                txtParam.Text = m_cIPROSteelCap.CapChamferRound.ToString.Replace(",", ".")
            Else
                txtParam.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Parameter", 10))
            End If

            TogglePNPrefix.Checked = m_cIPROSteelCap.AddPrefixTOPartNumber
            ToggleBOM.Checked = m_cIPROSteelCap.AddToBOM

            ComboPNMode.SelectedIndex = m_cIPROSteelCap.PartNumberAuto
            ComboPartName.SelectedIndex = m_cIPROSteelCap.PartNameMode

            txtBOMPrefix.Text = m_cIPROSteelCap.PrefixPartNumber
            ToggleUserNamePrefix.Checked = m_cIPROSteelCap.AddPrefixTOUserName
            txtUserNamePrefix.Text = m_cIPROSteelCap.PrefixUserName

            txtDescr.Text = m_cIPROSteelCap.Description
            txtPN.Text = m_cIPROSteelCap.PartNumber

            ToggleTriangular.Checked = m_cIPROSteelCap.CapTriangularShape

            ComboShapePos.SelectedIndex = m_cIPROSteelCap.CapShapeSide

            ToggleCreateHoles.Checked = m_cIPROSteelCap.ApplyHoles

            ' A zero reinforcement height is replaced by 100 on the object itself, the same
            ' default GetSettings uses, before the text box reads it.
            If m_cIPROSteelCap.AltReinforcement = 0 Then m_cIPROSteelCap.AltReinforcement = 100

            '' Fori
            ToggleHole1.Checked = m_cIPROSteelCap.Hole1_On
            ToggleHole2.Checked = m_cIPROSteelCap.Hole2_On
            ToggleHole3.Checked = m_cIPROSteelCap.Hole3_On
            ToggleHole4.Checked = m_cIPROSteelCap.Hole4_On

            TxtDiam.Text = m_cIPROSteelCap.HoleDiameter
            TxtA.Text = m_cIPROSteelCap.DistHole_A
            txtB.Text = m_cIPROSteelCap.DistHole_B
            txtX.Text = m_cIPROSteelCap.DistHole_X
            txtY.Text = m_cIPROSteelCap.DistHole_Y

            txtEnforcementL.Text = m_cIPROSteelCap.LenReinforcement
            txtEnforcementH.Text = m_cIPROSteelCap.AltReinforcement
            ToggleCreateJTAttach.Checked = m_cIPROSteelCap.CreateConnectors

            ' Custom data is copied by index, so grid row i always holds array entry i; entries
            ' with an empty title or value leave their row untouched.
            Dim cData() As tCustomData
            cData = m_cIPROSteelCap.CustomData
            If Not cData Is Nothing Then
                For i As Integer = 0 To cData.Length - 1
                    If cData(i).strTitle <> "" And cData(i).strValue <> "" Then
                        ' Rows are added five at a time until at least one row follows index i.
                        ' Example: 25 rows and i = 24 gives 24 >= 24, so 5 rows are added, making
                        ' 30.
                        Do While i >= GridCustom.RowCount - 1
                            GridCustom.Rows.Add(5)
                        Loop
                        GridCustom.Rows(i).Cells(0).Value = cData(i).strTitle
                        GridCustom.Rows(i).Cells(1).Value = cData(i).strValue
                    End If
                Next
            End If
        End If

        ' Aggiornamento stato controlli dialog
        SetItemCapState()

        m_bOnInit = False

    End Sub

    ''' <summary>
    ''' Position is saved on every close. A new cap whose Apply was never pressed is deleted, so
    ''' Cancel or the close box discards it; an edited cap is kept as is.
    ''' </summary>
    Private Sub dlgSteelCap_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        SaveSetting("IronPROXT-SteelCap", "Dialog", "Top", Me.Top)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "Left", Me.Left)

        If Not m_bOnEdit Then
            If Not m_bApplyPressed Then
                m_cIPROSteelCap.DeleteSteelCapElement()
            End If
        End If

        ' Resets the page interactor and gives focus back to the main frame; a failure to set
        ' focus is ignored.
        Call Utils.ResetInteractor(m_cIPROSteelCap.Page)

        Try
            Call apiSetFocus(m_cIPROSteelCap.IZBaseApp.Frame.HWND)
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Each time the dialog is reactivated the cap is selected again in the document, so tools used
    ''' in the main window act on it.
    ''' </summary>
    Private Sub dlgSteelCap_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Try
            If m_cIPROSteelCap.SteelEndCapElement IsNot Nothing Then
                verifySelection()
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Compares only the first selected element with the cap by Id. If nothing is selected, or
    ''' something else is, the selection is replaced by the cap alone and the document refreshed.
    ''' Any failure leaves the selection as it was.
    ''' </summary>
    Private Sub verifySelection()
        Try
            If m_cIPROSteelCap.SteelEndCapElement Is Nothing Then Exit Sub

            Try
                Dim iZActiveDoc As IZSceneDoc = m_cIPROSteelCap.IZBaseApp.ActiveDoc
                Dim iSelectionMgr As IZSelectionMgr = iZActiveDoc.SelectionMgr

                Dim iElem As IZElement = Nothing
                Dim oElemArray As Object = iSelectionMgr.GetSelectedElements()

                If Not oElemArray Is Nothing Then
                    ' GetSelectedElements returns an untyped object, so length and indexing are
                    ' resolved at run time.
                    If oElemArray.length > 0 Then
                        iElem = oElemArray(0)
                    End If
                End If


                If iElem Is Nothing Then

                    iSelectionMgr.RemoveAllFromSelection()
                    iSelectionMgr.AddElementToSelection(m_cIPROSteelCap.SteelEndCapElement, True)
                    iZActiveDoc.Update()

                Else

                    If iElem.Id <> m_cIPROSteelCap.SteelEndCapElement.Id Then
                        iSelectionMgr.RemoveAllFromSelection()
                        iSelectionMgr.AddElementToSelection(m_cIPROSteelCap.SteelEndCapElement, True)
                        iZActiveDoc.Update()
                    End If

                End If

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Makes sure the cap is selected, then focuses the main frame and posts an F10 key-down to it;
    ''' the post is asynchronous, so the frame handles the key after this handler returns.
    ''' </summary>
    Private Sub btnTriBall_Click(sender As System.Object, e As System.EventArgs) Handles btnTriBall.Click

        ' Verifica per triball
        verifySelection()

        Try
            Call apiSetFocus(m_cIPROSteelCap.IZBaseApp.Frame.HWND)
            Call apiPostMessage(m_cIPROSteelCap.IZBaseApp.Frame.HWND, WM_KEYDOWN, System.Windows.Forms.Keys.F10, Nothing)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    Private Sub btnInfo_Click(sender As System.Object, e As System.EventArgs) Handles btnInfo.Click

        Dim objLic As New IPROMain.IPROLic(m_cIPROSteelCap.IZBaseApp)
        objLic.showInformations(GetAppFolder() + "\IronPROXT.lic", My.Application.Info.Title, My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision)
        objLic = Nothing
    End Sub

#Region "Control Buttons"

    ''' <summary>
    ''' OK applies like Apply and then closes; since UpdateComponent sets m_bApplyPressed,
    ''' FormClosed keeps a new cap.
    ''' </summary>
    Private Sub btnOk_Click(sender As System.Object, e As System.EventArgs) Handles btnOk.Click

        UpdateComponent()
        Me.Close()

    End Sub

    Private Sub btnApply_Click(sender As System.Object, e As System.EventArgs) Handles btnApply.Click

        UpdateComponent()

    End Sub


#End Region

#Region "Drop Down Index Changed"


    ''' <summary>
    ''' Empty handler; width and height are recomputed in the KeyPress and Validating handlers
    ''' instead.
    ''' </summary>
    Private Sub TextOffsetCap_TextChanged(sender As System.Object, e As System.EventArgs) Handles TxtOffsetCap.TextChanged

    End Sub

    ''' <summary>
    ''' Tab or Enter recomputes the cap size at once by calling the validating handler directly with
    ''' a fresh, unused CancelEventArgs.
    ''' </summary>
    Private Sub TextOffsetCap_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TxtOffsetCap.KeyPress

        ''Verifica la validità del Keycode inserito se premuto invio cambia il valore selezionato
        If e.KeyChar = ControlChars.Tab Or e.KeyChar = ControlChars.Cr Then

            Call TextOffsetCap_Validating(TxtOffsetCap, New System.ComponentModel.CancelEventArgs())

        End If

    End Sub
    ''' <summary>
    ''' Recomputes cap width and height from the section box plus the typed offset. e.Cancel is
    ''' never set, so focus is never held here.
    ''' </summary>
    Private Sub TextOffsetCap_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TxtOffsetCap.Validating

        Dim dOffSet As Double

        dOffSet = Val(TxtOffsetCap.Text.Replace(",", "."))

        ' per valutare lo spessore
        txtCapWidth.Text = m_cIPROSteelCap.SteelSBoxWidth + dOffSet
        txtCapHeight.Text = m_cIPROSteelCap.SteelSBoxHeight + dOffSet

    End Sub

#End Region

    ''' <summary>
    ''' Hides the overlay combos and clears the grid selection before comparing, so only values
    ''' already written to grid cells are read. After an update the dialog counts as editing, and
    ''' the values are stored as the next defaults.
    ''' </summary>
    Private Sub UpdateComponent()

        m_bApplyPressed = True

        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
        GridCustom.ClearSelection()

        ' 0 means nothing changed, so the object is left untouched; SaveSettings still runs.
        Dim iUpdate As Integer = GetUpdateMode()
        If iUpdate <> 0 Then UpdateSteelCap(iUpdate)
        m_bOnEdit = True
        SaveSettings()

    End Sub


    ''' <summary>
    ''' Any zero, negative or unparsable thickness becomes 10. Example: "abc" gives Val 0, so the
    ''' text becomes "10"; "2,5" is read as 2.5 and kept.
    ''' </summary>
    Private Sub ComboThickness_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ComboThickness.Validating

        Dim dThickness As Double
        dThickness = Val(ComboThickness.Text.Replace(",", "."))
        If dThickness <= 0 Then ComboThickness.Text = "10"

    End Sub
    ''' <summary>
    ''' Same rule for the chamfer or round size: values at or below 0 become 10.
    ''' </summary>
    Private Sub txtParam_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtParam.Validating
        Dim dParam As Double
        dParam = Val(txtParam.Text.Replace(",", "."))
        If dParam <= 0 Then txtParam.Text = "10"
    End Sub

    ''' <summary>
    ''' Indexes 0 and 1 take no size parameter; 2 and 3 show it as a chamfer or round size.
    ''' GetUpdateMode compares CapChamferRound only when the index is above 1 to match this.
    ''' </summary>
    Private Sub ComboType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboType.SelectedIndexChanged
        Select Case ComboType.SelectedIndex
            Case 0
                lblParam.Visible = False
                txtParam.Visible = False
            Case 1
                lblParam.Visible = False
                txtParam.Visible = False
            Case 2
                lblParam.Visible = True
                txtParam.Visible = True
                lblParam.Text = My.Resources.LBL_CHAMFER
            Case 3
                lblParam.Visible = True
                txtParam.Visible = True
                lblParam.Text = My.Resources.LBL_ROUND
        End Select
    End Sub

    ''' <summary>
    ''' Index 0 locks both description and part number; 1 unlocks both; 2 unlocks only the
    ''' description; 3 unlocks only the part number. WhiteSmoke marks the locked boxes.
    ''' </summary>
    Private Sub ComboPNMode_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboPNMode.SelectedIndexChanged

        If ComboPNMode.SelectedIndex = 0 Then
            txtDescr.Enabled = False
            txtPN.Enabled = False
            txtDescr.BackColor = Color.WhiteSmoke
            txtPN.BackColor = Color.WhiteSmoke

        ElseIf ComboPNMode.SelectedIndex = 1 Then
            txtDescr.Enabled = True
            txtPN.Enabled = True
            txtDescr.BackColor = Color.White
            txtPN.BackColor = Color.White
        ElseIf ComboPNMode.SelectedIndex = 2 Then
            ' Custom + Auto

            txtDescr.Enabled = True
            txtPN.Enabled = False
            txtDescr.BackColor = Color.White
            txtPN.BackColor = Color.WhiteSmoke
        ElseIf ComboPNMode.SelectedIndex = 3 Then
            txtDescr.Enabled = False
            txtPN.Enabled = True
            txtDescr.BackColor = Color.WhiteSmoke
            txtPN.BackColor = Color.White

        End If

    End Sub

    ''' <summary>
    ''' Tag holds the grid cell the overlay combo currently edits, set in GridCustomData_CellEnter;
    ''' each keystroke is written straight into that cell. A null Tag means the combo is not
    ''' attached to a cell.
    ''' </summary>
    Private Sub ComboCustomValues_TextChanged(sender As System.Object, e As System.EventArgs) Handles ComboCustomValues.TextChanged
        If m_bOnInit Then Exit Sub
        Dim dataCell As DataGridViewCell
        dataCell = ComboCustomValues.Tag
        If Not dataCell Is Nothing Then
            dataCell.Value = ComboCustomValues.Text
        End If
    End Sub

    ''' <summary>
    ''' Title counterpart of the value handler above, writing into the column 0 cell held in Tag.
    ''' </summary>
    Private Sub ComboCustomTitles_TextChanged(sender As System.Object, e As System.EventArgs) Handles ComboCustomTitles.TextChanged
        If m_bOnInit Then Exit Sub
        Dim dataCell As DataGridViewCell
        dataCell = ComboCustomTitles.Tag
        If Not dataCell Is Nothing Then
            dataCell.Value = ComboCustomTitles.Text
        End If
    End Sub

    ''' <summary>
    ''' Clearing the selection lets the next CellEnter fire again when the user returns to the same
    ''' cell.
    ''' </summary>
    Private Sub GridCustomData_Leave(sender As Object, e As System.EventArgs) Handles GridCustom.Leave
        GridCustom.ClearSelection()
    End Sub

    ''' <summary>
    ''' The overlay combos are positioned in the grid's parent, not in the grid, so scrolling would
    ''' leave them over the wrong cell; they are hidden instead.
    ''' </summary>
    Private Sub GridCustom_Scroll(sender As System.Object, e As System.Windows.Forms.ScrollEventArgs) Handles GridCustom.Scroll
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
    End Sub

    ''' <summary>
    ''' Switching tab pages hides the overlays for the same reason and clears the selection so a
    ''' later click re-enters a cell.
    ''' </summary>
    Private Sub TabData_Click(sender As System.Object, e As System.EventArgs) Handles TabData.Click
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
        GridCustom.ClearSelection()
    End Sub

    ''' <summary>
    ''' Editing is done by laying a ComboBox over the entered cell instead of using a grid editor.
    ''' The combo is moved to the grid's parent and offset by the grid's position plus the cell
    ''' rectangle; its Tag is set to the cell so typing writes back to it. Column 0 uses the titles
    ''' combo; column 1 fills the values combo from the title in column 0 of the same row.
    ''' Exceptions, such as header indexes, are ignored.
    ''' </summary>
    Private Sub GridCustomData_CellEnter(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridCustom.CellEnter
        If m_bOnInit Then Exit Sub

        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False

        Try
            Dim rec As Rectangle
            rec = GridCustom.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)

            If e.ColumnIndex = 0 Then
                ComboCustomTitles.Parent = GridCustom.Parent
                ComboCustomTitles.BringToFront()
                ComboCustomTitles.Left = GridCustom.Left + rec.Left
                ComboCustomTitles.Top = GridCustom.Top + rec.Top
                ComboCustomTitles.Width = rec.Width
                ComboCustomTitles.Tag = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex)
                If GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing Then
                    ComboCustomTitles.Text = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                Else
                    ComboCustomTitles.Text = ""
                End If
                ' The drop-down is made 1.5 times the cell width so longer entries stay readable.
                ' Example: a 120 pixel cell gives a 180 pixel list.
                ComboCustomTitles.DropDownWidth = ComboCustomTitles.Width * 1.5

                ComboCustomTitles.Visible = True
                ComboCustomValues.Visible = False
                ComboCustomValues.Tag = Nothing
                ' EndEdit commits any grid edit in progress before focus moves to the overlay
                ' combo.
                GridCustom.EndEdit()
                ComboCustomTitles.Focus()
            Else
                Dim strTitle As String
                strTitle = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value
                ' The value list depends on the title in the previous column, so an empty title
                ' gives whatever DataUtils returns for it.
                DataUtils.populateComboItems(strTitle, ComboCustomValues)

                ComboCustomValues.Parent = GridCustom.Parent
                ComboCustomValues.BringToFront()
                ComboCustomValues.Left = GridCustom.Left + rec.Left
                ComboCustomValues.Top = GridCustom.Top + rec.Top
                ComboCustomValues.Width = rec.Width
                ComboCustomValues.Tag = GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex)
                If GridCustom.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing Then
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

#Region "windows utilities"

    ''' <summary>
    ''' Reads the last-used values from the registry with defaults for the first run. The material
    ''' index is restored only when the combo has items, so populateComboSelectedMaterial must run
    ''' first. Numeric flags are stored as numbers and read back as True for any non-zero value.
    ''' </summary>
    Private Sub GetSettings()
        ComboType.SelectedIndex = GetSetting("IronPROXT-SteelCap", "Dialog", "Type", 0)
        ComboThickness.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Thickness", 10))
        txtParam.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Parameter", 10))

        ' Il riferimento è sulla misura dell'oggetto
        If m_cIPROSteelCap.PlacementType = 0 Then

            TxtOffsetCap.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Offset", 0))

        End If

        If ComboMaterial.Items.Count > 0 Then
            ComboMaterial.SelectedIndex = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "IDMaterial", 0))
        End If

        TogglePNPrefix.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "AddPrefix", 0)) = 0)
        ToggleBOM.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "AddToBOM", 1)) = 0)

        ComboPNMode.SelectedIndex = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "PNMode", 0))
        txtBOMPrefix.Text = GetSetting("IronPROXT-SteelCap", "Dialog", "PNPrefix", "")

        ToggleUserNamePrefix.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "AddUserNamePrefix", 0)) = 0)
        ComboPartName.SelectedIndex = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "PartNameMode", 0))
        txtUserNamePrefix.Text = GetSetting("IronPROXT-SteelCap", "Dialog", "UserNamePrefix", "")

        ToggleTriangular.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "ShapeTriangular", 0)) = 0)
        ComboShapePos.SelectedIndex = GetSetting("IronPROXT-SteelCap", "Dialog", "ShapePosition", 0)

        txtEnforcementL.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "EnforcementL", 100))
        txtEnforcementH.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "EnforcementH", 100))


        '' Fori
        TxtDiam.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "HoleDiam", 10))

        txtX.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "DistX", 50))
        txtY.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "DistY", 50))
        TxtA.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "DistA", 10))
        txtB.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "DistB", 10))

        ToggleCreateHoles.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "PlaceHoles", 1)) = 0)

        ToggleHole1.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Hole1", 1)) = 0)
        ToggleHole2.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Hole2", 1)) = 0)
        ToggleHole3.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Hole3", 1)) = 0)
        ToggleHole4.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Hole4", 1)) = 0)

        ' The connector flag is stored under a separate application and section from the other
        ' values, and its default is on.
        ToggleCreateJTAttach.Checked = Not (Val(GetSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", 1)) = 0)

    End Sub

    ''' <summary>
    ''' Values are saved after each Apply or OK. Options that are hidden or disabled keep their
    ''' earlier stored values, because their writes are skipped.
    ''' </summary>
    Private Sub SaveSettings()
        SaveSetting("IronPROXT-SteelCap", "Dialog", "Type", ComboType.SelectedIndex)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "Thickness", Val(ComboThickness.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "Parameter", Val(txtParam.Text.Replace(",", ".")))

        SaveSetting("IronPROXT-SteelCap", "Dialog", "Offset", Val(TxtOffsetCap.Text.Replace(",", ".")))

        SaveSetting("IronPROXT-SteelCap", "Dialog", "IDMaterial", ComboMaterial.SelectedIndex)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "AddPrefix", Val(TogglePNPrefix.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "AddToBOM", Val(ToggleBOM.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "PNMode", ComboPNMode.SelectedIndex)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "PNPrefix", txtBOMPrefix.Text)

        SaveSetting("IronPROXT-SteelCap", "Dialog", "AddUserNamePrefix", Val(ToggleUserNamePrefix.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "PartNameMode", ComboPartName.SelectedIndex)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "UserNamePrefix", txtUserNamePrefix.Text)

        ' Triangular shape, shape side and reinforcement are saved only while visible, matching
        ' the checks in GetUpdateMode and UpdateSteelCap.
        If ToggleTriangular.Visible Then
            SaveSetting("IronPROXT-SteelCap", "Dialog", "ShapeTriangular", Val(ToggleTriangular.Checked))
        End If

        If ComboShapePos.Visible Then
            SaveSetting("IronPROXT-SteelCap", "Dialog", "ShapePosition", ComboShapePos.SelectedIndex)
        End If

        If txtEnforcementL.Visible Then
            SaveSetting("IronPROXT-SteelCap", "Dialog", "EnforcementL", Val(txtEnforcementL.Text.Replace(",", ".")))
            SaveSetting("IronPROXT-SteelCap", "Dialog", "EnforcementH", Val(txtEnforcementH.Text.Replace(",", ".")))
        End If


        ''verifica applicazione fori
        If ToggleCreateHoles.Enabled Then

            '' Fori
            SaveSetting("IronPROXT-SteelCap", "Dialog", "HoleDiam", Val(TxtDiam.Text.Replace(",", ".")))

            '' Dis. fori
            SaveSetting("IronPROXT-SteelCap", "Dialog", "DistX", Val(txtX.Text.Replace(",", ".")))
            SaveSetting("IronPROXT-SteelCap", "Dialog", "DistY", Val(txtY.Text.Replace(",", ".")))
            SaveSetting("IronPROXT-SteelCap", "Dialog", "DistA", Val(TxtA.Text.Replace(",", ".")))
            SaveSetting("IronPROXT-SteelCap", "Dialog", "DistB", Val(txtB.Text.Replace(",", ".")))

            SaveSetting("IronPROXT-SteelCap", "Dialog", "PlaceHoles", Val(ToggleCreateHoles.Checked))

            '' Fori
            SaveSetting("IronPROXT-SteelCap", "Dialog", "Hole1", Val(ToggleHole1.Checked))
            SaveSetting("IronPROXT-SteelCap", "Dialog", "Hole2", Val(ToggleHole2.Checked))
            SaveSetting("IronPROXT-SteelCap", "Dialog", "Hole3", Val(ToggleHole3.Checked))
            SaveSetting("IronPROXT-SteelCap", "Dialog", "Hole4", Val(ToggleHole4.Checked))
        End If

        ' CInt(True) gives -1, which GetSettings reads back as True because any non-zero value
        ' counts.
        SaveSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", CInt(ToggleCreateJTAttach.Checked))

    End Sub


    ''' <summary>
    ''' Builds a fixed two-column grid of title and value with 25 empty rows and no user-added rows;
    ''' the load code and UpdateSteelCap add rows five at a time when data needs more. On any error
    ''' the remaining setup is skipped.
    ''' </summary>
    Private Sub initGridCustom()
        On Error GoTo EndSub
        With GridCustom

            .ColumnCount = 2
            .Columns(0).DefaultCellStyle.BackColor = Color.WhiteSmoke
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False

            ' These assignments are overwritten at once by the Fill mode below, so both columns
            ' share the grid width.
            .Columns(0).AutoSizeMode = False
            .Columns(1).AutoSizeMode = False

            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

            .SelectionMode = DataGridViewSelectionMode.CellSelect

            .Rows.Clear()
            .Rows.Add(25)

            .Columns(0).Name = My.Resources.CUSTOM_NAME
            .Columns(1).Name = My.Resources.CUSTOM_VALUE

            .ClearSelection()
            .Refresh()

        End With
EndSub:
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Loads the material list from CapFileMaterial in the material folder, adding the separator
    ''' when missing. The saved material is found with FindString, which matches the start of an
    ''' item without regard to case; otherwise index 0 is selected. If the file cannot be read, no
    ''' selection is made.
    ''' </summary>
    Private Sub populateComboSelectedMaterial()
        Dim strMaterialFolder As String = getMaterialFolder()
        Dim strSavedMaterial As String = m_cIPROSteelCap.CapMaterial
        If Not strMaterialFolder.EndsWith("\") Then strMaterialFolder += "\"
        Dim strMaterialPathName As String
        strMaterialPathName = strMaterialFolder & m_cIPROSteelCap.CapFileMaterial

        If (DataUtils.populateComboMisure(strMaterialPathName, ComboMaterial)) Then
            If (strSavedMaterial <> "") Then
                Dim index As Integer = ComboMaterial.FindString(strSavedMaterial)
                If index > 0 Then
                    ComboMaterial.SelectedIndex = index
                Else
                    ComboMaterial.SelectedIndex = 0
                End If
            Else
                ComboMaterial.SelectedIndex = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Thickness choices come from SteelEndCapThickness.dat under the library folder for the cap's
    ''' IDNorma. When that lookup returns an empty string, the user normative folder is used
    ''' instead; if that folder is missing, an error is shown and the combo stays empty, so the
    ''' typed thickness is the only source.
    ''' </summary>
    Private Sub populateComboCapThickness()
        Dim strSourceFolder As String = ""
        Dim strSubFolder As String = ""

        strSourceFolder = GetLibraryDataFolder(m_cIPROSteelCap.IDNorma)

        If (strSourceFolder = "") Then
            Dim strNormativePath As String = Utils.GetNormeFolder + "Norme\User\" & m_cIPROSteelCap.UserNormative & "\"
            If (System.IO.Directory.Exists(strNormativePath)) Then
                strSourceFolder = strNormativePath
            Else
                MessageBox.Show("Folder " & strNormativePath & " not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        strSubFolder = GetLibraryCompFolder(0)
        Dim strThicknessPathName As String = strSourceFolder & strSubFolder & "SteelEndCapThickness.dat"

        If (DataUtils.populateComboMisure(strThicknessPathName, ComboThickness)) Then
        End If

    End Sub

    ''' <summary>
    ''' Returns the first kind of change found, in a fixed priority: 1 for changes that need a full
    ''' rebuild, 3 for a thickness-only change, 2 for BOM and property changes, 0 for none. Because
    ''' the rebuild and thickness checks come first, a change to geometry and to a part number
    ''' together returns 1. UpdateSteelCap writes every value whatever the mode.
    ''' </summary>
    Private Function GetUpdateMode() As Integer

        ' Ove necessario aggiornamento delle caratteristiche visuali dell'oggetto
        If (m_cIPROSteelCap.PlacementType = 0) Then
            If (m_cIPROSteelCap.CapHeight <> Val(txtCapHeight.Text.Replace(",", "."))) Then Return 1

            If (m_cIPROSteelCap.CapWidth <> Val(txtCapWidth.Text.Replace(",", "."))) Then Return 1
        End If

        If Not m_cIPROSteelCap.CreateConnectors = ToggleCreateJTAttach.Checked Then Return 1


        ' Ove necessario rebuild degli array interni del profilo
        If (m_cIPROSteelCap.CapThickness <> Val(ComboThickness.Text.Replace(",", "."))) Then
            If Me.ToggleCreateHoles.Enabled Then
                Return 1
            Else
                Return 3
            End If
        End If

        If (m_cIPROSteelCap.CapType <> ComboType.SelectedIndex) Then Return 1

        If (m_cIPROSteelCap.Offset <> Val(txtOffset.Text.Replace(",", "."))) Then Return 1

        ' The chamfer or round size matters only for types 2 and 3.
        If (ComboType.SelectedIndex > 1) Then
            If (m_cIPROSteelCap.CapChamferRound <> Val(txtParam.Text.Replace(",", "."))) Then Return 1
        End If

        ' Options hidden for the current placement or steel type are not compared, so stale values
        ' in them cannot force an update.
        If ToggleTriangular.Visible Then
            If ToggleTriangular.Checked <> m_cIPROSteelCap.CapTriangularShape Then Return 1
        End If

        If ComboShapePos.Visible Then
            If ComboShapePos.SelectedIndex <> m_cIPROSteelCap.CapShapeSide Then Return 1
        End If

        If txtEnforcementL.Visible Then
            If (m_cIPROSteelCap.LenReinforcement <> Val(txtEnforcementL.Text.Replace(",", "."))) Then Return 1
            If (m_cIPROSteelCap.AltReinforcement <> Val(txtEnforcementH.Text.Replace(",", "."))) Then Return 1
        End If

        If ToggleCreateHoles.Checked <> m_cIPROSteelCap.ApplyHoles Then Return 1

        ' Hole positions and sizes are compared only when holes are both allowed and switched on.
        If ToggleCreateHoles.Enabled Then
            If ToggleCreateHoles.Checked Then
                If ToggleHole1.Checked <> m_cIPROSteelCap.Hole1_On Then Return 1
                If ToggleHole2.Checked <> m_cIPROSteelCap.Hole2_On Then Return 1
                If ToggleHole3.Checked <> m_cIPROSteelCap.Hole3_On Then Return 1
                If ToggleHole4.Checked <> m_cIPROSteelCap.Hole4_On Then Return 1

                '' Fori
                If m_cIPROSteelCap.HoleDiameter <> Val(TxtDiam.Text.Replace(",", ".")) Then Return 1
                If m_cIPROSteelCap.DistHole_A <> Val(TxtA.Text.Replace(",", ".")) Then Return 1
                If m_cIPROSteelCap.DistHole_B <> Val(txtB.Text.Replace(",", ".")) Then Return 1
                If m_cIPROSteelCap.DistHole_X <> Val(txtX.Text.Replace(",", ".")) Then Return 1
                If m_cIPROSteelCap.DistHole_Y <> Val(txtY.Text.Replace(",", ".")) Then Return 1
            End If
        End If

        ' From here on only BOM and naming data differ, so mode 2 refreshes BOM data without
        ' rebuilding geometry.
        If m_cIPROSteelCap.CapMaterial <> ComboMaterial.SelectedItem Then Return 2
        If m_cIPROSteelCap.AddPrefixTOPartNumber <> TogglePNPrefix.Checked Then Return 2
        If m_cIPROSteelCap.PartNameMode <> ComboPartName.SelectedIndex Then Return 2
        If m_cIPROSteelCap.AddToBOM <> ToggleBOM.Checked Then Return 2
        If m_cIPROSteelCap.PartNumberAuto <> ComboPNMode.SelectedIndex Then Return 2
        If m_cIPROSteelCap.PartNumber <> txtPN.Text Then Return 2
        If m_cIPROSteelCap.Description <> txtDescr.Text Then Return 2
        If m_cIPROSteelCap.PrefixPartNumber <> txtBOMPrefix.Text Then Return 2
        If m_cIPROSteelCap.PrefixUserName <> txtUserNamePrefix.Text Then Return 2
        If m_cIPROSteelCap.AddPrefixTOUserName <> ToggleUserNamePrefix.Checked Then Return 2

        Dim cData() As tCustomData
        cData = m_cIPROSteelCap.CustomData
        If Not cData Is Nothing Then
            ' Grid rows beyond the stored array must be empty; within it, title and value must
            ' match entry by entry. When the cap holds no custom data, the grid is not compared.
            For i As Integer = 0 To GridCustom.Rows.Count - 1
                If i >= cData.Length Then
                    If GridCustom.Rows(i).Cells(0).Value <> "" Or GridCustom.Rows(i).Cells(1).Value <> "" Then Return 2
                    Continue For
                End If
                If GridCustom.Rows(i).Cells(0).Value <> cData(i).strTitle Or GridCustom.Rows(i).Cells(1).Value <> cData(i).strValue Then Return 2
            Next
        End If

        ' Ove nessun aggiornamento necessario
        Return 0
    End Function

    ''' <summary>
    ''' Copies every dialog value into the cap first, then runs the operation chosen by iUpdateMode:
    ''' 1 UpdateSteelCap, 2 SetBOMData, 3 UpdateThickness; any other value only stores the values.
    ''' Afterwards it reads back generated names, applies the connector toggle and refills the grid
    ''' from the object.
    ''' </summary>
    Private Sub UpdateSteelCap(ByVal iUpdateMode As Integer)

        ' Ove necessario impostare l'applicazione dei fori
        If Me.ToggleCreateHoles.Enabled Then
            m_cIPROSteelCap.ApplyHoles = Me.ToggleCreateHoles.Checked
        Else
            m_cIPROSteelCap.ApplyHoles = False
        End If
        ' Aggiorna nuove dimensioni
        If (m_cIPROSteelCap.PlacementType = 0) Then
            ' Il riferimento è sulla misura dell'oggetto
            m_cIPROSteelCap.CapHeight = Val(txtCapHeight.Text.Replace(",", "."))
            m_cIPROSteelCap.CapWidth = Val(txtCapWidth.Text.Replace(",", "."))
        End If

        ' Aggiorna dimensioni fori
        '' Fori
        m_cIPROSteelCap.Hole1_On = ToggleHole1.Checked
        m_cIPROSteelCap.Hole2_On = ToggleHole2.Checked
        m_cIPROSteelCap.Hole3_On = ToggleHole3.Checked
        m_cIPROSteelCap.Hole4_On = ToggleHole4.Checked
        m_cIPROSteelCap.HoleDiameter = Val(TxtDiam.Text.Replace(",", "."))
        m_cIPROSteelCap.DistHole_A = Val(TxtA.Text.Replace(",", "."))
        m_cIPROSteelCap.DistHole_B = Val(txtB.Text.Replace(",", "."))
        m_cIPROSteelCap.DistHole_X = Val(txtX.Text.Replace(",", "."))
        m_cIPROSteelCap.DistHole_Y = Val(txtY.Text.Replace(",", "."))

        ' Aggiornamento dimensioni di irrigidimento della piega
        If txtEnforcementL.Visible Then
            m_cIPROSteelCap.LenReinforcement = Val(txtEnforcementL.Text.Replace(",", "."))
            m_cIPROSteelCap.AltReinforcement = Val(txtEnforcementH.Text.Replace(",", "."))
        Else
            m_cIPROSteelCap.LenReinforcement = 0
        End If

        m_cIPROSteelCap.CapThickness = Val(ComboThickness.Text.Replace(",", "."))
        m_cIPROSteelCap.CapType = ComboType.SelectedIndex
        m_cIPROSteelCap.CapChamferRound = Val(txtParam.Text.Replace(",", "."))
        m_cIPROSteelCap.Offset = Val(txtOffset.Text.Replace(",", "."))
        m_cIPROSteelCap.CapMaterial = ComboMaterial.SelectedItem
        m_cIPROSteelCap.AddPrefixTOPartNumber = TogglePNPrefix.Checked
        m_cIPROSteelCap.PartNameMode = ComboPartName.SelectedIndex
        m_cIPROSteelCap.AddToBOM = ToggleBOM.Checked
        m_cIPROSteelCap.PartNumberAuto = ComboPNMode.SelectedIndex
        m_cIPROSteelCap.PartNumber = txtPN.Text
        m_cIPROSteelCap.Description = txtDescr.Text
        m_cIPROSteelCap.PrefixPartNumber = txtBOMPrefix.Text
        m_cIPROSteelCap.PrefixUserName = txtUserNamePrefix.Text
        m_cIPROSteelCap.AddPrefixTOUserName = ToggleUserNamePrefix.Checked

        If ComboShapePos.Visible Then
            m_cIPROSteelCap.CapShapeSide = ComboShapePos.SelectedIndex
        End If

        If ToggleTriangular.Visible Then
            m_cIPROSteelCap.CapTriangularShape = ToggleTriangular.Checked
        End If

        ' Cerca il materiale relativo alla curva altrimenti usa quello esistente
        ' Forzo l'apertura del file prendendo le proprietà relative alla curva selezionata

        Dim strMaterialFolder As String = getMaterialFolder()
        If Not strMaterialFolder.EndsWith("\") Then strMaterialFolder += "\"
        Dim strMaterialPathName As String
        strMaterialPathName = strMaterialFolder & m_cIPROSteelCap.CapFileMaterial

        Dim strTexture As String = ""

        m_cIPROSteelCap.Density = DataUtils.GetMaterialDensity(strMaterialPathName, m_cIPROSteelCap.CapMaterial, strTexture)
        m_cIPROSteelCap.Texture = strTexture

        ' Every grid row, empty ones included, is copied into the array at the same index, so the
        ' object receives the grid exactly as shown.
        Dim cData(0 To GridCustom.Rows.Count) As tCustomData
        If Not cData Is Nothing Then
            For i As Integer = 0 To GridCustom.Rows.Count - 1
                cData(i).strTitle = GridCustom.Rows(i).Cells(0).Value
                cData(i).strValue = GridCustom.Rows(i).Cells(1).Value
            Next
        End If
        m_cIPROSteelCap.CustomData = cData

        If iUpdateMode = 1 Then
            m_cIPROSteelCap.UpdateSteelCap()
        ElseIf iUpdateMode = 2 Then
            m_cIPROSteelCap.SetBOMData()
        ElseIf iUpdateMode = 3 Then
            m_cIPROSteelCap.UpdateThickness()
        End If

        ' Read back because the object may generate the description and part number, as in the
        ' automatic part-number mode.
        txtDescr.Text = m_cIPROSteelCap.Description
        txtPN.Text = m_cIPROSteelCap.PartNumber

        ' The connector state changes only when the toggle differs, followed by
        ' UpdateConnectorState so the connectors match the new flag.
        If Not m_cIPROSteelCap.CreateConnectors = ToggleCreateJTAttach.Checked Then
            m_cIPROSteelCap.CreateConnectors = ToggleCreateJTAttach.Checked
            m_cIPROSteelCap.UpdateConnectorState()
        End If

        ' Ricreo la griglia 
        cData = m_cIPROSteelCap.GetCustomData()
        If Not cData Is Nothing Then
            For i As Integer = 0 To cData.Length - 1
                If cData(i).strTitle <> "" And cData(i).strValue <> "" Then
                    Do While i >= GridCustom.RowCount - 1
                        GridCustom.Rows.Add(5)
                    Loop
                    GridCustom.Rows(i).Cells(0).Value = cData(i).strTitle
                    GridCustom.Rows(i).Cells(1).Value = cData(i).strValue
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' A triangular cap hides the reinforcement and turns holes off and disables them; clearing it
    ''' restores the hole rule in SetHoleItemState.
    ''' </summary>
    Private Sub ToggleTriangular_CheckedChanged(sender As Object, e As System.EventArgs) Handles ToggleTriangular.CheckedChanged

        SetEnforceVisibility(Not ToggleTriangular.Checked)
        ' Config gruppo Holes
        If ToggleTriangular.Checked Then
            Me.ToggleCreateHoles.Enabled = False
            Me.ToggleCreateHoles.Checked = False
        Else
            SetHoleItemState()
        End If

    End Sub

    ''' <summary>
    ''' Reinforcement controls can appear only for SteelType 1; for any other type they stay hidden
    ''' whatever bState is.
    ''' </summary>
    Private Sub SetEnforceVisibility(ByVal bState As Boolean)

        If m_cIPROSteelCap.SteelType = 1 Then
            lblEnforcement.Visible = bState
            txtEnforcementL.Visible = bState
            txtEnforcementH.Visible = bState
            lblReinforceDim.Visible = bState
        Else
            lblEnforcement.Visible = False
            txtEnforcementL.Visible = False
            txtEnforcementH.Visible = False
            lblReinforceDim.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' With PlacementType 1, holes are allowed only for SteelType 1 and are otherwise unchecked as
    ''' well as disabled; any other placement allows them.
    ''' </summary>
    Private Sub SetHoleItemState()

        If m_cIPROSteelCap.PlacementType = 1 Then
            If m_cIPROSteelCap.SteelType = 1 Then
                Me.ToggleCreateHoles.Enabled = True
            Else
                Me.ToggleCreateHoles.Enabled = False
                Me.ToggleCreateHoles.Checked = False
            End If
        Else
            Me.ToggleCreateHoles.Enabled = True
        End If

    End Sub

    Private Sub ComboPlacement_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboPlacement.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' The hole details group follows the check box, including when it is cleared by code.
    ''' </summary>
    Private Sub ToggleCreateHoles_CheckedChanged(sender As Object, e As System.EventArgs) Handles ToggleCreateHoles.CheckedChanged

        GroupHoles.Enabled = Me.ToggleCreateHoles.Checked

    End Sub

    ''' <summary>
    ''' Sets visibility by placement. PlacementType 0 shows the cap dimensions, hides the lateral X
    ''' distance, triangular option, shape side and reinforcement, and moves the parameter label to
    ''' the reinforcement label's spot. Otherwise the lateral layout is shown, reinforcement depends
    ''' on the triangular check, and the triangular and side options appear only if Load enabled
    ''' them for the steel type. These Visible flags decide what is compared, saved and written
    ''' back.
    ''' </summary>
    Private Sub SetItemCapState()

        If m_cIPROSteelCap.PlacementType = 0 Then
            PanelCapDim.Visible = True
            lblSteelDim.Visible = True
            lblX.Visible = False
            txtX.Visible = False
            PicPreview.Image = My.Resources.EndCapHoles
            SetEnforceVisibility(False)
            ToggleTriangular.Visible = False
            ComboShapePos.Visible = False
            lblParam.Location = lblEnforcement.Location
        Else
            PanelCapDim.Visible = False
            lblSteelDim.Visible = False
            lblX.Visible = True
            txtX.Visible = True
            PicPreview.Image = My.Resources.LateralHoles
            If ToggleTriangular.Enabled Then
                ToggleTriangular.Visible = True
            End If
            If ComboShapePos.Enabled Then
                ComboShapePos.Visible = True
            End If
            If ToggleTriangular.Checked Then
                SetEnforceVisibility(False)
            Else
                SetEnforceVisibility(True)
            End If
        End If

        ' Hole availability is set last, after the placement-specific controls.
        SetHoleItemState()

    End Sub

#End Region

#Region "windows api"
    ''' <summary>
    ''' Standard window message codes; WM_KEYDOWN is posted by btnTriBall_Click.
    ''' </summary>
    Const WM_KEYDOWN As Integer = &H100
    Const WM_KEYUP As Integer = &H101

    ''' <summary>
    ''' Direct user32 calls that take the main frame's window handle as a 32-bit integer;
    ''' PostMessageA queues the message and returns without waiting for it to be handled.
    ''' </summary>
    Private Declare Function apiSetFocus Lib "User32" Alias "SetFocus" (ByVal hWnd As Int32) As Int32
    Private Declare Function apiPostMessage Lib "User32" Alias "PostMessageA" (ByVal hWnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As String) As Int32

#End Region


End Class
