' A Windows Forms dialog that edits a steel rib library element held in an IPROSteelLibRib object
' and pushes its values into the IronCAD scene. On Load it fills the combos, the model list view
' and the custom-data grid from library files and saved registry settings. It then either places a
' fresh element from the last-used values or, when OnEdit was set, copies the element's current
' values into the controls. Apply and OK go through UpdateComponent: GetUpdateMode picks the
' smallest rebuild, UpdateElement copies every control value into the object and runs the matching
' placement, parameter and BOM calls, and SaveSettings remembers the values. Closing in insert
' mode without any Apply deletes the placed element. Both IPROSteelLibRib and OnEdit must be set
' before the form is shown.
Imports interop.ICApiIronCAD
Public Class dlgSteelLibRib
    ''' <summary>
    ''' Set True when the Load handler starts filling the controls and cleared when it finishes.
    ''' </summary>
    Private m_bOnInit As Boolean
    ''' <summary>
    ''' The element being created or edited; nearly every handler dereferences it, so it must be
    ''' assigned before the form loads.
    ''' </summary>
    Private m_cIPROSteelLibRib As IPROSteelLibRib
    ''' <summary>
    ''' False means the dialog is inserting a new element: Load restores saved values, and closing
    ''' without Apply deletes the element. True means the controls were filled from the element.
    ''' UpdateComponent sets it to True after the first Apply.
    ''' </summary>
    Private m_bOnEdit As Boolean
    ''' <summary>
    ''' Set by UpdateComponent; FormClosed reads it to decide whether an inserted element survives
    ''' the close.
    ''' </summary>
    Private m_bApplyPressed As Boolean
    ''' <summary>
    ''' Set when a library model is picked in the list view.
    ''' </summary>
    Private m_bUpdateNeed As Boolean

    ''' <summary>
    ''' Win32 SetFocus and PostMessageA from user32, used to hand keyboard focus and a key-down
    ''' message to the IronCAD frame window.
    ''' </summary>
    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    ''' <summary>
    ''' Window message code posted to the frame window together with a key code to simulate a key
    ''' press.
    ''' </summary>
    Const WM_KEYDOWN As Int32 = &H100
    Const WM_KEYUP As Int32 = &H101

    ''' <summary>
    ''' Write-only: the dialog writes its results into this object rather than returning them.
    ''' </summary>
    Public WriteOnly Property IPROSteelLibRib() As IPROSteelLibRib
        Set(ByVal value As IPROSteelLibRib)
            m_cIPROSteelLibRib = value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before Load runs, because Load picks the insert or edit path from it.
    ''' </summary>
    Public WriteOnly Property OnEdit() As Boolean
        Set(ByVal value As Boolean)
            m_bOnEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Recenters the dialog on the IronCAD frame along each axis whose current corner lies outside
    ''' the frame rectangle; only the top-left corner is tested. Example: with frame edges l=0 and
    ''' r=1920, a Left of 2500 and a Width of 400, the new Left is (0+1920)/2 - 400/2 = 760. Any
    ''' exception, such as a missing frame, leaves the position as it was.
    ''' </summary>
    Private Sub SetDialogPosition()
        'sposta il dialogo in modo che sia sempre visibile

        Dim dlgLeft As Integer
        Dim dlgTop As Integer
        Try
            Dim IZTarget As interop.ICApiIronCAD.IZFrame
            ' The frame is reached through the element's IZBaseApp, so this only works once the
            ' element is set.
            IZTarget = m_cIPROSteelLibRib.IZBaseApp.Frame
            'dimensioni del frame
            Dim T As Integer, l As Integer, r As Integer, b As Integer
            ' GetWindowRect fills its four out arguments in the order left, top, right, bottom,
            ' with the frame's screen edges.
            IZTarget.GetWindowRect(l, T, r, b)

            'posizione del dialogo
            dlgLeft = Me.Left
            dlgTop = Me.Top

            If dlgLeft < l Or dlgLeft > r Then
                dlgLeft = ((l + r) / 2 - Me.Width / 2)
            End If
            If dlgTop > b Or dlgTop < T Then
                dlgTop = ((b + T) / 2 - Me.Height / 2)
            End If
            Me.Left = dlgLeft
            Me.Top = dlgTop


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here. The material and thickness combos are filled before GetSettings selects
    ''' indices in them, the grid is built before custom rows are written, and the list view is
    ''' filled after the element is placed or read.
    ''' </summary>
    Private Sub dlgSteelLibRib_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        Dim strSelectedSteelRibFile As String
        '
        'ridimensiona le immagini
        Try
            ' DPI scaling failures are ignored so the dialog still opens with unscaled images.
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception

        End Try
        '
        'setta posizione dialogo dall'ultima chiusura
        Me.Top = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "Top", Me.Top))
        ' Position comes from the IronPROXT-SteelLib key, with the current position as the
        ' first-run default; SetDialogPosition then pulls it back onto the frame if the screen
        ' layout has changed since it was saved.
        Me.Left = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "Left", Me.Left))
        SetDialogPosition()

        m_bOnInit = True

        'La posizione supporto è presente solo per Cappelli ed Alleggerimenti
        If m_cIPROSteelLibRib.SteelType = Utils.IPROSteelLib.eSupportLibElement.elRib Or _
                    m_cIPROSteelLibRib.SteelType = Utils.IPROSteelLib.eSupportLibElement.elCrushRib Then
            lblPlacement.Enabled = True
            ComboPlacement.Enabled = True
        Else
            lblPlacement.Enabled = False
            ComboPlacement.Enabled = False
        End If

        '
        '''''''''''''''''''''''''''''''
        'GridCustom Management
        '''''''''''''''''''''''''''''''
        '
        Call initGridCustom()


        'setta combo Part Numbering Mode
        '
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_AUTO)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM1)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM2)
        ComboPNMode.SelectedIndex = 0
        '
        '''''''''''''''''''''''''''''''
        'ComboMaterial Management
        '''''''''''''''''''''''''''''''
        Call populateComboSelectedMaterial()
        '
        ''''''''''''''''''''''''
        'Popola Combo Spessore
        ''''''''''''''''''''''''
        '
        Call populateComboCapThickness()

        'Ultimo file libreria selezionato
        '
        strSelectedSteelRibFile = GetSetting("IronPROXT-SteelRib", "Dialog", "SelectedRibFile", "")
        ' When no model was remembered, falls back to the first .ics file found in the rib library
        ' folder, taken by name without extension. An empty or missing folder leaves the name
        ' empty, and LibModelName is then not touched.
        If strSelectedSteelRibFile = "" Then

            Dim strLibFolder As String
            strLibFolder = GetSteelRibLibFolder()
            If My.Computer.FileSystem.DirectoryExists(strLibFolder) Then
                Dim di As New System.IO.DirectoryInfo(strLibFolder)
                If Not di Is Nothing Then
                    Dim diar1 As System.IO.FileInfo() = di.GetFiles("*.ics")
                    If diar1.Length > 0 Then
                        strSelectedSteelRibFile = IO.Path.GetFileNameWithoutExtension(diar1(0).Name)
                    End If
                End If
            End If
        End If
        '
        'Se non sono in EDIT affidero' gli ultimi valori impostati
        '
        If Not m_bOnEdit Then
            ' Insert path: applies the remembered model and values, then UpdateElement(1) places a
            ' new element at once. FormClosed deletes that element again if Apply is never
            ' pressed.
            If strSelectedSteelRibFile <> "" Then
                m_cIPROSteelLibRib.LibModelName = strSelectedSteelRibFile
                dropBtnLibElement.Text = strSelectedSteelRibFile
            End If
            Call GetSettings()
            '
            Call UpdateElement(1)
        Else
            '
            'IN EDIT MODE cerco di impostare i vari valori letti dal componente lib
            '
            dropBtnLibElement.Text = m_cIPROSteelLibRib.LibModelName
            ComboPlacement.SelectedIndex = m_cIPROSteelLibRib.PlacementType
            ComboType.SelectedIndex = m_cIPROSteelLibRib.RibType
            ComboThickness.Text = m_cIPROSteelLibRib.RibThickness.ToString.Replace(",", ".")
            txtOffsetW1.Text = m_cIPROSteelLibRib.OffsetW1.ToString.Replace(",", ".")
            txtOffsetW2.Text = m_cIPROSteelLibRib.OffsetW2.ToString.Replace(",", ".")
            txtOffsetL1.Text = m_cIPROSteelLibRib.OffsetL1.ToString.Replace(",", ".")
            txtOffsetL2.Text = m_cIPROSteelLibRib.OffsetL2.ToString.Replace(",", ".")
            ' A chamfer or round of zero or less falls back to the last saved Parameter (default
            ' 10), so a component without one still offers the last used size.
            If m_cIPROSteelLibRib.CapChamferRound > 0 Then
                txtParam.Text = m_cIPROSteelLibRib.CapChamferRound.ToString.Replace(",", ".")
            Else
                txtParam.Text = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "Parameter", 10))
            End If
            TogglePNPrefix.Checked = m_cIPROSteelLibRib.AddPrefixTOPartNumber
            ToggleBOM.Checked = m_cIPROSteelLibRib.AddToBOM
            ComboPNMode.SelectedIndex = m_cIPROSteelLibRib.PartNumberAuto
            ComboPartName.SelectedIndex = m_cIPROSteelLibRib.PartNameMode
            txtBOMPrefix.Text = m_cIPROSteelLibRib.PrefixPartNumber
            ToggleUserNamePrefix.Checked = m_cIPROSteelLibRib.AddPrefixTOUserName
            txtUserNamePrefix.Text = m_cIPROSteelLibRib.PrefixUserName
            txtDescr.Text = m_cIPROSteelLibRib.Description
            txtPN.Text = m_cIPROSteelLibRib.PartNumber
            ' Copies title/value pairs into the grid row of the same index; a pair with either
            ' part empty is skipped and its row left as is. The grid starts with 25 rows and grows
            ' by five whenever the index reaches the last row: index 24 adds rows 25 to 29.
            Dim iar1() As tCustomData
            iar1 = m_cIPROSteelLibRib.CustomData
            If Not iar1 Is Nothing Then
                For ik = 0 To iar1.Length - 1
                    If iar1(ik).strTitle <> "" And iar1(ik).strValue <> "" Then
                        Do While ik >= GridCustom.RowCount - 1
                            GridCustom.Rows.Add(5)
                        Loop
                        GridCustom.Rows(ik).Cells(0).Value = iar1(ik).strTitle
                        GridCustom.Rows(ik).Cells(1).Value = iar1(ik).strValue
                    End If
                Next ik
            End If
        End If

        'Valori per la lista
        UltraListViewLib.Width = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_W", CStr(UltraListViewLib.Width)))
        UltraListViewLib.Height = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_H", CStr(UltraListViewLib.Height)))
        UltraListViewLib.View = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", CStr(1)))

        ' Thumbnail images are slightly smaller than their item cells (130x85 in 135x90), and
        ' items have no spacing between them.
        UltraListViewLib.ViewSettingsIcons.ImageSize = New System.Drawing.Size(130, 85)
        UltraListViewLib.ViewSettingsIcons.Spacing = New System.Drawing.Size(0, 0)
        UltraListViewLib.ViewSettingsIcons.ItemSize = New System.Drawing.Size(135, 90)
        '
        '''''''''''''''''''''''''''''''''''''''
        'ListView materials for library
        '''''''''''''''''''''''''''''''''''''''
        Call populateListView(Me.UltraListViewLib)

        'Imposta Text con il nome dell'elemento libreria utilizzato
        dropBtnLibElement.Text = m_cIPROSteelLibRib.LibModelName

        ' Insert mode only: gives the IronCAD frame keyboard focus and posts a key-down with key
        ' code 121 to it; failures are ignored.
        If Not m_bOnEdit Then
            Try
                Dim Win As Integer
                'Give the active window keyboard focus.
                Win = m_cIPROSteelLibRib.IZBaseApp.Frame.HWND
                apiSetFocus(Win)
                apiPostMessage(Win, WM_KEYDOWN, 121, Nothing)
            Catch ex As Exception
            End Try
        End If

        m_bOnInit = False

    End Sub
    ''' <summary>
    ''' Runs the same focus and key-down hand-off as the end of Load, on demand from the button.
    ''' </summary>
    Private Sub btnTriBall_Click(sender As System.Object, e As System.EventArgs) Handles btnTriBall.Click
        Try
            Dim Win As Integer
            'Give the active window keyboard focus.
            Win = m_cIPROSteelLibRib.IZBaseApp.Frame.HWND
            apiSetFocus(Win)
            apiPostMessage(Win, WM_KEYDOWN, 121, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every close, whether by OK, Cancel or the window's close box. It saves the position,
    ''' unregisters the dialog, removes an inserted element that was never applied, resets the
    ''' interactor and returns focus to IronCAD.
    ''' </summary>
    Private Sub dlgSteelLibCap_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        SaveSetting("IronPROXT-SteelLib", "Dialog", "Top", CStr(Me.Top))
        SaveSetting("IronPROXT-SteelLib", "Dialog", "Left", CStr(Me.Left))
        '

        Try
            ' Unregisters this dialog from the dialog manager under the form's Name. Errors are
            ' swallowed so the remaining close steps still run.
            Dim cDialogMgr As New IPRODialogMgr.IPRODialogMgr()
            cDialogMgr.RemoveIPRODialog(m_cIPROSteelLibRib.IZBaseApp, Me.Name)
        Catch ex As Exception

        End Try
        '
        '''''''''''''''''''''
        ' Se in Inserimento e 
        ' Apply non è mai stato
        ' premuto rimuove l'elemento
        ' dalla scena
        '''''''''''''''''''''
        '
        If Not m_bOnEdit Then
            ' In insert mode with no Apply, the element placed during Load was never confirmed, so
            ' it is deleted. After any Apply, UpdateComponent has set both flags and the element
            ' stays.
            If Not m_bApplyPressed Then
                Call m_cIPROSteelLibRib.DeleteLibElement()
            End If
        End If
        '
        '''''''''''''''''''''
        ' Reset Interactor
        ' per esclusione SELECTED
        ' su alcuni elementi
        '''''''''''''''''''''
        '
        Utils.ResetInteractor(m_cIPROSteelLibRib.Page)
        '
        'Passa activation Frame su Ironcad
        '
        Try
            Dim Win As Integer
            'Give the active window keyboard focus.
            Win = m_cIPROSteelLibRib.IZBaseApp.Frame.HWND
            apiSetFocus(Win)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Each time the form is activated again, the edited element is put back as the scene selection
    ''' if something else was selected; exceptions are ignored.
    ''' </summary>
    Private Sub dlgSteelCap_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        'Se è in edit, e quindi già inserito e selezionato (come indicatore) l'elemento libreria
        ' deseleziona tutto e riseleziona l'elemento se necessario.
        '
        Try
            If Not m_cIPROSteelLibRib.SteelLibElement Is Nothing Then
                Call verifySelection()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Makes the managed element the only selection when nothing is selected, or when the first
    ''' selected element has a different Id. If the first selected element already matches, the
    ''' selection, including any further elements, is left alone. Example: the user clicks another
    ''' part in the scene and returns to the dialog; the selection is cleared, the rib is added and
    ''' the document is updated.
    ''' </summary>
    Private Sub verifySelection()
        'Verifica se l'elemento selezionato è lo stesso che la macro gestisce
        '
        '''''''''''''''''''''''''''''''''''''''
        'Se in Edit seleziona il componente
        '''''''''''''''''''''''''''''''''''''''
        '
        Try
            Dim IZSDoc As IZSceneDoc
            Dim IZSelMgr As IZSelectionMgr
            Dim cSelectedElement As IZElement

            If Not m_cIPROSteelLibRib.SteelLibElement Is Nothing Then
                ' ottiene il documento attivo
                IZSDoc = m_cIPROSteelLibRib.IZBaseApp.ActiveDoc

                IZSelMgr = IZSDoc.SelectionMgr

                'Elemento Selezionato
                Dim vCurSel As Object
                ' GetSelectedElements is held as Object, so length and indexing are resolved
                ' late-bound at run time. Nothing or an empty array both count as no selection.
                vCurSel = IZSelMgr.GetSelectedElements
                cSelectedElement = Nothing
                If Not vCurSel Is Nothing Then
                    If vCurSel.length > 0 Then
                        cSelectedElement = vCurSel(0)
                    End If
                End If
                '
                If cSelectedElement Is Nothing Then
                    IZSelMgr.RemoveAllFromSelection()
                    IZSelMgr.AddElementToSelection(m_cIPROSteelLibRib.SteelLibElement, True)
                    IZSDoc.Update()
                Else
                    ' Elements are matched by Id, not by reference.
                    If cSelectedElement.Id <> m_cIPROSteelLibRib.SteelLibElement.Id Then
                        IZSelMgr.RemoveAllFromSelection()
                        IZSelMgr.AddElementToSelection(m_cIPROSteelLibRib.SteelLibElement, True)
                        IZSDoc.Update()
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ComboType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboType.SelectedIndexChanged
        ' The parameter box is shown only for indices 1 and 2, labelled as chamfer or round.
        ' Indices 0 and 3 hide it, but UpdateElement still writes its text to CapChamferRound.
        Select Case ComboType.SelectedIndex
            Case 0
                lblParam.Visible = False
                txtParam.Visible = False
            Case 1
                lblParam.Visible = True
                txtParam.Visible = True
                lblParam.Text = My.Resources.LBL_CHAMFER
            Case 2
                lblParam.Visible = True
                txtParam.Visible = True
                lblParam.Text = My.Resources.LBL_ROUND
            Case 3
                lblParam.Visible = False
                txtParam.Visible = False
        End Select
    End Sub
    '
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click

        ' Only closes the form; FormClosed decides whether an inserted element is removed.
        Me.Close()

    End Sub

    ''' <summary>
    ''' OK applies exactly like Apply and then closes. Because UpdateComponent sets the Apply flag
    ''' first, the close keeps the element.
    ''' </summary>
    Private Sub btnOk_Click(sender As System.Object, e As System.EventArgs) Handles btnOk.Click

        'se parametri modificati (!) fa update e cerca se esiste oppure no.

        Call UpdateComponent()

        Me.Close()

    End Sub
    '
    Private Sub btnApply_Click(sender As System.Object, e As System.EventArgs) Handles btnApply.Click

        'se parametri modificati (!) fa update e cerca se esiste oppure no.

        Call UpdateComponent()

    End Sub
    ''' <summary>
    ''' Switches the library list to a details table with auto-fitting columns and saves the view
    ''' style, which Load reads back with Val.
    ''' </summary>
    Private Sub tstsLibListDetails_Click(sender As System.Object, e As System.EventArgs) Handles tsLibListDetails.Click

        Me.UltraListViewLib.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
        Me.UltraListViewLib.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        Me.UltraListViewLib.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItems
        Me.UltraListViewLib.ViewSettingsDetails.ColumnsShowSortIndicators = True
        '
        SaveSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", Me.UltraListViewLib.View)


    End Sub

    Private Sub tsLibListIcons_Click(sender As System.Object, e As System.EventArgs) Handles tsLibListIcons.Click

        UltraListViewLib.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Thumbnails
        SaveSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", CStr(Me.UltraListViewLib.View))

    End Sub

    Private Sub tsLibListTiles_Click(sender As System.Object, e As System.EventArgs) Handles tsLibListTiles.Click

        UltraListViewLib.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Icons
        SaveSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", Me.UltraListViewLib.View)

    End Sub

    ''' <summary>
    ''' Opens the popup holding the list view and moves focus into it, so keyboard input acts on the
    ''' list.
    ''' </summary>
    Private Sub dropBtnLibElement_Click(sender As System.Object, e As System.EventArgs) Handles dropBtnLibElement.Click

        dropBtnLibElement.DropDown()
        UltraListViewLib.Focus()

    End Sub

    ''' <summary>
    ''' Picking a model only changes the button text; LibModelName is untouched. The next Apply
    ''' therefore sees the difference in GetUpdateMode and rebuilds with mode 1. Activation raised
    ''' while the list is being filled is ignored.
    ''' </summary>
    Private Sub UltraListViewLib_ItemActivated(sender As System.Object, e As Infragistics.Win.UltraWinListView.ItemActivatedEventArgs) Handles UltraListViewLib.ItemActivated

        Try

            If UltraListViewLib.IsUpdating Then
                Return
            End If

            If e.Item Is Nothing Then
                Return
            End If

            Debug.Print("Called UltraListViewModels_ItemActivated")
            Dim cItem As Infragistics.Win.UltraWinListView.UltraListViewItem
            cItem = e.Item
            dropBtnLibElement.Text = cItem.Text

            'Evidenzia l'elemento selezionato no premendo il bottone Insert,
            'ma anche col semplice click del mouse
            UltraListViewLib.SelectedItems.Clear()
            UltraListViewLib.SelectedItems.Add(cItem)
            dropBtnLibElement.CloseUp()
            m_bUpdateNeed = True

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Persists the list view size after the popup is resized, writing each dimension only when it
    ''' differs from the stored one. A missing stored value reads as 0, so it is written on the
    ''' first resize.
    ''' </summary>
    Private Sub PopupContainerLib_AfterDropDownResize(sender As Object, e As System.EventArgs) Handles PopupContainerLib.AfterDropDownResize

        Dim iLibV As Integer
        Dim iLibH As Integer
        iLibV = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_W", "0"))
        iLibH = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_H", "0"))

        If Not iLibV = UltraListViewLib.Width Then
            SaveSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_W", CStr(UltraListViewLib.Width))
        End If
        If Not iLibH = UltraListViewLib.Height Then
            SaveSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_H", CStr(UltraListViewLib.Height))
        End If
    End Sub

    ''' <summary>
    ''' Turning the all-sides lock on copies L1 into the other three offsets at once; turning it off
    ''' changes nothing.
    ''' </summary>
    Private Sub ToggleLockOffset_CheckedChanged(sender As Object, e As System.EventArgs) Handles ToggleLockOffset.CheckedChanged
        '
        'Stesso valore per tutti i lati
        '
        If ToggleLockOffset.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
            txtOffsetW1.Text = txtOffsetL1.Text
            txtOffsetW2.Text = txtOffsetL1.Text
        End If

    End Sub
    ''' <summary>
    ''' Turning the L lock on copies L1 into L2, and turning the W lock on copies W1 into W2.
    ''' </summary>
    Private Sub ToggleLockL_CheckedChanged(sender As Object, e As System.EventArgs) Handles ToggleLockL.CheckedChanged
        'Stesso valore per  L
        '
        If ToggleLockL.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
        End If
    End Sub
    Private Sub ToggleLockW_CheckedChanged(sender As Object, e As System.EventArgs) Handles ToggleLockW.CheckedChanged
        'Stesso valore per W
        '
        If ToggleLockW.Checked Then
            txtOffsetW2.Text = txtOffsetW1.Text
        End If
    End Sub


    ''' <summary>
    ''' Tab or Enter moves to the next offset box in the ring L1, L2, W1, W2 and back to L1, with no
    ''' text selected.
    ''' </summary>
    Private Sub txtOffsetL1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtOffsetL1.KeyPress
        '
        'Va all'attributo seguente
        '
        If e.KeyChar = vbTab Or e.KeyChar = vbCr Then
            txtOffsetL2.Focus()
            txtOffsetL2.SelectionLength = 0
        End If

    End Sub
    ''' <summary>
    ''' With a lock on, every edit is mirrored. The L lock ties L1 and L2, the W lock ties W1 and
    ''' W2, and the all-sides lock ties all four. Writing another box raises that box's own
    ''' TextChanged, which copies the same text onward or back.
    ''' </summary>
    Private Sub txtOffsetL1_TextChanged(sender As Object, e As System.EventArgs) Handles txtOffsetL1.TextChanged
        '
        'Stesso valore per W/L
        '
        If ToggleLockL.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
        End If
        If ToggleLockOffset.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
            txtOffsetW1.Text = txtOffsetL1.Text
            txtOffsetW2.Text = txtOffsetL1.Text
        End If
    End Sub
    Private Sub txtOffsetL2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtOffsetL2.KeyPress
        '
        'Va all'attributo seguente
        '
        If e.KeyChar = vbTab Or e.KeyChar = vbCr Then
            txtOffsetW1.Focus()
            txtOffsetW1.SelectionLength = 0
        End If
    End Sub
    Private Sub txtOffsetL2_TextChanged(sender As Object, e As System.EventArgs) Handles txtOffsetL2.TextChanged
        'Stesso valore per W/L
        '
        If ToggleLockL.Checked Then
            txtOffsetL1.Text = txtOffsetL2.Text
        End If
        If ToggleLockOffset.Checked Then
            txtOffsetL1.Text = txtOffsetL2.Text
            txtOffsetW1.Text = txtOffsetL2.Text
            txtOffsetW2.Text = txtOffsetL2.Text
        End If
    End Sub
    Private Sub txtOffsetW1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtOffsetW1.KeyPress
        '
        'Va all'attributo seguente
        '
        If e.KeyChar = vbTab Or e.KeyChar = vbCr Then
            txtOffsetW2.Focus()
            txtOffsetW2.SelectionLength = 0
        End If
    End Sub
    ''' <summary>
    ''' Same mirroring from W1's side: under the W lock only W2 follows, and under the all-sides
    ''' lock the three other boxes follow.
    ''' </summary>
    Private Sub txtOffsetw1_TextChanged(sender As Object, e As System.EventArgs) Handles txtOffsetW1.TextChanged
        'Stesso valore per W/L
        '
        If ToggleLockW.Checked Then
            txtOffsetW2.Text = txtOffsetW1.Text
        End If
        'Stesso valore per W/L
        '
        If ToggleLockOffset.Checked Then
            txtOffsetL1.Text = txtOffsetW1.Text
            txtOffsetL2.Text = txtOffsetW1.Text
            txtOffsetW2.Text = txtOffsetW1.Text
        End If

    End Sub
    Private Sub txtOffsetW2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtOffsetW2.KeyPress
        '
        'Va all'attributo seguente
        '
        If e.KeyChar = vbTab Or e.KeyChar = vbCr Then
            txtOffsetL1.Focus()
            txtOffsetL1.SelectionLength = 0
        End If
    End Sub
    ''' <summary>
    ''' Under the all-sides lock an edit in W2 overwrites the other three boxes, each of which then
    ''' raises its own handler with the same text.
    ''' </summary>
    Private Sub txtOffsetw2_TextChanged(sender As Object, e As System.EventArgs) Handles txtOffsetW2.TextChanged
        'Stesso valore per W/L
        '
        If ToggleLockW.Checked Then
            txtOffsetW1.Text = txtOffsetW2.Text
        End If
        If ToggleLockOffset.Checked Then
            txtOffsetL1.Text = txtOffsetW2.Text
            txtOffsetL2.Text = txtOffsetW2.Text
            txtOffsetW1.Text = txtOffsetW2.Text
        End If

    End Sub
    '
    ''''''''''''''''''''''''''''
    'Update Component
    ''''''''''''''''''''''''''''
    Private Sub UpdateComponent()

        'Tell us apply has been pressed
        '
        m_bApplyPressed = True
        'Close customNameHelper if opened
        '
        ComboCustomTitles.Visible = False
        ' Hides the custom title/value helper combos and drops the grid selection before the grid
        ' is read.
        ComboCustomValues.Visible = False
        GridCustom.ClearSelection()
        '
        'Check if is necessary to make a library or try
        'to find if a specified combination of parameter
        'has already used before.
        '
        Dim iUpdateMode As Integer
        ' Mode 0 means nothing differs from the element, so the scene is not touched; the dialog
        ' still switches to edit behaviour and saves the settings.
        iUpdateMode = GetUpdateMode()
        If iUpdateMode <> 0 Then
            Call UpdateElement(iUpdateMode)
        End If

        'Ora sono in EDIT
        m_bOnEdit = True

        ' Settings are saved after every Apply, including one with no changes, so the next insert
        ' starts from these values.
        Call SaveSettings()

    End Sub
    '
    ''''''''''''''''''''''
    ' Ultimo settaggio memorizzato
    ''''''''''''''''''''''
    '
    Private Sub GetSettings()

        'Ultimo memorizzato
        ComboPlacement.SelectedIndex = GetSetting("IronPROXT-SteelRib", "Dialog", "Placement", 0)

        ' Restores the insert-mode values from the IronPROXT-SteelRib key, with numeric defaults
        ' of 10 on first run. Combo indices come back from the stored text through implicit
        ' conversion.
        ComboType.SelectedIndex = GetSetting("IronPROXT-SteelRib", "Dialog", "Type", 0)
        ComboThickness.Text = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "Thickness", 10))
        txtParam.Text = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "Parameter", 10))

        txtOffsetW1.Text = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "OffsetW1", 10))
        txtOffsetW2.Text = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "OffsetW2", 10))
        txtOffsetL1.Text = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "OffsetL1", 10))
        txtOffsetL2.Text = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "OffsetL2", 10))


        ' The saved material index is only applied when the combo was filled. It is stored by
        ' position, so a reordered material file changes which material is restored.
        If ComboMaterial.Items.Count > 0 Then
            ComboMaterial.SelectedIndex = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "IDMaterial", 0))
        End If
        '
        'Values cmdButtonCapConf
        '
        TogglePNPrefix.Checked = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "AddPrefix", 0))
        ToggleBOM.Checked = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "AddToBOM", 1))
        ComboPNMode.SelectedIndex = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "PNMode", 0))
        txtBOMPrefix.Text = GetSetting("IronPROXT-SteelRib", "Dialog", "PNPrefix", "")
        ToggleUserNamePrefix.Checked = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "AddUserNamePrefix", 0))
        ComboPartName.SelectedIndex = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "PartNameMode", 0))
        txtUserNamePrefix.Text = GetSetting("IronPROXT-SteelRib", "Dialog", "UserNamePrefix", "")
        ' Locks are restored after the offsets, so their CheckedChanged copies act on the restored
        ' L1 and W1 values.
        ToggleLockL.Checked = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "LockOffsetL", 0))
        ToggleLockW.Checked = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "LockOffsetW", 0))
        ToggleLockOffset.Checked = Val(GetSetting("IronPROXT-SteelRib", "Dialog", "LockOffsetAll", 0))

    End Sub
    '
    Private Sub SaveSettings()
        '
        'Save Values cmdButtonRibConf
        '
        If Me.dropBtnLibElement.Text <> "" Then
            ' The model name is remembered only when it is non-empty, so an empty button never
            ' erases the last choice.
            SaveSetting("IronPROXT-SteelRib", "Dialog", "SelectedRibFile", Me.dropBtnLibElement.Text)
        End If
        SaveSetting("IronPROXT-SteelRib", "Dialog", "Placement", ComboPlacement.SelectedIndex)
        SaveSetting("IronPROXT-SteelRib", "Dialog", "Type", ComboType.SelectedIndex)
        ' Numbers are normalised to dot decimals and passed through Val before saving, so the
        ' stored values read back with Val regardless of regional settings.
        SaveSetting("IronPROXT-SteelRib", "Dialog", "Thickness", Val(ComboThickness.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "Parameter", Val(txtParam.Text.Replace(",", ".")))

        SaveSetting("IronPROXT-SteelRib", "Dialog", "OffsetW1", Val(txtOffsetW1.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "OffsetW2", Val(txtOffsetW2.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "OffsetL1", Val(txtOffsetL1.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "OffsetL2", Val(txtOffsetL2.Text.Replace(",", ".")))

        SaveSetting("IronPROXT-SteelRib", "Dialog", "IDMaterial", ComboMaterial.SelectedIndex)

        SaveSetting("IronPROXT-SteelRib", "Dialog", "AddPrefix", Val(TogglePNPrefix.Checked))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "AddToBOM", Val(ToggleBOM.Checked))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "PNMode", ComboPNMode.SelectedIndex)
        SaveSetting("IronPROXT-SteelRib", "Dialog", "PNPrefix", txtBOMPrefix.Text)
        SaveSetting("IronPROXT-SteelRib", "Dialog", "AddUserNamePrefix", Val(ToggleUserNamePrefix.Checked))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "PartNameMode", ComboPartName.SelectedIndex)
        SaveSetting("IronPROXT-SteelRib", "Dialog", "UserNamePrefix", txtUserNamePrefix.Text)
        SaveSetting("IronPROXT-SteelRib", "Dialog", "LockOffsetL", Val(ToggleLockL.Checked))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "LockOffsetW", Val(ToggleLockW.Checked))
        SaveSetting("IronPROXT-SteelRib", "Dialog", "LockOffsetAll", Val(ToggleLockOffset.Checked))

    End Sub
    '
    ''''''''''''''''''''''
    ' Inizializza Grid Custom
    ''''''''''''''''''''''
    '
    Private Sub initGridCustom()
        ' Builds two fill-width, non-sortable columns and 25 fixed rows. Users cannot add rows, so
        ' rows beyond 25 appear only through the five-row growth in Load and UpdateElement.
        With GridCustom

            'GridCustom management
            '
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
            .Columns(0).Name = My.Resources.CUSTOM_NAME
            .Columns(1).Name = My.Resources.CUSTOM_VALUE

            'GridCustom selected deselect
            '
            .ClearSelection()
            .Refresh()

        End With
        On Error GoTo 0
    End Sub

    '******************************************************************
    ' ComboMaterial management
    '******************************************************************
    '
    '
    ''''''''''''''''''''''''''''''''''
    'Popola ComboMaterial
    ''''''''''''''''''''''''''''''''''
    Private Sub populateComboSelectedMaterial()

        ' Fills the material combo from the element's material file in the material folder, then
        ' selects the element's current material.
        Dim strLibFolder As String
        Dim strMaterial As String
        Dim strLibElementFullName As String

        '
        '''''''''''''''''''''''''
        'Folder Material
        '''''''''''''''''''''''''
        '
        'Cerca la cartella principale delle librerie
        '
        strLibFolder = GetMaterialFolder()
        'Selected Material
        strMaterial = m_cIPROSteelLibRib.RibMaterial
        '
        '''''''''''''''''''''''''''''''
        'Ipotizzo sia il file con estensione
        'dta alla fine del nome della cartella, la reimposto
        '''''''''''''''''''''''''''''''
        '
        If Not strLibFolder.EndsWith("\") Then
            strLibFolder = strLibFolder & "\"
        End If
        strLibElementFullName = strLibFolder & m_cIPROSteelLibRib.RibFileMaterial
        ' When populateComboMisure returns False, the selection is left unset. FindString returns
        ' -1 when no item starts with the name. A match at index 0 takes the else branch, which
        ' also selects 0, so both cases end on the first item.
        If populateComboMisure(strLibElementFullName, Me.ComboMaterial) Then
            'Selected Item
            If strMaterial <> "" Then
                Dim iIndex As Integer
                iIndex = ComboMaterial.FindString(strMaterial)
                If iIndex > 0 Then
                    ComboMaterial.SelectedIndex = iIndex
                Else
                    ComboMaterial.SelectedIndex = 0
                End If
            Else
                ComboMaterial.SelectedIndex = 0
            End If
        End If

    End Sub
    '

    Private Sub populateComboCapThickness()

        ' Looks up the norm data folder for the element's IDNorma. When that comes back empty, it
        ' falls back to the user norm folder named by UserNormative; if that folder is also
        ' missing, it shows an error and leaves the thickness combo unfilled.
        Dim strLibFolder, strLibElementFullName, strLibElementPath As String
        '
        '''''''''''''''''''''''''
        'Folder Norma
        '''''''''''''''''''''''''
        '
        'Cerca la cartella principale delle librerie
        '
        strLibFolder = GetLibraryDataFolder(m_cIPROSteelLibRib.IDNorma)
        '
        'Se null o non esiste prova solo con normative utente
        'e cerca codice utente
        '
        If strLibFolder = "" Then
            Dim strUserLibFolder As String
            strUserLibFolder = GetNormeFolder() & "Norme\User\" & m_cIPROSteelLibRib.UserNormative & "\"
            If System.IO.Directory.Exists(strUserLibFolder) Then
                strLibFolder = strUserLibFolder
            Else
                MessageBox.Show("Folder " & strUserLibFolder & " not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
                'Rilascia l'oggetto
                Exit Sub
            End If
        End If
        '
        'NOTA 
        'Rinvio nel caso in cui in futuro ci siano subfolder comp
        'dentro la libreria
        '
        strLibElementPath = GetLibraryCompFolder(0)
        ' The thickness list file sits under the norm folder, inside the component subfolder
        ' returned by GetLibraryCompFolder(0).
        strLibElementFullName = strLibFolder & strLibElementPath & "SteelEndCapThickness.dat"
        If populateComboMisure(strLibElementFullName, Me.ComboThickness) Then

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the list from every .ics model in the rib library folder, showing each name without
    ''' extension. Returns True only when the folder exists and every file was enumerated. Any
    ''' exception returns False and keeps the items already added.
    ''' </summary>
    Private Function populateListView(ByVal cUltraLV As Infragistics.Win.UltraWinListView.UltraListView) As Boolean
        '
        'Popola la ListView for Library dei modelli
        '
        Dim bOk As Boolean
        bOk = False
        ' Existing items are cleared first, so repeated calls do not duplicate entries.
        If cUltraLV.Items.Count > 0 Then
            Try
                cUltraLV.Items.Clear()
            Catch ex As Exception
            End Try
        End If
        '
        '
        '''''''''''''''''''''''''
        'Read content models library
        '''''''''''''''''''''''''
        Try
            Dim strLibFolder As String
            '
            'Cerca la cartella principale delle librerie
            '
            strLibFolder = GetSteelRibLibFolder()
            '
            If My.Computer.FileSystem.DirectoryExists(strLibFolder) Then
                Dim di As New System.IO.DirectoryInfo(strLibFolder)
                Dim diar1 As System.IO.FileInfo()
                Dim i As Integer
                If Not di Is Nothing Then
                    diar1 = di.GetFiles("*.ics")

                    'popola con tutti gli elementi
                    For i = 0 To diar1.Length - 1
                        Dim strLibElement, strLibElementJpg As String
                        strLibElement = System.IO.Path.GetFileNameWithoutExtension(diar1(i).Name)
                        ' The thumbnail is a .jpg beside the model with the same base name.
                        ' Without one, IronCAD is asked for the model's picture, and if that also
                        ' fails the item is added without an image.
                        strLibElementJpg = System.IO.Path.ChangeExtension(diar1(i).FullName, ".jpg")
                        ''''''''''''''''''''
                        'Populate ItemList 
                        ''''''''''''''''''''
                        Dim cUltraItem As Infragistics.Win.UltraWinListView.UltraListViewItem
                        cUltraItem = New Infragistics.Win.UltraWinListView.UltraListViewItem
                        cUltraItem.Value = strLibElement
                        If System.IO.File.Exists(strLibElementJpg) Then
                            ' Copying into a new Bitmap lets the Using block dispose the
                            ' file-backed Image, so the .jpg file is not held open by the list.
                            Using oImg As System.Drawing.Image = System.Drawing.Image.FromFile(strLibElementJpg)
                                cUltraItem.Appearance.Image = New System.Drawing.Bitmap(oImg)
                            End Using
                        Else
                            Try
                                Dim pic As stdole.IPictureDisp
                                Dim cElementImage As System.Drawing.Image
                                cElementImage = Nothing

                                ' IZBaseApp.Item is called with the model's full path, and its
                                ' result is treated as an OLE picture and converted by
                                ' ConvertImage.
                                pic = m_cIPROSteelLibRib.IZBaseApp.Item(diar1(i).FullName)
                                If Not pic Is Nothing Then
                                    cElementImage = ConvertImage.Convert(pic)
                                    cUltraItem.Appearance.Image = cElementImage
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        cUltraLV.Items.Add(cUltraItem)
                    Next
                    bOk = True
                End If
            End If
        Catch ex As Exception
        End Try

        Return bOk
    End Function

    '
    ''''''''''''''''''''''''''''''''''''''
    ' Gestione Parametro Custom
    ''''''''''''''''''''''''''''''''''''''

    Private Function GetUpdateMode() As Integer

        'Check if is necessary to make a library or try
        'to find if a specified combination of parameter
        'has already used before.
        '
        '
        'Se sono in EDIT ed il nome del componente libreria è cambiato
        'devo ricercare o creare un elemento LIBRERIA
        If m_cIPROSteelLibRib.LibModelName <> dropBtnLibElement.Text Then
            ' Checks run from the largest rebuild down, and the first difference wins: 1 for a
            ' changed model; 4 for placement; 3 for thickness, type, offsets or chamfer/round; 2
            ' for material, naming, BOM or custom data; 0 for nothing. Mode 4 in UpdateElement
            ' also runs the mode 3 and mode 2 calls, and mode 3 also runs SetBOMData, so one code
            ' covers every lesser change. For example, placement and material both changed returns
            ' 4, and its SetBOMData call carries the material.
            GetUpdateMode = 1
            Exit Function
        End If
        '

        'Se sono in edit e se la placement è cambiata devo
        'aggiornare i parametri solo della placement
        '
        If m_cIPROSteelLibRib.PlacementType <> ComboPlacement.SelectedIndex Then
            GetUpdateMode = 4
            Exit Function
        End If


        'Se sono in edit e se lo spessore è cambiato devo
        'aggiornare i parametri
        '
        If m_cIPROSteelLibRib.RibThickness <> Val(ComboThickness.Text.Replace(",", ".")) Then
            GetUpdateMode = 3
            Exit Function
        End If
        If m_cIPROSteelLibRib.RibType <> ComboType.SelectedIndex Then
            GetUpdateMode = 3
            Exit Function
        End If
        If m_cIPROSteelLibRib.OffsetW1 <> Val(txtOffsetW1.Text.Replace(",", ".")) Then
            GetUpdateMode = 3
            Exit Function
        End If

        If m_cIPROSteelLibRib.OffsetW2 <> Val(txtOffsetW2.Text.Replace(",", ".")) Then
            GetUpdateMode = 3
            Exit Function
        End If

        If m_cIPROSteelLibRib.CapChamferRound <> Val(txtParam.Text.Replace(",", ".")) Then
            GetUpdateMode = 3
            Exit Function
        End If
        If m_cIPROSteelLibRib.OffsetL1 <> Val(txtOffsetL1.Text.Replace(",", ".")) Then
            GetUpdateMode = 3
            Exit Function
        End If
        If m_cIPROSteelLibRib.OffsetL2 <> Val(txtOffsetL2.Text.Replace(",", ".")) Then
            GetUpdateMode = 3
            Exit Function
        End If
        If ComboType.SelectedIndex > 1 Then
            If m_cIPROSteelLibRib.CapChamferRound <> Val(txtParam.Text.Replace(",", ".")) Then
                GetUpdateMode = 3
                Exit Function
            End If
        End If

        '''''''''''''''''
        'Check Others
        '''''''''''''''''
        If m_cIPROSteelLibRib.RibMaterial <> ComboMaterial.SelectedItem Then
            GetUpdateMode = 2
            Exit Function
        End If

        If m_cIPROSteelLibRib.AddPrefixTOPartNumber <> TogglePNPrefix.Checked Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.PartNameMode <> ComboPartName.SelectedIndex Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.AddToBOM <> ToggleBOM.Checked Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.PartNumberAuto <> ComboPNMode.SelectedIndex Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.PartNumber <> txtPN.Text Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.Description <> txtDescr.Text Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.PrefixPartNumber <> txtBOMPrefix.Text Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.PrefixUserName <> txtUserNamePrefix.Text Then
            GetUpdateMode = 2
            Exit Function
        End If
        If m_cIPROSteelLibRib.AddPrefixTOUserName <> ToggleUserNamePrefix.Checked Then
            GetUpdateMode = 2
            Exit Function
        End If
        '
        'Verifica Scan Custom
        '
        Dim iar1() As tCustomData
        iar1 = m_cIPROSteelLibRib.CustomData
        ' Grid rows are compared index by index with the stored custom data, and rows beyond the
        ' stored array must be blank in both cells or the result is 2. For example, with 3 stored
        ' entries and 25 rows, rows 3 to 24 must be empty. When the element holds no custom data,
        ' the grid is not compared at all.
        If Not iar1 Is Nothing Then
            For i = 0 To GridCustom.Rows.Count - 1
                If i >= iar1.Length Then
                    If GridCustom.Rows(i).Cells(0).Value <> "" Or GridCustom.Rows(i).Cells(1).Value <> "" Then Return 2
                    Continue For
                End If
                If GridCustom.Rows(i).Cells(0).Value <> iar1(i).strTitle Or GridCustom.Rows(i).Cells(1).Value <> iar1(i).strValue Then
                    GetUpdateMode = 2
                    Exit Function
                End If
            Next
        End If

        'No updates Necessary
        GetUpdateMode = 0
        '
    End Function

    ''' <summary>
    ''' Copies every control value into the element whatever the mode, then runs the scene calls for
    ''' that mode. Mode 1 places a new element, then sets BOM data, placement and parameters; mode 2
    ''' sets only BOM data; mode 3 sets parameters then BOM data; mode 4 sets placement, parameters,
    ''' then BOM data. Any other value only copies the values. Afterwards the description, part
    ''' number and custom rows are read back from the element into the dialog.
    ''' </summary>
    Private Sub UpdateElement(ByVal iUpdateMode As Integer)

        ' An empty model name keeps the element's current LibModelName.
        If dropBtnLibElement.Text <> "" Then
            m_cIPROSteelLibRib.LibModelName = dropBtnLibElement.Text
        End If
        m_cIPROSteelLibRib.PlacementType = ComboPlacement.SelectedIndex
        m_cIPROSteelLibRib.RibThickness = Val(ComboThickness.Text.Replace(",", "."))
        m_cIPROSteelLibRib.RibType = ComboType.SelectedIndex
        m_cIPROSteelLibRib.CapChamferRound = Val(txtParam.Text.Replace(",", "."))
        m_cIPROSteelLibRib.OffsetW1 = Val(txtOffsetW1.Text.Replace(",", "."))
        m_cIPROSteelLibRib.OffsetW2 = Val(txtOffsetW2.Text.Replace(",", "."))
        m_cIPROSteelLibRib.OffsetL1 = Val(txtOffsetL1.Text.Replace(",", "."))
        m_cIPROSteelLibRib.OffsetL2 = Val(txtOffsetL2.Text.Replace(",", "."))

        m_cIPROSteelLibRib.RibMaterial = ComboMaterial.SelectedItem

        m_cIPROSteelLibRib.AddPrefixTOPartNumber = TogglePNPrefix.Checked
        m_cIPROSteelLibRib.PartNameMode = ComboPartName.SelectedIndex
        m_cIPROSteelLibRib.AddToBOM = ToggleBOM.Checked
        m_cIPROSteelLibRib.PartNumberAuto = ComboPNMode.SelectedIndex
        m_cIPROSteelLibRib.PartNumber = txtPN.Text
        m_cIPROSteelLibRib.Description = txtDescr.Text
        m_cIPROSteelLibRib.PrefixPartNumber = txtBOMPrefix.Text
        m_cIPROSteelLibRib.PrefixUserName = Me.txtUserNamePrefix.Text
        m_cIPROSteelLibRib.AddPrefixTOUserName = ToggleUserNamePrefix.Checked
        '
        ''''''''''''''''''''''''''''''''''
        'Calcolo Density or Texture/Rgb
        ''''''''''''''''''''''''''''''''''
        'legge il file dei materiali e ricerca la densità e texture del materiale
        'selezionato.
        '
        '''''''''''''''''''''''''
        'Folder Material
        '''''''''''''''''''''''''
        '
        'Cerca la cartella principale delle librerie
        '
        Dim strLibFolder, strLibElementFullName As String
        ' Density and texture are looked up in the material file for the RibMaterial just copied,
        ' so they follow a material change in every mode.
        strLibFolder = GetMaterialFolder()
        'Ipotizzo sia il file con estensione
        'dta alla fine del nome della cartella se no la reimposto
        If Not strLibFolder.EndsWith("\") Then
            strLibFolder = strLibFolder & "\"
        End If
        strLibElementFullName = strLibFolder & m_cIPROSteelLibRib.RibFileMaterial
        'Texture file
        Dim strTexture As String
        ' strTexture starts empty, and whatever GetMaterialDensity leaves in it becomes Texture.
        strTexture = ""
        m_cIPROSteelLibRib.Density = GetMaterialDensity(strLibElementFullName, m_cIPROSteelLibRib.RibMaterial, strTexture)
        m_cIPROSteelLibRib.Texture = strTexture
        '
        ' Popola m_CustomData
        '
        Dim iar1() As tCustomData
        ReDim iar1(GridCustom.Rows.Count)
        If Not iar1 Is Nothing Then
            ' Every grid row, blank or not, is copied in order, so a row's index equals its array
            ' index, which GetUpdateMode relies on when comparing.
            For i = 0 To GridCustom.Rows.Count - 1
                iar1(i).strTitle = GridCustom.Rows(i).Cells(0).Value
                iar1(i).strValue = GridCustom.Rows(i).Cells(1).Value
            Next
        End If
        m_cIPROSteelLibRib.CustomData = iar1
        '
        If iUpdateMode = 1 Then
            'Crea il nuovo elemento libreria
            '
            m_cIPROSteelLibRib.PlaceLibElement()
            '''''''''''''''''
            'Set BOM data
            '''''''''''''''''
            m_cIPROSteelLibRib.SetBOMData()
            '
            '''''''''''''''''''''''''
            'Set radial placement
            '''''''''''''''''''''''''
            m_cIPROSteelLibRib.UpdatePlacement()
            '
            '''''''''''''''''''
            'Update PARAM
            '''''''''''''''''''
            '
            m_cIPROSteelLibRib.UpdateParams()

        ElseIf iUpdateMode = 2 Then

            'Aggiorna BOM Data
            m_cIPROSteelLibRib.SetBOMData()

        ElseIf iUpdateMode = 3 Then

            '''''''''''''''''''
            'Update PARAM
            '''''''''''''''''''
            '
            m_cIPROSteelLibRib.UpdateParams()
            '
            'Aggiorna BOM Data
            m_cIPROSteelLibRib.SetBOMData()


        ElseIf iUpdateMode = 4 Then
            '
            '''''''''''''''''''''''''
            'Set radial placement
            '''''''''''''''''''''''''
            m_cIPROSteelLibRib.UpdatePlacement()
            '
            '''''''''''''''''''
            'Update PARAM
            '''''''''''''''''''
            '
            m_cIPROSteelLibRib.UpdateParams()
            '
            'Aggiorna BOM Data
            m_cIPROSteelLibRib.SetBOMData()


        End If

        ' Read back after the scene calls, so any description or part number the element set is
        ' shown, and the next GetUpdateMode compares against these values.
        txtDescr.Text = m_cIPROSteelLibRib.Description
        txtPN.Text = m_cIPROSteelLibRib.PartNumber
        '
        ' Popola Custom
        '
        iar1 = m_cIPROSteelLibRib.GetCustomData
        If Not iar1 Is Nothing Then
            For ik = 0 To iar1.Length - 1
                If iar1(ik).strTitle <> "" And iar1(ik).strValue <> "" Then
                    Do While ik >= GridCustom.RowCount - 1
                        GridCustom.Rows.Add(5)
                    Loop
                    GridCustom.Rows(ik).Cells(0).Value = iar1(ik).strTitle
                    GridCustom.Rows(ik).Cells(1).Value = iar1(ik).strValue
                End If
            Next ik
        End If

    End Sub

End Class
