' Shows a dialog where the user picks a railing assembly model from a folder of .ics files,
' previews it in the active CAD document, adjusts length, height, mirroring and per-parameter
' values, and then commits or discards it. All geometry work goes to the IPRORailings object,
' which must be assigned through the write-only properties before the form loads; the form reads
' its state and calls its placement, setter and delete methods. Load takes one of two paths. For a
' new placement it restores the last model and height from the user settings and places a preview.
' In edit mode it shows the existing assembly's length and parameter grid. OK and Apply commit the
' assembly and set a flag that stops the close handler from deleting it, and closing the form
' deletes the preview. Dialog position, list size and style, last height and last model name
' persist between sessions through GetSetting and SaveSetting.
Imports interop
Imports Infragistics.Win.UltraWinListView
Public Class dlgRailingAss
    ''' <summary>
    ''' True only while Load fills the controls, so that ToggleMirror_CheckedChanged ignores the
    ''' Checked value set during loading.
    ''' </summary>
    Private m_bOnInit As Boolean
    ''' <summary>
    ''' Load dereferences this object without a check, so it must be set through the IPRORailings
    ''' property before the form is shown.
    ''' </summary>
    Private m_cIPRORailings As IPRORailings
    ''' <summary>
    ''' False means a new assembly is being placed. True means an existing one is being edited, and
    ''' then neither Cancel nor closing deletes the assembly.
    ''' </summary>
    Private m_bOnEdit As Boolean
    ''' <summary>
    ''' Set by OK and Apply. While it stays False for a new placement, Cancel and FormClosed delete
    ''' the assembly.
    ''' </summary>
    Private m_bApplyPressed As Boolean

    Public Sub New()
        ' Runs before InitializeComponent, so it comes before any control is created.
        Utils.setActiveLanguage()
        InitializeComponent()
    End Sub

    Public WriteOnly Property IPRORailings() As IPRORailings
        Set(ByVal value As IPRORailings)
            m_cIPRORailings = value
        End Set
    End Property

    Public WriteOnly Property OnEdit() As Boolean
        Set(ByVal value As Boolean)
            m_bOnEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Re-centres the dialog on the host frame when its saved top-left corner lies outside the
    ''' frame; only the corner is tested, not the whole dialog. Any failure, such as a missing
    ''' frame, leaves the position unchanged.
    ''' </summary>
    Private Sub SetDialogPosition()
        Try
            Dim cZFrame As ICApiIronCAD.IZFrame
            cZFrame = m_cIPRORailings.IZBaseApp.Frame

            Dim Xf As Integer
            Dim Yf As Integer
            Dim XfM As Integer
            Dim YfM As Integer
            ' The second argument receives the top edge and the fourth the bottom edge, so YfM is
            ' the smaller Y and Yf the larger.
            cZFrame.GetWindowRect(Xf, YfM, XfM, Yf)

            Dim NewX As Integer
            Dim NewY As Integer
            NewX = Me.Left
            NewY = Me.Top

            ' Example: frame from 0 to 1920 and dialog width 400 gives NewX = 960 - 200 = 760. The
            ' Double result is rounded when assigned to the Integer.
            If (NewX < Xf Or NewX > XfM) Then NewX = (Xf + XfM) / 2 - Me.Width / 2
            If (NewY > Yf Or NewY < YfM) Then NewY = (Yf + YfM) / 2 - Me.Height / 2

            Me.Left = NewX
            Me.Top = NewY
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dlgRailingsAss_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception
        End Try

        ' Val then CInt turns the stored string into a pixel position; with no stored value the
        ' designer position is passed back as the default.
        Me.Top = CInt(Val(GetSetting("IronPROXT-Railings", "Dialog", "Top", Me.Top)))
        Me.Left = CInt(Val(GetSetting("IronPROXT-Railings", "Dialog", "Left", Me.Left)))
        SetDialogPosition()

        m_bOnInit = True
        ' The grid columns are set up here, before the edit branch calls
        ' PopulateGridAssRailingParameter.
        initGridParams()
        If m_bOnEdit = False Then
            Try
                ' The last model saved by SaveSettings is reused. When there is none, the first
                ' .ics file in the assembly folder is chosen. If that folder has no .ics file,
                ' indexing element zero throws, the Catch skips the assignment, and the model name
                ' keeps its previous value.
                Dim sRailingAssModelName As String = GetSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile", "")
                If sRailingAssModelName = "" Then
                    Dim sRailingAssFolder As String = Utils.GetStairsAssRailingsFolder()
                    If My.Computer.FileSystem.DirectoryExists(sRailingAssFolder) Then
                        Dim cDir As System.IO.DirectoryInfo
                        cDir = New System.IO.DirectoryInfo(sRailingAssFolder)
                        If cDir IsNot Nothing Then
                            Dim cFile() As System.IO.FileInfo
                            cFile = cDir.GetFiles("*.ics")
                            sRailingAssModelName = System.IO.Path.GetFileNameWithoutExtension(cFile(0).Name)
                        End If
                    End If
                End If

                If sRailingAssModelName <> "" Then m_cIPRORailings.RailingAssModelName = sRailingAssModelName
            Catch ex As Exception

            End Try

            ' With no stored value Val returns the default 800. A stored 0 or unparsable text
            ' gives 0, which is replaced by 800 mm, converted to the document's page units when
            ' the length unit is not millimetres.
            Dim dblHeight As Double = Val(GetSetting("IronPROXT-Railings", "Dialog", "Height", 800))
            If dblHeight = 0 Then
                If (m_cIPRORailings.LengthUnit = ICApiIronCAD.eZLengthUnit.Z_MILLERMETER) Then
                    dblHeight = 800
                Else
                    Dim dblHeightValue As Double = 800
                    Dim zActiveDoc As ICApiIronCAD.IZSceneDoc = m_cIPRORailings.IZBaseApp.ActiveDoc
                    Dim cUnits As New IPROUnits(zActiveDoc)
                    dblHeight = cUnits.ConvertUnits(Nothing, dblHeightValue, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                End If
            End If
            m_cIPRORailings.SetHeight(dblHeight)
        Else
            ' In edit mode the existing assembly's length is shown and its parameters are loaded
            ' into the grid; the height setting is neither read nor applied.
            txtLength.Text = FormatNumber(m_cIPRORailings.GetLength, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            m_cIPRORailings.PopulateGridAssRailingParameter()
        End If

        Dim fDpiX As Single, fDpiY As Single
        HighDpiHelper.GetCurrentDpiScale(Me, fDpiX, fDpiY)

        populateListView(UltraListViewRailingAss, -1)
        ' The width, height and view style come from the values saved by
        ' PopupContainerRailingAss_AfterDropDownResize and the view toolbar buttons. Style 1 is
        ' the one tsRailingAssListTiles_Click sets.
        UltraListViewRailingAss.Width = CInt(Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_W", UltraListViewRailingAss.Width)))
        UltraListViewRailingAss.Height = CInt(Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_H", UltraListViewRailingAss.Height)))
        UltraListViewRailingAss.View = CType(CInt(Val(GetSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", 1))), UltraListViewStyle)
        ' Thumbnail sizes scale with screen DPI; at a factor of 1.5 the image becomes 195 by 128
        ' pixels after rounding. The item size leaves 5 pixels around each image, and spacing is
        ' zero.
        UltraListViewRailingAss.ViewSettingsIcons.ImageSize = New Size(130 * fDpiX, 85 * fDpiY)
        UltraListViewRailingAss.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewRailingAss.ViewSettingsIcons.ItemSize = New Size(135 * fDpiX, 90 * fDpiY)

        dropBtnRailingAss.Text = m_cIPRORailings.RailingAssModelName
        txtHeight.Text = FormatNumber(m_cIPRORailings.GetHeight, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
        ToggleMirror.Checked = m_cIPRORailings.MirroredPlacement

        If m_bOnEdit = False Then
            txtLength.Text = FormatNumber(m_cIPRORailings.GetLength, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)

            If m_cIPRORailings.RailingAssModelName <> "" Then
                ' Places a preview (argument False). If nothing is created, OK and Apply stay
                ' disabled and the status bar shows the import error with the model name put in
                ' place of "%s", until a list selection enables them again.
                m_cIPRORailings.PlaceRailingAss(False)
                If m_cIPRORailings.RailingElementAss Is Nothing Then
                    btnOk.Enabled = False
                    btnApply.Enabled = False
                    Dim sError As String = My.Resources.ERROR_IMPORTING
                    sError = sError.Replace("%s", m_cIPRORailings.RailingAssModelName)
                    StatusLabel.Text = sError
                End If
            End If

            'jack activation 
            Try
                ' The host frame gets focus first so that the posted key-down reaches it;
                ' btnTriBall_Click repeats the same sequence.
                Dim lG3DW As Integer = m_cIPRORailings.IZBaseApp.Frame.HWND
                apiSetFocus(lG3DW)
                apiPostMessage(lG3DW, WM_KEYDOWN, 121, Nothing) ' F10 key
            Catch ex As Exception
            End Try
        End If
        ' Cleared only here, so later user changes to the mirror toggle reach the railings object.
        m_bOnInit = False
    End Sub

    ''' <summary>
    ''' Saves the position first, so it persists even if the cleanup below throws.
    ''' </summary>
    Private Sub dlgLandings_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        SaveSetting("IronPROXT-Railings", "Dialog", "Top", Me.Top)
        SaveSetting("IronPROXT-Railings", "Dialog", "Left", Me.Left)

        Try
            If m_bOnEdit = False Then
                ' A new assembly is deleted unless OK or Apply committed it; btnOk_Click sets the
                ' flag before calling Close for this reason.
                If m_bApplyPressed = False Then m_cIPRORailings.DeleteRailingsAssElement()
            End If
            m_cIPRORailings.DeletePreviewElement()
        Catch ex As Exception
        End Try

        ' Resets the interactor and hands focus back to the host window once the dialog is gone.
        Utils.ResetInteractor(m_cIPRORailings.Page)
        Try
            Dim lG3D As Integer = m_cIPRORailings.IZBaseApp.Frame.HWND
            apiSetFocus(lG3D)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Each time the dialog is activated, the railing element is reselected in the document and its
    ''' matrix is refreshed.
    ''' </summary>
    Private Sub dlgLandings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            verifySelection()
            m_cIPRORailings.UpdateMatrix()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Makes the railing element the only selection when nothing is selected or a different element
    ''' is first in the selection. The selection array is late-bound, so only its length and first
    ''' entry are read. Errors inside show a message box; the outer Try swallows anything else.
    ''' </summary>
    Private Sub verifySelection()
        Try
            If m_cIPRORailings.RailingElementAss Is Nothing Then Exit Sub
            Try
                Dim zActiveDoc As ICApiIronCAD.IZSceneDoc = Me.m_cIPRORailings.IZBaseApp.ActiveDoc
                Dim zSelMng As ICApiIronCAD.IZSelectionMgr = zActiveDoc.SelectionMgr
                Dim iCurrentSelectedElement As ICApiIronCAD.IZElement = Nothing

                Dim iZE As Object = zSelMng.GetSelectedElements()
                If (iZE IsNot Nothing) Then
                    If (iZE.length > 0) Then iCurrentSelectedElement = iZE(0)
                End If

                If iCurrentSelectedElement Is Nothing Then
                    zSelMng.RemoveAllFromSelection()
                    zSelMng.AddElementToSelection(m_cIPRORailings.RailingElementAss, True)
                    zActiveDoc.Update()
                Else
                    ' Elements are compared by Id, so the selection is left alone when the railing
                    ' is already first.
                    If iCurrentSelectedElement.Id <> m_cIPRORailings.RailingElementAss.Id Then
                        zSelMng.RemoveAllFromSelection()
                        zSelMng.AddElementToSelection(m_cIPRORailings.RailingElementAss, True)
                        zActiveDoc.Update()
                    End If
                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.Message)
            End Try
        Catch ex As Exception
        End Try
    End Sub



    Private Sub ToggleMirror_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleMirror.CheckedChanged
        ' Skips the change made by Load when it copies MirroredPlacement into the toggle.
        If m_bOnInit Then Exit Sub
        m_cIPRORailings.MirrorAssemblyRailing(ToggleMirror.Checked)
    End Sub
    Private Sub txtLength_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtLength.KeyPress
        ' Tab or Enter moves focus to the height box, which raises Validating on the length box;
        ' the height box does the reverse, so the two fields form a loop.
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtHeight.Focus()
            txtHeight.SelectionLength = 0
        End If
    End Sub
    Private Sub txtLength_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLength.Validating
        ' Val reads only "." as a decimal point, so "1,5" becomes "1.5" and gives 1.5. Text with
        ' no leading number gives 0, which is still sent to SetLength. Negative values are ignored
        ' and the typed text stays.
        Dim dlength As Double = Val(txtLength.Text.Replace(",", "."))
        If dlength >= 0 Then
            If m_cIPRORailings.SetLength(dlength) = False Then
                ' A rejected length cancels validation, so focus stays in the box until an
                ' accepted value is entered.
                e.Cancel = True
            Else
                txtLength.Text = FormatNumber(m_cIPRORailings.GetLength, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            End If
        End If
    End Sub
    Private Sub txtHeight_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtHeight.KeyPress
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtLength.Focus()
            txtLength.SelectionLength = 0
        End If
    End Sub
    Private Sub txtHeight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHeight.Validating

        Dim dHeight As Double = Val(txtHeight.Text.Replace(",", "."))
        ' Both outcomes reformat the box from GetHeight, so a rejected height shows the stored
        ' value again without holding focus, unlike the length box.
        If dHeight >= 0 Then
            If m_cIPRORailings.SetHeight(dHeight) = False Then
                txtHeight.Text = FormatNumber(m_cIPRORailings.GetHeight, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            Else
                txtHeight.Text = FormatNumber(m_cIPRORailings.GetHeight, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            End If
        End If
    End Sub


    Private Sub btnTriBall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTriBall.Click
        'jack activation 
        Dim lG3DW As Integer = m_cIPRORailings.IZBaseApp.Frame.HWND
        apiSetFocus(lG3DW)
        apiPostMessage(lG3DW, WM_KEYDOWN, 121, Nothing) ' F10 key
    End Sub


    ''' <summary>
    ''' Order matters: settings are saved, the assembly is placed for good, and the flag is set
    ''' before Close so that FormClosed does not delete what was just placed.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        SaveSettings()
        ConfirmPlacement()
        m_bApplyPressed = True
        m_cIPRORailings.DeletePreviewElement()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Commits like OK but leaves the dialog open; a later Cancel then deletes only the preview.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        dropBtnRailingAss.CloseUp()
        SaveSettings()
        ConfirmPlacement()
        m_bApplyPressed = True
    End Sub

    ''' <summary>
    ''' For a new placement that was never applied, the whole assembly is removed; Close then runs
    ''' FormClosed, which also tries its own deletions. In edit mode Cancel deletes nothing here.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If m_bOnEdit = False Then
            If m_bApplyPressed = False Then
                m_cIPRORailings.DeleteRailingsAssembly()
            Else
                m_cIPRORailings.DeletePreviewElement()
            End If
        End If
        Me.Close()
    End Sub
    Private Sub dlgLibSetting_Click(sender As System.Object, e As System.EventArgs) Handles dlgLibSetting.Click
        Dim dlg As New dlgSteelStairsDir
        Dim res As DialogResult

        res = dlg.ShowDialog

        ' After the library folder is changed, the list is rebuilt and the first .ics file in the
        ' assembly folder becomes the model, or the name stays empty when there is none. No
        ' preview is placed here.
        If res = Windows.Forms.DialogResult.OK Then
            'populate listview
            populateListView(UltraListViewRailingAss, -1)
            'clear libraryname
            m_cIPRORailings.RailingAssModelName = ""

            Dim sRailingAssFolder As String = Utils.GetStairsAssRailingsFolder()
            If My.Computer.FileSystem.DirectoryExists(sRailingAssFolder) Then
                Dim cDir As System.IO.DirectoryInfo
                cDir = New System.IO.DirectoryInfo(sRailingAssFolder)
                If cDir IsNot Nothing Then
                    Dim cFile() As System.IO.FileInfo
                    cFile = cDir.GetFiles("*.ics")
                    If cFile.Length > 0 Then
                        m_cIPRORailings.RailingAssModelName = System.IO.Path.GetFileNameWithoutExtension(cFile(0).Name)
                    End If
                End If
            End If
            dropBtnRailingAss.Text = m_cIPRORailings.RailingAssModelName
        End If
    End Sub


    ''' <summary>
    ''' Passes True only here; Load and list selection pass False for a preview.
    ''' </summary>
    Private Sub ConfirmPlacement()
        m_cIPRORailings.PlaceRailingAss(True)
    End Sub

    Private Sub tsRailingAssListDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsRailingAssListDetails.Click
        ' Saves the style index under the same key that Load reads, so the next session opens in
        ' this view.
        UltraListViewRailingAss.View = CType(0, UltraListViewStyle)
        UltraListViewRailingAss.ViewSettingsDetails.AutoFitColumns = CType(2, Infragistics.Win.UltraWinListView.AutoFitColumns)
        UltraListViewRailingAss.ViewSettingsDetails.ColumnAutoSizeMode = CType(8, Infragistics.Win.UltraWinListView.ColumnAutoSizeMode)
        UltraListViewRailingAss.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", UltraListViewRailingAss.View)
    End Sub
    Private Sub tsRailingAssListIcons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsRailingAssListIcons.Click
        UltraListViewRailingAss.View = CType(3, UltraListViewStyle)
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", UltraListViewRailingAss.View)
    End Sub
    Private Sub tsRailingAssListTiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsRailingAssListTiles.Click
        UltraListViewRailingAss.View = CType(1, UltraListViewStyle)
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", UltraListViewRailingAss.View)
    End Sub
    Private Sub dropBtnRailingAss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dropBtnRailingAss.Click
        dropBtnRailingAss.DropDown()
        UltraListViewRailingAss.Focus()
    End Sub
    ''' <summary>
    ''' A selection places a preview of the chosen model at once. IsUpdating skips events raised
    ''' while the list is being changed. A selection change that leaves nothing selected makes
    ''' SelectedItems(0) throw, and the Catch ignores it.
    ''' </summary>
    Private Sub UltraListViewRailingAss_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles UltraListViewRailingAss.ItemSelectionChanged
        Try
            If UltraListViewRailingAss.IsUpdating Then Exit Sub
            Dim oListViewItem As Infragistics.Win.UltraWinListView.UltraListViewItem = e.SelectedItems(0)
            dropBtnRailingAss.Text = oListViewItem.Text
            m_cIPRORailings.RailingAssModelName = oListViewItem.Text
            ' Re-enables OK and Apply, which Load may have disabled after an import error.
            btnOk.Enabled = True
            btnApply.Enabled = True
            ' Lets pending UI messages run before the placement call and starts the timer that
            ' closes the drop-down afterwards.
            System.Windows.Forms.Application.DoEvents()
            TimerCloseUp.Enabled = True
            m_cIPRORailings.PlaceRailingAss(False)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub PopupContainerRailingAss_AfterDropDownResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupContainerRailingAss.AfterDropDownResize
        ' Writes the list size only when it differs from the stored value; a missing value reads
        ' as 0, so the first resize always stores it.
        Dim iWidth As Integer = CInt(Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_W", 0)))
        Dim iHeght As Integer = CInt(Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_H", 0)))
        If iWidth <> UltraListViewRailingAss.Width Then SaveSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_W", UltraListViewRailingAss.Width)
        If iHeght <> UltraListViewRailingAss.Height Then SaveSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_H", UltraListViewRailingAss.Height)
    End Sub
    Private Sub SaveSettings()
        ' The height is written with invariant culture, so "1,25" is stored as "1.25" and Val can
        ' read it back in Load.
        SaveSetting("IronPROXT-Railings", "Dialog", "Height", Val(txtHeight.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile", dropBtnRailingAss.Text)
    End Sub
    ''' <summary>
    ''' Fills the list with one item per .ics file in the folder chosen by iLib (-1 is the assembly
    ''' folder), using the file name without extension as text and value. It returns True once the
    ''' folder exists and has been read, even with zero files. An unknown iLib, a missing folder or
    ''' an error leaves the list empty and returns False.
    ''' </summary>
    Private Function populateListView(ByVal cUltraLV As UltraListView, ByVal iLib As Integer) As Boolean
        Dim bICSFilesExist As Boolean = False

        If cUltraLV.Items.Count > 0 Then
            Try
                cUltraLV.Items.Clear()
            Catch ex As Exception
            End Try
        End If

        Dim sLibraryDir As String = ""
        Select Case iLib
            Case -1
                sLibraryDir = Utils.GetStairsAssRailingsFolder()
            Case 0
                sLibraryDir = Utils.GetStairsRailingsFolder()
            Case 1
                sLibraryDir = Utils.GetStairsHandrailFolder()
            Case 2
                sLibraryDir = Utils.GetStairsInterRailFolder()
            Case 3
                sLibraryDir = Utils.GetStairsKickStripFolder()
        End Select
        If sLibraryDir = "" Then
        Else
            Try
                If My.Computer.FileSystem.DirectoryExists(sLibraryDir) Then
                    Dim cDir As System.IO.DirectoryInfo
                    cDir = New System.IO.DirectoryInfo(sLibraryDir)
                    If cDir IsNot Nothing Then

                        Dim cFile() As System.IO.FileInfo
                        cFile = cDir.GetFiles("*.ics")
                        For i As Integer = 0 To cFile.Length - 1
                            Dim sFile As String = System.IO.Path.GetFileNameWithoutExtension(cFile(i).Name)
                            Dim sImageFilename As String = System.IO.Path.ChangeExtension(cFile(i).FullName, ".jpg")

                            Dim oItem As New Infragistics.Win.UltraWinListView.UltraListViewItem(sFile)
                            oItem.Value = sFile
                            ' A .jpg with the same name beside the .ics is used as the thumbnail.
                            ' The image is copied so that the file is not kept open.
                            If IO.File.Exists(sImageFilename) = True Then
                                Using oFileImage As System.Drawing.Image = System.Drawing.Image.FromFile(sImageFilename)
                                    oItem.Appearance.Image = New System.Drawing.Bitmap(oFileImage)
                                End Using
                            Else
                                Try
                                    Dim oImage As System.Drawing.Image = Nothing
                                    Dim cPicture As stdole.IPictureDisp

                                    ' When there is no .jpg, the picture returned for the file
                                    ' path by the host application is converted to an image. If it
                                    ' is null or an error occurs, the item shows no image.
                                    cPicture = m_cIPRORailings.IZBaseApp(cFile(i).FullName)
                                    If cPicture IsNot Nothing Then
                                        oImage = ConvertImage.Convert(cPicture)
                                        oItem.Appearance.Image = oImage
                                    End If
                                Catch ex As Exception
                                End Try
                            End If

                            cUltraLV.Items.Add(oItem)
                        Next i
                        bICSFilesExist = True
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        Return bICSFilesExist
    End Function

    ''' <summary>
    ''' Column 0 shows parameter names and is read-only, and column 1 holds the values. EditOnEnter
    ''' with cell selection lets a value cell start editing as soon as it becomes current.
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

            .ShowRowErrors = True
            .ShowCellErrors = True

            .Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ' Column 2 is hidden, zero width and read-only. Column 1 is the only editable column.
            ' Mono refuses a width under MinimumWidth, which .NET clamps to it.
            Try
                .Columns(2).Width = 0
            Catch ex As Exception
            End Try

            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

            .SelectionMode = DataGridViewSelectionMode.CellSelect

            .Columns(0).Name = My.Resources.SN_PARAMETER
            .Columns(1).Name = My.Resources.SN_VALUE

            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = False
            .Columns(2).ReadOnly = True
            .Columns(2).Visible = False

            .ClearSelection()
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' A click on a name cell moves to that row's value cell, which starts editing. Header clicks
    ''' have RowIndex -1 and throw, and the Catch ignores them.
    ''' </summary>
    Private Sub GridParams_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridParams.CellClick
        Try
            If e.ColumnIndex = 0 Then GridParams.CurrentCell = GridParams.Rows(e.RowIndex).Cells(1)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GridParams_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles GridParams.CellValidating
    End Sub

    ''' <summary>
    ''' Accepts digits, "." and "," in any mix. "12,5" and "1.2.3" pass, "-3" fails, and an empty
    ''' string passes; Val later reads only the leading number.
    ''' </summary>
    Private Function IsNumericString(ByVal s As String) As Boolean
        For i As Integer = 0 To s.Length - 1
            If s(i) <> "."c And s(i) <> ","c Then
                If Char.IsNumber(s(i)) = False Then
                    Return False
                End If
            End If
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Rows keep their last accepted value in Tag. An edit is sent only when the normalised text
    ''' differs from it. Example: Tag "2" and input "2,5" give "2.5", and
    ''' SetRailingAssemblyParameter is called with 2.5; on success Tag becomes 2.5. Only column 1 is
    ''' handled; failures such as an empty cell are swallowed.
    ''' </summary>
    Private Sub GridParams_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridParams.CellEndEdit

        Debug.Print(e.RowIndex & " " & e.ColumnIndex)
        Try
            If e.ColumnIndex <> 1 Then Exit Sub

            Dim sPrmName As String = GridParams.Rows(e.RowIndex).Cells(0).Value
            Dim sOldPrmValue As String = GridParams.Rows(e.RowIndex).Tag.ToString
            Dim sPrmValue As String = GridParams.Rows(e.RowIndex).Cells(1).Value.ToString.Replace(",", ".")
            ' Non-numeric input puts the previous value back without calling the railings object.
            If IsNumericString(sPrmValue) = False Then
                GridParams.Rows(e.RowIndex).Cells(1).Value = sOldPrmValue
                Exit Sub
            End If
            If sOldPrmValue <> sPrmValue Then
                ' If the value is rejected, the cell is restored to the previous value in Tag.
                If m_cIPRORailings.SetRailingAssemblyParameter(sPrmName, Val(sPrmValue)) Then
                    GridParams.Rows(e.RowIndex).Tag = Val(sPrmValue)
                Else
                    GridParams.Rows(e.RowIndex).Cells(1).Value = sOldPrmValue
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub GridParams_CellErrorTextNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellErrorTextNeededEventArgs) Handles GridParams.CellErrorTextNeeded
        Debug.Print(e.RowIndex & " " & e.ColumnIndex)
    End Sub

    Private Sub GridParams_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles GridParams.DataError
        Debug.Print(e.RowIndex & " " & e.ColumnIndex)
        ' Leaving Cancel False lets the grid go on after a data error without raising an
        ' exception.
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Fires once after a list selection: it closes the drop-down and disables itself until the
    ''' next selection enables it again.
    ''' </summary>
    Private Sub TimerCloseUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCloseUp.Tick
        dropBtnRailingAss.CloseUp()
        TimerCloseUp.Enabled = False
    End Sub

#Region "activate interactor"
    ''' <summary>
    ''' Window handles are passed as 32-bit integers, the same as the Frame.HWND value read above.
    ''' </summary>
    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Int32) As Int32
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As String) As Int32
    Const WM_KEYDOWN As Integer = &H100
    Const WM_KEYUP As Integer = &H101
#End Region

End Class
