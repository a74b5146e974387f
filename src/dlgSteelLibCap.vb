' Drives a dialog that places or edits a steel end cap taken from a library of .ics files, keeping
' its controls and the IPROSteelLibCap model in step. Load fills the combos and the list view. For
' a new cap it then restores the last registry settings and places a cap at once through
' UpdateElement(1); in edit mode it copies the model's current values into the controls instead.
' Apply and OK go through UpdateComponent, where GetUpdateMode compares the controls with the
' model and picks how much UpdateElement redoes: full placement, a parameter rebuild, or BOM data
' only. Closing deletes the placed cap unless the dialog was editing or Apply/OK was pressed.
' Registry keys under IronPROXT-SteelLib and IronPROXT-SteelCap carry the dialog position, the
' list view layout and the last inputs between sessions.
Imports System.IO
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win
Imports System.Runtime.InteropServices

''' <summary>
''' The IPROSteelLibCap and OnEdit properties must be set before the form loads, because the Load
''' handler reads the model straight away and branches on the edit flag.
''' </summary>
Public Class dlgSteelLibCap

#Region "API"
    ''' <summary>
    ''' Used when the form closes to hand keyboard focus back to the CAD frame window, whose handle
    ''' comes from IZBaseApp.Frame.HWND.
    ''' </summary>
    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

#End Region

#Region "Private Variables"
    ''' <summary>
    ''' True only while the Load handler runs; it is cleared at the end of that handler.
    ''' </summary>
    Private m_bOnInit As Boolean
    ''' <summary>
    ''' The cap model that every control reads from and writes to; all placement, geometry and BOM
    ''' calls go through it.
    ''' </summary>
    Private m_cIPROSteelLibCap As IPROSteelLibCap
    ''' <summary>
    ''' True when the dialog opened on an existing cap. UpdateComponent also sets it after the first
    ''' Apply, so later closes keep the cap and later updates treat it as existing.
    ''' </summary>
    Private m_bOnEdit As Boolean
    ''' <summary>
    ''' Set by UpdateComponent; together with m_bOnEdit it decides at close whether the cap placed
    ''' during Load is deleted.
    ''' </summary>
    Private m_bApplyPressed As Boolean
    ''' <summary>
    ''' Set when the user activates a library item in the list view.
    ''' </summary>
    Private m_bUpdateNeed As Boolean
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
#End Region

#Region "New"
    ''' <summary>
    ''' Utils.setActiveLanguage runs before InitializeComponent, so whatever language it sets is
    ''' already in effect when the designer code builds the controls and loads their resources.
    ''' </summary>
    Public Sub New()
        Utils.setActiveLanguage()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub
#End Region

#Region "IPROSteelLibCap"
    ''' <summary>
    ''' Must be assigned before the form is shown: Load, FormClosed and the update methods use
    ''' m_cIPROSteelLibCap outside any null check, several of them outside Try blocks.
    ''' </summary>
    Public WriteOnly Property IPROSteelLibCap() As IPROSteelLibCap
        Set(ByVal value As IPROSteelLibCap)
            m_cIPROSteelLibCap = value
        End Set
    End Property
#End Region

#Region "OnEdit"
    ''' <summary>
    ''' Selects the Load branch: False restores the last settings and places a new cap, True copies
    ''' the existing cap's values into the controls.
    ''' </summary>
    Public WriteOnly Property OnEdit() As Boolean
        Set(ByVal value As Boolean)
            m_bOnEdit = value
        End Set
    End Property
#End Region

#Region "SetDialogPosition"
    ''' <summary>
    ''' Keeps the dialog on the CAD frame by checking each axis separately; if the dialog's left or
    ''' top edge lies outside the frame rectangle, the dialog is centred on that axis. Example: with
    ''' a frame from 0 to 1920 and a dialog 400 wide at Left = -500, Left becomes 960 - 200 = 760,
    ''' while a Top already inside the frame is left alone. Any exception leaves the position
    ''' unchanged.
    ''' </summary>
    Private Sub SetDialogPosition()
        Try
            Dim cZframe As interop.ICApiIronCAD.IZFrame
            cZframe = Me.m_cIPROSteelLibCap.IZBaseApp.Frame
            Dim iZwTop As Integer
            Dim iZwBottom As Integer
            Dim iZwRight As Integer
            Dim iZwLeft As Integer
            Dim iDlgTop As Integer
            Dim iDlgLeft As Integer

            ' The four integers are passed in left, top, right, bottom order, and the checks below
            ' read them that way.
            cZframe.GetWindowRect(iZwLeft, iZwTop, iZwRight, iZwBottom)

            iDlgLeft = Me.Left
            iDlgTop = Me.Top

            ' Only the top-left corner is tested, so a dialog whose left edge lies inside the
            ' frame stays put even when its right part hangs outside.
            If iDlgLeft < iZwLeft Or iDlgLeft > iZwRight Then
                ' The division yields a Double, which is converted back to Integer on assignment.
                iDlgLeft = (iZwLeft + iZwRight) / 2 - Me.Width / 2
            End If
            If iDlgTop > iZwBottom Or iDlgTop < iZwTop Then
                iDlgTop = (iZwBottom + iZwTop) / 2 - Me.Height / 2
            End If

            Me.Left = iDlgLeft
            Me.Top = iDlgTop

        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The order of steps matters. Position comes first. The grid and combos are filled before
    ''' GetSettings or the edit branch write into them, so those controls already hold their items.
    ''' The list view is filled last, and the drop-down text is then reset from the model's
    ''' LibModelName.
    ''' </summary>
    Private Sub dlgSteelLibCap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Scaling the images for DPI is best effort; a failure does not stop loading.
            Call HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception
        End Try

        'ripristino posizione dialog
        Me.Top = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "Top", CStr(Me.Top)))
        ' The saved Top and Left are restored before SetDialogPosition, so a position saved on
        ' another monitor or with a different frame is pulled back onto the CAD window.
        Me.Left = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "Left", CStr(Me.Left)))

        SetDialogPosition()

        'imposto OnInit
        m_bOnInit = True

        m_bOnInit = True

        'inizializzo la grid per gli elementi personalizzati
        initGridCustom()

        'inizializzo la combo dei codici di prodotto
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_AUTO)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM1)
        ComboPNMode.Items.Add(My.Resources.SN_PARTNUMBER_CUSTOM2)
        ' The four part-number modes are added in a fixed order, so an index saved by SaveSettings
        ' or held in PartNumberAuto maps back to the same mode. Index 0 stands until GetSettings
        ' or the edit branch overrides it.
        ComboPNMode.SelectedIndex = 0

        'recupero il path della cartella dei materiali
        populateComboSelectedMaterial()

        'recupero i valori dello spessore dal file delle misure se presente
        populateComboCapThickness()

        ComboPlacement.SelectedIndex = 0
        ' Placement choices apply only to rectangular hollow and tube profiles; for any other
        ' steel type the combo stays disabled at index 0.
        If m_cIPROSteelLibCap.SteelType = SteelType.RectHollowProfil Or
            m_cIPROSteelLibCap.SteelType = SteelType.TubeProfil Then

            ComboPlacement.Enabled = True
        Else
            ComboPlacement.Enabled = False
        End If

        ' The cap chosen in an earlier session is tried first. With no saved name, the first .ics
        ' file found in the cap library folder is used; if the folder is missing or empty, the
        ' name stays empty.
        Dim sSelectedCapFile As String = GetSetting("IronPROXT-SteelCap", "Dialog", "SelectedCapFile", "")
        If sSelectedCapFile = "" Then
            'recupero la prima estrusione dalla libreria
            Dim sLibPath As String = Utils.GetSteelCapLibFolder()
            If My.Computer.FileSystem.DirectoryExists(sLibPath) Then
                Dim oDir As New System.IO.DirectoryInfo(sLibPath)
                If (Not (oDir) Is Nothing) Then
                    Dim aFiles As IO.FileInfo() = oDir.GetFiles("*.ics")
                    If aFiles.Length > 0 Then
                        sSelectedCapFile = System.IO.Path.GetFileNameWithoutExtension(aFiles(0).Name)
                    End If
                End If
            End If
        End If
        ' New cap: restore the last inputs and place the cap right away with mode 1, so it is
        ' visible while the dialog is open. FormClosed deletes it again unless Apply or OK is
        ' pressed.
        If Not m_bOnEdit Then
            'carico l'ultima selezione impostato e la riporto nello stato attivo 
            If Not sSelectedCapFile = "" Then
                dropBtnLibElement.Text = sSelectedCapFile
                ' Only a non-empty name is pushed to the model, so an empty library leaves
                ' whatever LibModelName the model already had.
                m_cIPROSteelLibCap.LibModelName = sSelectedCapFile
            End If
            Call GetSettings()
            Call UpdateElement(1)
        Else
            ' Edit mode: the controls mirror the existing cap. Numbers are written with a dot
            ' because every later read parses them with Val, which only accepts a dot as decimal
            ' separator. Example: 2.5 printed as "2,5" under a comma locale becomes "2.5", which
            ' Val reads back as 2.5 instead of 2.
            dropBtnLibElement.Text = m_cIPROSteelLibCap.LibModelName

            ' Placement is set before ComboType, because a non-zero placement adds the fourth cap
            ' type that a stored CapType of 3 needs.
            ComboPlacement.SelectedIndex = m_cIPROSteelLibCap.PlacementType
            ComboType.SelectedIndex = m_cIPROSteelLibCap.CapType
            ComboThickness.Text = m_cIPROSteelLibCap.CapThickness.ToString().Replace(",", ".")
            txtOffsetW1.Text = m_cIPROSteelLibCap.OffsetW1.ToString().Replace(",", ".")
            txtOffsetW2.Text = m_cIPROSteelLibCap.OffsetW2.ToString().Replace(",", ".")
            txtOffsetL1.Text = m_cIPROSteelLibCap.OffsetL1.ToString().Replace(",", ".")
            txtOffsetL2.Text = m_cIPROSteelLibCap.OffsetL2.ToString().Replace(",", ".")
            ' A chamfer or round size of zero or below means none is stored, so the last parameter
            ' from the registry (default 10) is shown instead.
            If m_cIPROSteelLibCap.CapChamferRound > 0 Then
                txtParam.Text = m_cIPROSteelLibCap.CapChamferRound.ToString().Replace(",", ".")
            Else
                txtParam.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Parameter", CStr(10)))
            End If
            TogglePNPrefix.Checked = m_cIPROSteelLibCap.AddPrefixTOPartNumber
            ToggleBOM.Checked = m_cIPROSteelLibCap.AddToBOM
            ComboPNMode.SelectedIndex = m_cIPROSteelLibCap.PartNumberAuto
            ComboPartName.SelectedIndex = m_cIPROSteelLibCap.PartNameMode
            txtBOMPrefix.Text = m_cIPROSteelLibCap.PrefixPartNumber
            ToggleUserNamePrefix.Checked = m_cIPROSteelLibCap.AddPrefixTOUserName
            txtUserNamePrefix.Text = m_cIPROSteelLibCap.PrefixUserName
            txtDescr.Text = m_cIPROSteelLibCap.Description
            txtPN.Text = m_cIPROSteelLibCap.PartNumber

            'carico le impostazioni della gestione della custom list
            Dim pCustomData() As tCustomData
            pCustomData = m_cIPROSteelLibCap.CustomData

            If Not pCustomData Is Nothing Then
                Dim i As Integer
                For i = 0 To pCustomData.Length - 1
                    ' Entries missing a title or a value are skipped, but the row index still
                    ' follows the array index, so the grid keeps the positions that GetUpdateMode
                    ' later compares against.
                    If pCustomData(i).strTitle <> "" And pCustomData(i).strValue <> "" Then
                        ' Grows the grid in steps of five until row i exists with at least one row
                        ' after it. Example: with the 25 rows from initGridCustom and i = 24, the
                        ' test 24 >= 24 adds rows up to 30, then 24 >= 29 ends the loop.
                        Do While i >= Me.GridCustom.RowCount - 1
                            Me.GridCustom.Rows.Add(5)
                        Loop
                        GridCustom.Rows(i).Cells(0).Value = pCustomData(i).strTitle
                        GridCustom.Rows(i).Cells(1).Value = pCustomData(i).strValue
                    End If
                Next
            End If
        End If

        'carico gli ultimi settaggi della UltraListView
        UltraListViewLib.Width = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_W", CStr(UltraListViewLib.Width)))
        UltraListViewLib.Height = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_H", CStr(UltraListViewLib.Height)))
        ' The view is restored from the numeric UltraListViewStyle saved by the view buttons, with
        ' 1 as the default when nothing is stored.
        UltraListViewLib.View = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", CStr(1)))

        ' Icon and item sizes are fixed on every load, with each item cell a few pixels larger
        ' than its image and no extra spacing.
        UltraListViewLib.ViewSettingsIcons.ImageSize = New Size(130, 85)
        UltraListViewLib.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewLib.ViewSettingsIcons.ItemSize = New Size(135, 90)

        'popolato la UltraListView con elementi dalla libreria
        Call populateListView(UltraListViewLib)
        ' After the list is built, the drop-down shows the model's LibModelName, overriding any
        ' text set earlier in this handler.
        dropBtnLibElement.Text = m_cIPROSteelLibCap.LibModelName

        m_bOnInit = False

    End Sub

    ''' <summary>
    ''' Runs for Cancel, OK and the window's close box alike, so all clean-up is done here rather
    ''' than in the button handlers.
    ''' </summary>
    Private Sub dlgSteelLibCap_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        'salvo posizione dialog
        SaveSetting("IronPROXT-SteelLib", "Dialog", "Top", CStr(Me.Top))
        SaveSetting("IronPROXT-SteelLib", "Dialog", "Left", CStr(Me.Left))
        Try
            'remove dialog/ribbon
            Dim objDiaMgr As New IPRODialogMgr.IPRODialogMgr
            ' Unregistering the dialog from the CAD application is best effort; a failure does not
            ' block the rest of the clean-up.
            objDiaMgr.RemoveIPRODialog(m_cIPROSteelLibCap.IZBaseApp, Me.Name)
        Catch ex As Exception

        End Try

        ' A cap placed during Load stays provisional until Apply or OK; closing a new cap without
        ' either deletes it. In edit mode the cap is not deleted here.
        If (Not m_bOnEdit) Then
            If (Not m_bApplyPressed) Then
                m_cIPROSteelLibCap.DeleteCapLibElement()
            End If
        End If
        'exit interactor
        Utils.ResetInteractor(Me.m_cIPROSteelLibCap.Page)

        'setfocus grafica
        Try
            ' Focus returns to the CAD frame window after the dialog closes; errors are ignored.
            Dim cHWND As Integer = Me.m_cIPROSteelLibCap.IZBaseApp.Frame.HWND
            apiSetFocus(cHWND)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each time the dialog regains focus, the cap element is put back into the scene selection,
    ''' but only once a cap element exists.
    ''' </summary>
    Private Sub dlgSteelCap_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Try
            If Not m_cIPROSteelLibCap.SteelEndCapElement Is Nothing Then
                verifySelection()
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first selected element. If nothing is selected, or its Id differs from the cap's,
    ''' the selection is replaced by the cap alone and the document is refreshed. When the cap is
    ''' already first in the selection nothing is changed, so no document update runs.
    ''' </summary>
    Private Sub verifySelection()
        Try
            If m_cIPROSteelLibCap.SteelEndCapElement Is Nothing Then
                Exit Sub
            End If
            Try
                'metto a fuoco la ribbon/form
                Dim objDoc As interop.ICApiIronCAD.IZSceneDoc = m_cIPROSteelLibCap.IZBaseApp.ActiveDoc
                Dim objSelectionMgr As interop.ICApiIronCAD.IZSelectionMgr = objDoc.SelectionMgr
                Dim oElement As interop.ICApiIronCAD.IZElement = Nothing
                ' The selection collection is late-bound, so its length and first element are
                ' resolved at run time; an error there falls into the inner Catch and leaves the
                ' selection as it was.
                Dim oElementColl As Object = objSelectionMgr.GetSelectedElements()
                If Not oElementColl Is Nothing Then
                    If oElementColl.length > 0 Then
                        oElement = oElementColl(0)
                    End If
                End If
                If oElement Is Nothing Then
                    objSelectionMgr.RemoveAllFromSelection()
                    objSelectionMgr.AddElementToSelection(m_cIPROSteelLibCap.SteelEndCapElement, True)
                    objDoc.Update()
                Else
                    If oElement.Id <> m_cIPROSteelLibCap.SteelEndCapElement.Id Then
                        objSelectionMgr.RemoveAllFromSelection()
                        objSelectionMgr.AddElementToSelection(m_cIPROSteelLibCap.SteelEndCapElement, True)
                        objDoc.Update()
                    End If
                End If

            Catch ex1 As Exception

            End Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The fourth cap type (PROFILE_EQUAL) exists only when placement is not 0. Switching to
    ''' placement 0 first moves a selected type 3 to type 2 and then removes the item, so ComboType
    ''' never points at a removed entry. Switching away adds the item back once.
    ''' </summary>
    Private Sub ComboPlacement_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboPlacement.SelectedIndexChanged
        If ComboPlacement.SelectedIndex = 0 Then
            If ComboType.SelectedIndex = 3 Then
                ComboType.SelectedIndex = 2
            End If
            If ComboType.Items.Count = 4 Then
                ComboType.Items.RemoveAt(3)
            End If
        Else
            If ComboType.Items.Count = 3 Then
                ComboType.Items.Add(My.Resources.PROFILE_EQUAL)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Types 1 and 2 need a size in txtParam, labelled as chamfer or round; types 0 and 3 use none,
    ''' so the field is hidden.
    ''' </summary>
    Private Sub ComboType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboType.SelectedIndexChanged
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

    ''' <summary>
    ''' Closing alone leaves clean-up to FormClosed, which deletes a new cap that was never applied.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Applies first, so m_bApplyPressed is already set when FormClosed checks it.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        UpdateComponent()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Apply keeps the dialog open. After the first Apply m_bOnEdit is True, so further changes
    ''' update the same cap.
    ''' </summary>
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        UpdateComponent()
    End Sub

    ''' <summary>
    ''' Details view also turns on column autofit and sort indicators. Each view button saves the
    ''' chosen view, and the next Load restores it.
    ''' </summary>
    Private Sub tstsLibListDetails_Click(sender As Object, e As EventArgs) Handles tsLibListDetails.Click
        UltraListViewLib.View = UltraWinListView.UltraListViewStyle.Details
        UltraListViewLib.ViewSettingsDetails.AutoFitColumns = UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewLib.ViewSettingsDetails.ColumnAutoSizeMode = UltraWinListView.ColumnAutoSizeMode.AllItems
        UltraListViewLib.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", CStr(UltraListViewLib.View))

    End Sub

    Private Sub tsLibListIcons_Click(sender As Object, e As EventArgs) Handles tsLibListIcons.Click
        UltraListViewLib.View = UltraWinListView.UltraListViewStyle.Icons
        SaveSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", CStr(UltraListViewLib.View))
    End Sub

    Private Sub tsLibListTiles_Click(sender As Object, e As EventArgs) Handles tsLibListTiles.Click
        UltraListViewLib.View = UltraWinListView.UltraListViewStyle.Tiles
        SaveSetting("IronPROXT-SteelLib", "Dialog", "ViewLib", CStr(UltraListViewLib.View))
    End Sub

    ''' <summary>
    ''' Opens the popup holding the library list view and moves focus into the list, so keyboard
    ''' input goes there.
    ''' </summary>
    Private Sub dropBtnLibElement_Click(sender As Object, e As EventArgs) Handles dropBtnLibElement.Click
        dropBtnLibElement.DropDown()
        UltraListViewLib.Focus()
    End Sub

    ''' <summary>
    ''' Activating an item only changes the drop-down text; the model is untouched until Apply or
    ''' OK. There GetUpdateMode sees that the text differs from LibModelName and returns 1 for a
    ''' full re-placement.
    ''' </summary>
    Private Sub UltraListViewLib_ItemActivated(sender As Object, e As ItemActivatedEventArgs) Handles UltraListViewLib.ItemActivated
        Try
            ' Activation is ignored while the list view reports an update in progress.
            If UltraListViewLib.IsUpdating Then
                Exit Sub
            End If
            If e.Item Is Nothing Then
                Exit Sub
            End If

            System.Diagnostics.Debug.Print("Called UltraListViewModels_ItemActivated")

            Dim lvItem As UltraListViewItem = e.Item

            dropBtnLibElement.Text = lvItem.Text

            'deseleziono tutto quindi aggiungo
            UltraListViewLib.SelectedItems.Clear()
            UltraListViewLib.SelectedItems.Add(lvItem)

            dropBtnLibElement.CloseUp()
            m_bUpdateNeed = True

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the list view size after the popup is resized, writing each dimension only when it
    ''' differs from the saved value. A missing value reads as 0, so the first resize writes both.
    ''' Load reads these keys to size the list view.
    ''' </summary>
    Private Sub PopupContainerLib_AfterDropDownResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PopupContainerLib.AfterDropDownResize
        Dim iListViewWidth As Integer
        Dim iListViewHeight As Integer

        iListViewWidth = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_W", 0))
        iListViewHeight = Val(GetSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_H", 0))

        If Not iListViewWidth = UltraListViewLib.Width Then
            SaveSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_W", UltraListViewLib.Width)
        End If
        If Not iListViewHeight = UltraListViewLib.Height Then
            SaveSetting("IronPROXT-SteelLib", "Dialog", "ListViewLib_H", UltraListViewLib.Height)
        End If

    End Sub

    ''' <summary>
    ''' Turning on the all-offsets lock copies L1 into the other three boxes. The single-axis locks
    ''' below copy the first offset of their pair into the second.
    ''' </summary>
    Private Sub ToggleLockOffset_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleLockOffset.CheckedChanged
        If ToggleLockOffset.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
            txtOffsetW1.Text = txtOffsetL1.Text
            txtOffsetW2.Text = txtOffsetL1.Text
        End If
    End Sub

    Private Sub ToggleLockL_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleLockL.CheckedChanged
        If ToggleLockL.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
        End If
    End Sub

    Private Sub ToggleLockW_CheckedChanged(sender As Object, e As EventArgs) Handles ToggleLockW.CheckedChanged
        If ToggleLockW.Checked Then
            txtOffsetW2.Text = txtOffsetW1.Text
        End If
    End Sub

    ''' <summary>
    ''' Tab or Enter moves focus around the four offset boxes in the cycle L1, L2, W1, W2 and back
    ''' to L1, leaving no text selected in the target box.
    ''' </summary>
    Private Sub txtOffsetL1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOffsetL1.KeyPress
        If e.KeyChar = Chr(Keys.Tab) Or e.KeyChar = Chr(Keys.Enter) Then
            txtOffsetL2.Focus()
            txtOffsetL2.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' Keeps locked boxes in step while typing. Writing the partner boxes raises their own
    ''' TextChanged handlers in turn, which copy the same text among the same boxes.
    ''' </summary>
    Private Sub txtOffsetL1_TextChanged(sender As Object, e As EventArgs) Handles txtOffsetL1.TextChanged
        If ToggleLockL.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
        End If
        If ToggleLockOffset.Checked Then
            txtOffsetL2.Text = txtOffsetL1.Text
            txtOffsetW1.Text = txtOffsetL1.Text
            txtOffsetW2.Text = txtOffsetL1.Text
        End If
    End Sub

    Private Sub txtOffsetL2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOffsetL2.KeyPress
        If e.KeyChar = Chr(Keys.Tab) Or e.KeyChar = Chr(Keys.Enter) Then
            txtOffsetW1.Focus()
            txtOffsetW1.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the L1 handler: with the L lock, L2 drives L1; with the all-offsets lock, L2 drives
    ''' the other three.
    ''' </summary>
    Private Sub txtOffsetL2_TextChanged(sender As Object, e As EventArgs) Handles txtOffsetL2.TextChanged
        If ToggleLockL.Checked Then
            txtOffsetL1.Text = txtOffsetL2.Text
        End If
        If ToggleLockOffset.Checked Then
            txtOffsetL1.Text = txtOffsetL2.Text
            txtOffsetW1.Text = txtOffsetL2.Text
            txtOffsetW2.Text = txtOffsetL2.Text
        End If
    End Sub

    Private Sub txtOffsetW1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOffsetW1.KeyPress
        If e.KeyChar = Chr(Keys.Tab) Or e.KeyChar = Chr(Keys.Enter) Then
            txtOffsetW2.Focus()
            txtOffsetW2.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' Same scheme for the width pair: the W lock ties W2 to W1, and the all-offsets lock spreads
    ''' W1 to every box.
    ''' </summary>
    Private Sub txtOffsetw1_TextChanged(sender As Object, e As EventArgs) Handles txtOffsetW1.TextChanged
        If ToggleLockW.Checked Then
            txtOffsetW2.Text = txtOffsetW1.Text
        End If
        If ToggleLockOffset.Checked Then
            txtOffsetL1.Text = txtOffsetW1.Text
            txtOffsetL2.Text = txtOffsetW1.Text
            txtOffsetW2.Text = txtOffsetW1.Text
        End If
    End Sub

    Private Sub txtOffsetW2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOffsetW2.KeyPress
        If e.KeyChar = Chr(Keys.Tab) Or e.KeyChar = Chr(Keys.Enter) Then
            txtOffsetL1.Focus()
            txtOffsetL1.SelectionLength = 0
        End If
    End Sub

    Private Sub txtOffsetw2_TextChanged(sender As Object, e As EventArgs) Handles txtOffsetW2.TextChanged
        If ToggleLockW.Checked Then
            txtOffsetW1.Text = txtOffsetW2.Text
        End If
        If ToggleLockOffset.Checked Then
            txtOffsetL1.Text = txtOffsetW2.Text
            txtOffsetL2.Text = txtOffsetW2.Text
            txtOffsetW1.Text = txtOffsetW2.Text
        End If
    End Sub

    ''' <summary>
    ''' Shared by Apply and OK. m_bApplyPressed is set even when nothing changed, so a new cap
    ''' survives closing after any Apply. The custom-title and custom-value combos are hidden and
    ''' the grid selection cleared before comparing. Afterwards the cap counts as existing and the
    ''' inputs are saved for the next session.
    ''' </summary>
    Private Sub UpdateComponent()
        m_bApplyPressed = True
        ComboCustomTitles.Visible = False
        ComboCustomValues.Visible = False
        Me.GridCustom.ClearSelection()
        Dim iUpdateMode As Integer = GetUpdateMode()
        ' A non-zero Integer converts to True here, so modes 1, 2 and 3 reach UpdateElement and
        ' mode 0 leaves the model untouched.
        If (iUpdateMode) Then
            UpdateElement(iUpdateMode)
        End If
        m_bOnEdit = True
        Call SaveSettings()
    End Sub

    ''' <summary>
    ''' Restores the last new-cap inputs from the registry. Thickness, parameter and offsets fall
    ''' back to 10, most other values to 0 or unchecked, and AddToBOM to checked. Flags are stored
    ''' as numbers; any non-zero value reads back as checked.
    ''' </summary>
    Private Sub GetSettings()
        ComboType.SelectedIndex = CInt(GetSetting("IronPROXT-SteelCap", "Dialog", "Type", CStr(0)))
        ComboThickness.Text = CStr(Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Thickness", CStr(10))))
        txtParam.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "Parameter", CStr(10)))
        txtOffsetW1.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "OffsetW1", CStr(10)))
        txtOffsetW2.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "OffsetW2", CStr(10)))
        txtOffsetL1.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "OffsetL1", CStr(10)))
        txtOffsetL2.Text = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "OffsetL2", CStr(10)))
        ' Skipped when the material combo has no items, since any index would then be out of
        ' range.
        If ComboMaterial.Items.Count > 0 Then
            Me.ComboMaterial.SelectedIndex = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "IDMaterial", CStr(0)))
        End If
        TogglePNPrefix.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "AddPrefix", CStr(0))) = 0)
        ToggleBOM.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "AddToBOM", CStr(1))) = 0)
        Me.ComboPNMode.SelectedIndex = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "PNMode", CStr(0)))
        Me.txtBOMPrefix.Text = GetSetting("IronPROXT-SteelCap", "Dialog", "PNPrefix", "")
        ToggleUserNamePrefix.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "AddUserNamePrefix", CStr(0))) = 0)
        ComboPartName.SelectedIndex = Val(GetSetting("IronPROXT-SteelCap", "Dialog", "PartNameMode", CStr(0)))
        txtUserNamePrefix.Text = GetSetting("IronPROXT-SteelCap", "Dialog", "UserNamePrefix", "")
        ToggleLockL.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "LockOffsetL", CStr(0))) = 0)
        ToggleLockW.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "LockOffsetW", CStr(0))) = 0)
        ToggleLockOffset.Checked = Not (Val(GetSetting("IronPROXT-SteelCap", "Dialog", "LockOffsetAll", CStr(0))) = 0)
    End Sub

    ''' <summary>
    ''' Writes the current inputs under the IronPROXT-SteelCap section, where GetSettings and Load
    ''' read them next time.
    ''' </summary>
    Private Sub SaveSettings()
        If (dropBtnLibElement.Text <> "") Then
            SaveSetting("IronPROXT-SteelCap", "Dialog", "SelectedCapFile", dropBtnLibElement.Text)
        End If
        ' Type 3 exists only with a non-zero placement, while GetSettings runs with placement at
        ' index 0, so type 3 is not stored and the earlier saved type stays.
        If (ComboType.SelectedIndex < 3) Then
            SaveSetting("IronPROXT-SteelCap", "Dialog", "Type", CStr(Me.ComboType.SelectedIndex))
        End If
        ' Commas become dots before Val, which stops at a comma: "2,5" is stored as 2.5 rather
        ' than 2.
        SaveSetting("IronPROXT-SteelCap", "Dialog", "Thickness", CStr(Val(ComboThickness.Text.Replace(",", "."))))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "Parameter", Val(txtParam.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "OffsetW1", Val(txtOffsetW1.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "OffsetW2", Val(txtOffsetW2.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "OffsetL1", Val(txtOffsetL1.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "OffsetL2", Val(txtOffsetL2.Text.Replace(",", ".")))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "IDMaterial", CStr(ComboMaterial.SelectedIndex))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "AddPrefix", Val(TogglePNPrefix.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "AddToBOM", Val(ToggleBOM.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "PNMode", Me.ComboPNMode.SelectedIndex)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "PNPrefix", Me.txtBOMPrefix.Text)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "AddUserNamePrefix", Val(ToggleUserNamePrefix.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "PartNameMode", ComboPartName.SelectedIndex)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "UserNamePrefix", txtUserNamePrefix.Text)
        SaveSetting("IronPROXT-SteelCap", "Dialog", "LockOffsetL", Val(ToggleLockL.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "LockOffsetW", Val(ToggleLockW.Checked))
        SaveSetting("IronPROXT-SteelCap", "Dialog", "LockOffsetAll", Val(ToggleLockOffset.Checked))
    End Sub

    ''' <summary>
    ''' Sets up the two-column name/value grid with 25 empty rows, a fixed layout and no user-added
    ''' rows. More rows are added only by the load and update code, in blocks of five.
    ''' </summary>
    Private Sub initGridCustom()
        With Me.GridCustom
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

            'imposto le intestazioni della grid
            .Columns(0).Name = My.Resources.CUSTOM_NAME
            .Columns(1).Name = My.Resources.CUSTOM_VALUE

            Call .ClearSelection()
            Call .Refresh()
        End With
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Fills ComboMaterial from the material file named by the model's CapFileMaterial in the
    ''' material folder, then selects the model's CapMaterial. FindString returns -1 when nothing
    ''' matches, and any result that is not a positive index selects the first entry. When
    ''' populateComboMisure reports failure, no selection is made.
    ''' </summary>
    Private Sub populateComboSelectedMaterial()

        Dim sMaterialPath As String = Utils.GetMaterialFolder()
        Dim sSelectedCapMaterial As String = Me.m_cIPROSteelLibCap.CapMaterial

        ' A trailing backslash is ensured so the file name can be appended directly.
        If Not sMaterialPath.EndsWith("\") Then sMaterialPath = sMaterialPath + "\"

        Dim sFileMat As String = sMaterialPath & Me.m_cIPROSteelLibCap.CapFileMaterial

        If DataUtils.populateComboMisure(sFileMat, ComboMaterial) Then

            '' se ho già dei parametri salvati allora gestico la selezione
            If sSelectedCapMaterial <> "" Then

                Dim index As Integer = ComboMaterial.FindString(sSelectedCapMaterial)
                If (index > 0) Then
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
    ''' Fills the thickness list from SteelEndCapThickness.dat. The folder is the library data
    ''' folder for the model's IDNorma; if that is empty, the user norm folder named by
    ''' UserNormative is used. If that folder is missing, an error box is shown and the combo is
    ''' left unfilled, so ComboThickness then holds only the text GetSettings or the edit branch
    ''' writes.
    ''' </summary>
    Private Sub populateComboCapThickness()
        Dim sUserPath As String = ""
        Dim sComp As String = ""

        sUserPath = Utils.GetLibraryDataFolder(m_cIPROSteelLibCap.IDNorma)

        If sUserPath = "" Then
            Dim sUser As String = Utils.GetNormeFolder() & "Norme\User\" & m_cIPROSteelLibCap.UserNormative & "\"
            If Directory.Exists(sUser) Then
                sUserPath = sUser
            Else
                System.Windows.Forms.MessageBox.Show("Folder " & sUser & " not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        sComp = Utils.GetLibraryCompFolder(0)

        ' The parts are joined without adding separators, so both the data folder and the
        ' component folder must already end with one.
        Dim sFileName As String = sUserPath & sComp & "SteelEndCapThickness.dat"

        If DataUtils.populateComboMisure(sFileName, ComboThickness) Then
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the list with one item per .ics file in the cap library folder, each named by its
    ''' file name without extension. The preview comes from a .jpg of the same name beside the file,
    ''' or else from IZBaseApp.Item for the .ics path. An item whose preview fails is still added,
    ''' just without an image. Returns True when the folder existed and was read, even if it held no
    ''' files, and False otherwise.
    ''' </summary>
    Private Function populateListView(cUltraLV As Infragistics.Win.UltraWinListView.UltraListView) As Boolean
        Dim bRetVal As Boolean = False
        If cUltraLV.Items.Count > 0 Then
            Try
                cUltraLV.Items.Clear()
            Catch ex As Exception

            End Try
        End If
        Try
            Dim sDataPath As String = Utils.GetSteelCapLibFolder()
            If My.Computer.FileSystem.DirectoryExists(sDataPath) Then

                Dim oDir As New System.IO.DirectoryInfo(sDataPath)
                If (Not (oDir) Is Nothing) Then
                    Dim aFiles As IO.FileInfo() = oDir.GetFiles("*.ics")
                    Dim i As Integer

                    Dim sStencilName As String
                    Dim sStencilJpegFile As String
                    For i = 0 To aFiles.Length - 1

                        sStencilName = System.IO.Path.GetFileNameWithoutExtension(aFiles(i).Name)
                        sStencilJpegFile = System.IO.Path.ChangeExtension(aFiles(i).FullName, ".jpg")
                        Dim lviItem = New UltraListViewItem()
                        lviItem.Value = sStencilName
                        If System.IO.File.Exists(sStencilJpegFile) Then
                            ' A copy is kept, so the jpg file is not locked while the image is alive.
                            Using oImg As System.Drawing.Image = System.Drawing.Image.FromFile(sStencilJpegFile)
                                lviItem.Appearance.Image = New System.Drawing.Bitmap(oImg)
                            End Using
                        Else
                            Try
                                Dim v_img As System.Drawing.Image = Nothing
                                Dim ipdispStencil As stdole.IPictureDisp = Me.m_cIPROSteelLibCap.IZBaseApp.Item(aFiles(i).FullName)
                                If Not ipdispStencil Is Nothing Then
                                    v_img = ConvertImage.Convert(ipdispStencil)
                                    lviItem.Appearance.Image = v_img
                                End If
                            Catch ex As Exception

                            End Try
                        End If

                        cUltraLV.Items.Add(lviItem)

                    Next

                    bRetVal = True
                End If
            End If

        Catch ex As Exception

        End Try
        populateListView = bRetVal

    End Function

#Region "Update"
    ''' <summary>
    ''' Decides how much UpdateElement must redo, checking in a fixed order and returning at the
    ''' first difference. It returns 1 for a changed library name; 3 for changed placement,
    ''' thickness, type, parameter or offset; 2 for changed material, naming, BOM or custom data; 0
    ''' when nothing changed. Example: changing thickness from 10 to 12 together with the
    ''' description returns 3, and mode 3 also calls SetBOMData, so the description is still
    ''' applied.
    ''' </summary>
    Private Function GetUpdateMode() As Integer
        If (dropBtnLibElement.Text <> m_cIPROSteelLibCap.LibModelName) Then
            Return 1
        End If
        If (Not m_cIPROSteelLibCap.PlacementType = Me.ComboPlacement.SelectedIndex) Then
            Return 3
        End If
        ' Numbers are compared after the same comma-to-dot Val parse that UpdateElement uses, so a
        ' text of "10,0" matches a stored 10.
        If (Not m_cIPROSteelLibCap.CapThickness = Val(ComboThickness.Text.Replace(",", "."))) Then
            Return 3
        End If
        If (Not m_cIPROSteelLibCap.CapType = Me.ComboType.SelectedIndex) Then
            Return 3
        End If
        If (Not m_cIPROSteelLibCap.OffsetW1 = Val(txtOffsetW1.Text.Replace(",", "."))) Then
            Return 3
        End If
        If (Not m_cIPROSteelLibCap.OffsetW2 = Val(txtOffsetW2.Text.Replace(",", "."))) Then
            Return 3
        End If
        If (Not m_cIPROSteelLibCap.CapChamferRound = Val(txtParam.Text.Replace(",", "."))) Then
            Return 3
        End If
        If (Not m_cIPROSteelLibCap.OffsetL1 = Val(txtOffsetL1.Text.Replace(",", "."))) Then
            Return 3
        End If
        If (Not m_cIPROSteelLibCap.OffsetL2 = Val(txtOffsetL2.Text.Replace(",", "."))) Then
            Return 3
        End If
        If (Me.ComboType.SelectedIndex > 1) Then
            If (Not m_cIPROSteelLibCap.CapChamferRound = Val(txtParam.Text.Replace(",", "."))) Then
                Return 3
            End If
        End If
        If (m_cIPROSteelLibCap.CapMaterial <> Me.ComboMaterial.SelectedItem) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.AddPrefixTOPartNumber = TogglePNPrefix.Checked) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.PartNameMode = Me.ComboPartName.SelectedIndex) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.AddToBOM = ToggleBOM.Checked) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.PartNumberAuto = Me.ComboPNMode.SelectedIndex) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.PartNumber = Me.txtPN.Text) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.Description = Me.txtDescr.Text) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.PrefixPartNumber = txtBOMPrefix.Text) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.PrefixUserName = txtUserNamePrefix.Text) Then
            Return 2
        End If
        If (Not m_cIPROSteelLibCap.AddPrefixTOUserName = Me.ToggleUserNamePrefix.Checked) Then
            Return 2
        End If

        Dim pCustomData() As tCustomData

        pCustomData = m_cIPROSteelLibCap.CustomData

        'controllo che non ci siano variazioni nella grid custom
        If Not pCustomData Is Nothing Then

            Dim i As Integer
            ' A row beyond the stored array counts as a change only when it holds a title or a
            ' value; a row within the array must match both exactly. When the model holds no
            ' custom data at all, the grid is not compared.
            For i = 0 To GridCustom.Rows.Count - 1
                If i >= pCustomData.Length Then
                    If GridCustom.Rows(i).Cells(0).Value <> "" Or GridCustom.Rows(i).Cells(1).Value <> "" Then Return 2
                    Continue For
                End If
                If GridCustom.Rows(i).Cells(0).Value <> pCustomData(i).strTitle _
                    Or GridCustom.Rows(i).Cells(1).Value <> pCustomData(i).strValue Then
                    Return 2
                End If
            Next
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Copies every control value into the model, derives density and texture from the selected
    ''' material, rebuilds CustomData from the grid, then runs the model step for the mode. Mode 1
    ''' places the cap and then sets BOM data and parameters, mode 3 updates parameters before BOM
    ''' data, and mode 2 only sets BOM data. Finally the description, part number and custom rows
    ''' the model now holds are shown again.
    ''' </summary>
    Private Sub UpdateElement(iUpdateMode As Integer)
        If (dropBtnLibElement.Text <> "") Then
            ' An empty drop-down text keeps the model's existing LibModelName.
            m_cIPROSteelLibCap.LibModelName = dropBtnLibElement.Text
        End If
        m_cIPROSteelLibCap.PlacementType = ComboPlacement.SelectedIndex
        m_cIPROSteelLibCap.CapThickness = Val(ComboThickness.Text.Replace(",", "."))
        m_cIPROSteelLibCap.CapType = Me.ComboType.SelectedIndex
        m_cIPROSteelLibCap.CapChamferRound = Val(txtParam.Text.Replace(",", "."))
        m_cIPROSteelLibCap.OffsetW1 = Val(txtOffsetW1.Text.Replace(",", "."))
        m_cIPROSteelLibCap.OffsetW2 = Val(txtOffsetW2.Text.Replace(",", "."))
        m_cIPROSteelLibCap.OffsetL1 = Val(txtOffsetL1.Text.Replace(",", "."))
        m_cIPROSteelLibCap.OffsetL2 = Val(txtOffsetL2.Text.Replace(",", "."))
        m_cIPROSteelLibCap.CapMaterial = Me.ComboMaterial.SelectedItem
        m_cIPROSteelLibCap.AddPrefixTOPartNumber = TogglePNPrefix.Checked
        m_cIPROSteelLibCap.PartNameMode = Me.ComboPartName.SelectedIndex
        m_cIPROSteelLibCap.AddToBOM = ToggleBOM.Checked
        m_cIPROSteelLibCap.PartNumberAuto = Me.ComboPNMode.SelectedIndex
        m_cIPROSteelLibCap.PartNumber = Me.txtPN.Text
        m_cIPROSteelLibCap.Description = Me.txtDescr.Text
        m_cIPROSteelLibCap.PrefixPartNumber = Me.txtBOMPrefix.Text
        m_cIPROSteelLibCap.PrefixUserName = Me.txtUserNamePrefix.Text
        m_cIPROSteelLibCap.AddPrefixTOUserName = Me.ToggleUserNamePrefix.Checked


        '' recupero il percorso delle caratteristiche dei materiali
        Dim sMaterialPath As String = Utils.GetMaterialFolder()
        If Not sMaterialPath.EndsWith("\") Then sMaterialPath = sMaterialPath + "\"
        Dim sFileMat As String = sMaterialPath & m_cIPROSteelLibCap.CapFileMaterial
        Dim sTexture As String = ""
        ' Density is looked up in the same material file that filled ComboMaterial; Texture takes
        ' whatever sTexture holds after the call.
        m_cIPROSteelLibCap.Density = DataUtils.GetMaterialDensity(sFileMat, m_cIPROSteelLibCap.CapMaterial, sTexture)
        m_cIPROSteelLibCap.Texture = sTexture

        Dim pCustomData() As tCustomData
        ' ReDim takes the upper bound, so the array has one slot more than there are rows: 25 rows
        ' give 26 entries, the last one left with empty fields.
        ReDim pCustomData(GridCustom.Rows.Count)

        If Not pCustomData Is Nothing Then
            Dim i As Integer
            For i = 0 To GridCustom.Rows.Count - 1
                pCustomData(i).strTitle = GridCustom.Rows(i).Cells(0).Value
                pCustomData(i).strValue = GridCustom.Rows(i).Cells(1).Value
            Next
        End If
        m_cIPROSteelLibCap.CustomData = pCustomData
        If (iUpdateMode = 1) Then
            m_cIPROSteelLibCap.PlaceCapElement()
            m_cIPROSteelLibCap.SetBOMData()
            m_cIPROSteelLibCap.UpdateParams()
        ElseIf (iUpdateMode = 2) Then
            m_cIPROSteelLibCap.SetBOMData()
        ElseIf (iUpdateMode = 3) Then
            m_cIPROSteelLibCap.UpdateParams()
            m_cIPROSteelLibCap.SetBOMData()
        End If
        ' Read back after the model step, so the dialog shows the description and part number the
        ' model ended with.
        txtDescr.Text = Me.m_cIPROSteelLibCap.Description
        txtPN.Text = Me.m_cIPROSteelLibCap.PartNumber

        ' Refills the grid from GetCustomData by the same rules as Load: entries missing a title
        ' or value are skipped, and rows are added in fives. Rows for skipped entries keep their
        ' earlier content.
        pCustomData = m_cIPROSteelLibCap.GetCustomData()
        If Not pCustomData Is Nothing Then
            Dim i As Integer
            For i = 0 To pCustomData.Length - 1
                If pCustomData(i).strTitle <> "" And pCustomData(i).strValue <> "" Then
                    Do While i >= Me.GridCustom.RowCount - 1
                        Me.GridCustom.Rows.Add(5)
                    Loop
                    GridCustom.Rows(i).Cells(0).Value = pCustomData(i).strTitle
                    GridCustom.Rows(i).Cells(1).Value = pCustomData(i).strValue
                End If
            Next
        End If
    End Sub
#End Region
End Class
