' Drives the railings dialog: on load it sizes the window and its four-plus-one model pickers from
' saved settings and fills them. In a new placement (m_bOnEdit False) it seeds m_cIPRORailings
' from saved settings. In an edit it keeps the object's own values and only syncs the placement
' combo. It then copies the object's values into the text boxes and toggles. On activation it
' keeps the preview part selected in the active document, and on close it saves the window
' position and removes preview geometry.
Imports interop.ICApiIronCAD
Imports System.IO
Imports Infragistics.Win

Partial Public Class dlgRailings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load order matters: the railing object must be filled before the list views and text boxes
    ''' read from it, and m_bOnInit brackets the whole span in which controls are set
    ''' programmatically.
    ''' </summary>
    Private Sub dlgRailings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' DPI adjustment of control images is best-effort; any failure is swallowed so the dialog
        ' still opens.
        Try
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception
        End Try

        ' GetSetting falls back to the current position when no value is stored, and Val turns the
        ' stored string back into a number.
        Me.Top = Val(GetSetting("IronPROXT-Railings", "Dialog", "Top", Me.Top))
        Me.Left = Val(GetSetting("IronPROXT-Railings", "Dialog", "Left", Me.Left))

        SetDialogPosition()

        ' Raised here and lowered only at the end of Load, so it stays True while every control
        ' below is assigned.
        m_bOnInit = True

        '########################################################################
        ' initializes grid parameters
        '########################################################################
        initGridParams()

        '########################################################################
        ' restores variables
        '########################################################################
        If Not m_bOnEdit Then

            ' reset dropdown
            ComboPlacement.SelectedIndex = 0

            ' A new placement always starts vertical, matching the combo reset to index 0 just
            ' above.
            m_cIPRORailings.VerticalPlacement = True

            ' Reused by all five model lookups below; each lookup overwrites it before use.
            Dim sModelName As String
            Dim dHeight As Double

            '########################################################################
            ' get latest object type file
            '########################################################################
            Try

                ' An empty stored name falls back to the first *.ics file in the category folder,
                ' taken without its extension. If that folder has no such files, files(0) throws,
                ' the Catch swallows it, and the model name on the railing object stays as it was.
                sModelName = GetSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile", "")
                If sModelName = "" Then
                    Dim sPath = GetStairsAssRailingsFolder()
                    If My.Computer.FileSystem.DirectoryExists(sPath) Then
                        Dim dir As New DirectoryInfo(sPath)
                        If dir IsNot Nothing Then
                            Dim files As FileInfo() = dir.GetFiles("*.ics")
                            sModelName = IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If

                End If
                ' Assigned only when a name was found, so a missing setting and a missing folder
                ' leave the object's existing value untouched.
                If sModelName <> "" Then m_cIPRORailings.RailingAssModelName = sModelName
            Catch ex As Exception
            End Try

            ' Same lookup pattern as the railing assembly above, applied to the single railing
            ' element and its own folder and setting key.
            Try

                sModelName = GetSetting("IronPROXT-Railings", "Dialog", "SelectedRailingFile", "")
                If sModelName = "" Then
                    Dim sPath = GetStairsRailingsFolder()
                    If My.Computer.FileSystem.DirectoryExists(sPath) Then
                        Dim dir As New DirectoryInfo(sPath)
                        If dir IsNot Nothing Then
                            Dim files As FileInfo() = dir.GetFiles("*.ics")
                            sModelName = IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If

                End If
                If sModelName <> "" Then m_cIPRORailings.RailingModelName = sModelName

            Catch ex As Exception
            End Try

            Try

                ' Handrail model, same saved-name-then-first-file fallback.
                sModelName = GetSetting("IronPROXT-Railings", "Dialog", "SelectedHandrailFile", "")
                If sModelName = "" Then
                    Dim sPath = GetStairsHandrailFolder()
                    If My.Computer.FileSystem.DirectoryExists(sPath) Then
                        Dim dir As New DirectoryInfo(sPath)
                        If dir IsNot Nothing Then
                            Dim files As FileInfo() = dir.GetFiles("*.ics")
                            sModelName = IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If

                End If
                If sModelName <> "" Then m_cIPRORailings.HandrailModelName = sModelName

            Catch ex As Exception
            End Try

            Try

                ' Intermediate rail model, same fallback scheme.
                sModelName = GetSetting("IronPROXT-Railings", "Dialog", "SelectedIntermediateRailFile", "")
                If sModelName = "" Then
                    Dim sPath = GetStairsInterRailFolder()
                    If My.Computer.FileSystem.DirectoryExists(sPath) Then
                        Dim dir As New DirectoryInfo(sPath)
                        If dir IsNot Nothing Then
                            Dim files As FileInfo() = dir.GetFiles("*.ics")
                            sModelName = IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If

                End If
                If sModelName <> "" Then m_cIPRORailings.IntermediateRailModelName = sModelName

            Catch ex As Exception
            End Try

            Try

                ' Kick strip model, same fallback scheme.
                sModelName = GetSetting("IronPROXT-Railings", "Dialog", "SelectedKickStripFile", "")
                If sModelName = "" Then
                    Dim sPath = GetStairsKickStripFolder()
                    If My.Computer.FileSystem.DirectoryExists(sPath) Then
                        Dim dir As New DirectoryInfo(sPath)
                        If dir IsNot Nothing Then
                            Dim files As FileInfo() = dir.GetFiles("*.ics")
                            sModelName = IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If

                End If
                If sModelName <> "" Then m_cIPRORailings.KickStripModelName = sModelName

            Catch ex As Exception
            End Try

            '########################################################################
            ' restores variables
            '########################################################################
            dHeight = Val(GetSetting("IronPROXT-Railings", "Dialog", "Height", 800))
            ' A stored value that Val cannot read, or an explicit 0, gives 0 here. The height then
            ' defaults to 800: used directly in millimetre documents, otherwise converted from
            ' millimetres to the document's page units through IPROUnits.
            If dHeight = 0 Then
                If m_cIPRORailings.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
                    dHeight = 800
                Else
                    Dim dHeightInch As Double = 800
                    Dim doc As IZSceneDoc = m_cIPRORailings.IZBaseApp.ActiveDoc
                    Dim iporunit As New IPROUnits(doc)
                    dHeight = iporunit.ConvertUnits(Nothing, dHeightInch, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)

                End If
            End If

            ' Height goes through SetHeight rather than a property, and is read back with
            ' GetHeight when the text box is filled.
            m_cIPRORailings.SetHeight(dHeight)

            ' Offsets and extensions default to 0, and the railing count and intermediate count
            ' default to 3, when nothing is stored.
            m_cIPRORailings.StartOffset = Val(GetSetting("IronPROXT-Railings", "Dialog", "StartOffset", 0))
            m_cIPRORailings.EndOffset = Val(GetSetting("IronPROXT-Railings", "Dialog", "EndOffset", 0))

            m_cIPRORailings.RailingsNumber = Val(GetSetting("IronPROXT-Railings", "Dialog", "RailingsNumber", 3))

            m_cIPRORailings.StartHandrailExtension = Val(GetSetting("IronPROXT-Railings", "Dialog", "StartHandrailExtension", 0))
            m_cIPRORailings.EndHandrailExtension = Val(GetSetting("IronPROXT-Railings", "Dialog", "EndStartHandrailExtension", 0))

            ' Flags are stored as numbers: any nonzero stored value, e.g. "1", gives True, and "0"
            ' or unreadable text gives False. The handrail defaults on, and the other two default
            ' off.
            m_cIPRORailings.PlaceHandrail = (Val(GetSetting("IronPROXT-Railings", "Dialog", "PlaceHandrail", 1)) <> 0)
            m_cIPRORailings.PlaceIntermediateRail = (Val(GetSetting("IronPROXT-Railings", "Dialog", "PlaceIntermediateRail", 0)) <> 0)
            m_cIPRORailings.PlaceKickStrip = (Val(GetSetting("IronPROXT-Railings", "Dialog", "PlaceKickStrip", 0)) <> 0)

            m_cIPRORailings.IntermediateStartOffset = Val(GetSetting("IronPROXT-Railings", "Dialog", "IntermediateStartOffset", 0))
            m_cIPRORailings.IntermediateDistance = Val(GetSetting("IronPROXT-Railings", "Dialog", "IntermediateDistance", 0))
            m_cIPRORailings.IntermediateNumber = Val(GetSetting("IronPROXT-Railings", "Dialog", "IntermediateNumber", 3))

            '########################################################################
            ' if editing
            '########################################################################
        Else
            ' When editing, the combo mirrors the stored orientation: index 0 for vertical and 1
            ' otherwise.
            If m_cIPRORailings.VerticalPlacement Then
                ComboPlacement.SelectedIndex = 0
            Else
                ComboPlacement.SelectedIndex = 1
            End If
        End If

        ' The placement choice is only offered when the railing lies on an oblique placement;
        ' otherwise the combo and its label are hidden.
        If m_cIPRORailings.PlacementOnOblique Then
            ComboPlacement.Visible = True
            lblPlacement.Visible = True
        Else
            ComboPlacement.Visible = False
            lblPlacement.Visible = False
        End If

        ' get dpi and apply scale factor for drawing images to viewsettings
        Dim hScale, vScale As Single
        ' hScale and vScale are ByRef outputs used to scale the icon sizes below. At 150% both are
        ' 1.5, so a 130x85 image becomes about 195x128.
        HighDpiHelper.GetCurrentDpiScale(Me, hScale, vScale)

        ' Each list view restores its saved width, height and view style, with the designer values
        ' as defaults. Its icon item is 5 pixels larger than the image in each direction, with
        ' zero spacing between items.
        UltraListViewRailingAss.Width = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_W", UltraListViewRailingAss.Width))
        UltraListViewRailingAss.Height = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_H", UltraListViewRailingAss.Height))
        ' The view is stored as the numeric enum value written by the toolbar handlers, and
        ' defaults to 1.
        UltraListViewRailingAss.View = Val(GetSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", 1))
        UltraListViewRailingAss.ViewSettingsIcons.ImageSize = New Size(130 * hScale, 85 * vScale)
        UltraListViewRailingAss.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewRailingAss.ViewSettingsIcons.ItemSize = New Size(135 * hScale, 90 * vScale)
        ' ...and populates it
        populateListView(UltraListViewRailingAss, -1)

        ' The drop-down button caption shows the model name chosen above, or the edited object's
        ' own name.
        dropBtnRailingAss.Text = m_cIPRORailings.RailingAssModelName

        UltraListViewRailing.Width = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailings_W", UltraListViewRailing.Width))
        UltraListViewRailing.Height = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailings_H", UltraListViewRailing.Height))
        UltraListViewRailing.View = Val(GetSetting("IronPROXT-Railings", "Dialog", "ViewRailings", 1))
        UltraListViewRailing.ViewSettingsIcons.ImageSize = New Size(130 * hScale, 85 * vScale)
        UltraListViewRailing.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewRailing.ViewSettingsIcons.ItemSize = New Size(135 * hScale, 90 * vScale)
        populateListView(UltraListViewRailing, 0)

        dropBtnRailingElement.Text = m_cIPRORailings.RailingModelName


        UltraListViewHandrail.Width = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewHandrail_W", UltraListViewHandrail.Width))
        UltraListViewHandrail.Height = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewHandrail_H", UltraListViewHandrail.Height))
        UltraListViewHandrail.View = Val(GetSetting("IronPROXT-Railings", "Dialog", "ViewHandrail", 1))
        UltraListViewHandrail.ViewSettingsIcons.ImageSize = New Size(130 * hScale, 85 * vScale)
        UltraListViewHandrail.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewHandrail.ViewSettingsIcons.ItemSize = New Size(135 * hScale, 90 * vScale)
        populateListView(UltraListViewHandrail, 1)

        dropBtnHandRailElement.Text = m_cIPRORailings.HandrailModelName


        UltraListViewIntermediateRail.Width = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewIntermediateRail_W", UltraListViewIntermediateRail.Width))
        UltraListViewIntermediateRail.Height = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewIntermediateRail_H", UltraListViewIntermediateRail.Height))
        UltraListViewIntermediateRail.View = Val(GetSetting("IronPROXT-Railings", "Dialog", "ViewIntermediateRail", 1))
        UltraListViewIntermediateRail.ViewSettingsIcons.ImageSize = New Size(130 * hScale, 85 * vScale)
        UltraListViewIntermediateRail.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewIntermediateRail.ViewSettingsIcons.ItemSize = New Size(135 * hScale, 90 * vScale)
        populateListView(UltraListViewIntermediateRail, 2)

        dropBtnIntermediateRailElement.Text = m_cIPRORailings.IntermediateRailModelName

        UltraListViewKickStrip.Width = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewKickStrip_W", UltraListViewKickStrip.Width))
        UltraListViewKickStrip.Height = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewKickStrip_H", UltraListViewKickStrip.Height))
        UltraListViewKickStrip.View = Val(GetSetting("IronPROXT-Railings", "Dialog", "ViewKickStrip", 1))
        UltraListViewKickStrip.ViewSettingsIcons.ImageSize = New Size(130 * hScale, 85 * vScale)
        UltraListViewKickStrip.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewKickStrip.ViewSettingsIcons.ItemSize = New Size(135 * hScale, 90 * vScale)
        populateListView(UltraListViewKickStrip, 3)

        dropBtnKickStripElement.Text = m_cIPRORailings.KickStripModelName


        ' Numbers are shown with the object's precision: leading zero on, no parentheses for
        ' negatives, and no digit grouping.
        txtHeight.Text = FormatNumber(m_cIPRORailings.GetHeight(), m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
        txtStart.Text = FormatNumber(m_cIPRORailings.StartOffset, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
        txtEnd.Text = FormatNumber(m_cIPRORailings.EndOffset, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
        ' The count goes to an up-down control, not through FormatNumber, because it is a plain
        ' integer.
        UDNumber.Value = m_cIPRORailings.RailingsNumber

        txtIntRailOffset.Text = FormatNumber(m_cIPRORailings.IntermediateStartOffset, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)

        txtStartExtension.Text = FormatNumber(m_cIPRORailings.StartHandrailExtension, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
        txtEndExtension.Text = FormatNumber(m_cIPRORailings.EndHandrailExtension, m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)

        ToggleKickStrip.Checked = m_cIPRORailings.PlaceKickStrip
        ToggleIntermediateRail.Checked = m_cIPRORailings.PlaceIntermediateRail
        ToggleHandrail.Checked = m_cIPRORailings.PlaceHandrail

        ' Mirroring is not restored from settings above, so this shows whatever the railing object
        ' already holds.
        ToggleMirror.Checked = m_cIPRORailings.MirroredPlacement

        ' Only a new placement hands focus back to the document frame; an edit leaves focus with
        ' the dialog.
        If Not m_bOnEdit Then
            '########################################################################
            ' set focus on active doc to prevent legacy light mode
            '########################################################################
            Try
                ' The frame window handle is focused and sent a key-down message so the document
                ' view is active. Failures here are ignored.
                Dim hWndActiveDoc As Integer = m_cIPRORailings.IZBaseApp.Frame.HWND
                apiSetFocus(hWndActiveDoc)
                apiPostMessage(hWndActiveDoc, WM_KEYDOWN, 121, Nothing)
            Catch ex As Exception
            End Try
        End If

        ' From here on, control changes count as user input again.
        m_bOnInit = False

    End Sub

    ''' <summary>
    ''' Handles FormClosed despite its name; it saves the window position read back at the top of
    ''' Load.
    ''' </summary>
    Private Sub dlgLandings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        SaveSetting("IronPROXT-Railings", "Dialog", "Top", Me.Top)
        SaveSetting("IronPROXT-Railings", "Dialog", "Left", Me.Left)

        ' deletes the preview railings from doc
        If Not m_bOnEdit Then
            ' A new placement that was never applied has its whole railing assembly removed, so
            ' cancelling leaves the document unchanged. An edit keeps the assembly.
            If m_bApplyPressed = False Then m_cIPRORailings.DeleteRailingsAssembly()
        Else
            ' nothing to do
        End If
        ' The preview element and the interactor are cleared on every close, whether editing or
        ' not.
        m_cIPRORailings.DeletePreviewElement()
        ' destroy interactor
        ResetInteractor(m_cIPRORailings.Page)

        ' Returns keyboard focus to the document frame; any failure to reach the frame is ignored.
        Try
            Dim hWndActiveDoc As Integer = m_cIPRORailings.IZBaseApp.Frame.HWND
            apiSetFocus(hWndActiveDoc)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs whenever the dialog regains focus, e.g. after the user clicks in the model. It does
    ''' nothing until a preview part exists, then re-selects it and refreshes the displayed length.
    ''' </summary>
    Private Sub dlgLandings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ' Without a preview part there is nothing to select and no length to show.
            If m_cIPRORailings.PreviewPart Is Nothing Then
                Return
            Else
                ' verify current selection
                verifySelection()
                txtLength.Text = FormatNumber(m_cIPRORailings.GetLength(), m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the preview part as the document selection. If nothing is selected, or the first
    ''' selected element has a different Id, the selection is cleared and the preview part selected
    ''' alone. The document is then updated.
    ''' </summary>
    Private Sub verifySelection()
        Try
            If m_cIPRORailings.PreviewPart Is Nothing Then
                Return
            End If
            Try
                Dim activeDoc As IZSceneDoc = m_cIPRORailings.IZBaseApp.ActiveDoc
                Dim selection As IZSelectionMgr = activeDoc.SelectionMgr
                Dim selElem As IZElement = Nothing
                ' Returned as a late-bound Object, so its length and its index 0 are resolved at
                ' run time.
                Dim selElems As Object = selection.GetSelectedElements()
                If selElems IsNot Nothing Then
                    If selElems.length > 0 Then
                        selElem = selElems(0)
                    End If
                End If
                If selElem Is Nothing Then
                    selection.RemoveAllFromSelection()
                    selection.AddElementToSelection(m_cIPRORailings.PreviewPart, True)
                    activeDoc.Update()
                Else
                    ' Only the first selected element is compared, so a selection whose first item
                    ' is the preview part is left as is, even with extra items.
                    If selElem.Id <> m_cIPRORailings.PreviewPart.Id Then
                        selection.RemoveAllFromSelection()
                        selection.AddElementToSelection(m_cIPRORailings.PreviewPart, True)
                        activeDoc.Update()
                    End If

                End If

            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Switching to details view also makes columns fill the width, sized to all items, with sort
    ''' arrows shown.
    ''' </summary>
    Private Sub tsRailingAssListDetails_Click(sender As Object, e As EventArgs) Handles tsRailingAssListDetails.Click
        UltraListViewRailingAss.View = UltraWinListView.UltraListViewStyle.Details
        UltraListViewRailingAss.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewRailingAss.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItems
        ' The view enum is saved as a number that Load restores with Val, so the next opening uses
        ' this layout.
        UltraListViewRailingAss.ViewSettingsDetails.ColumnsShowSortIndicators = True
        ' save setting
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", UltraListViewRailingAss.View)
    End Sub

    ''' <summary>
    ''' Icon view uses the DPI-scaled image and item sizes set in Load.
    ''' </summary>
    Private Sub tsRailingAssListIcons_Click(sender As Object, e As EventArgs) Handles tsRailingAssListIcons.Click
        UltraListViewRailingAss.View = UltraWinListView.UltraListViewStyle.Icons
        ' save setting
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", UltraListViewRailingAss.View)
    End Sub

    ''' <summary>
    ''' Tile view choice is persisted the same way as the other two layouts.
    ''' </summary>
    Private Sub tsRailingAssListTiles_Click(sender As Object, e As EventArgs) Handles tsRailingAssListTiles.Click
        UltraListViewRailingAss.View = UltraWinListView.UltraListViewStyle.Tiles
        ' save setting
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailingsAss", UltraListViewRailingAss.View)
    End Sub

    ''' <summary>
    ''' Opens the drop-down holding the railing assembly list.
    ''' </summary>
    Private Sub dropBtnRailingAss_Click(sender As Object, e As EventArgs) Handles dropBtnRailingAss.Click
        dropBtnRailingAss.DropDown()
        ' Focus moves into the list so the keyboard can browse models right away.
        UltraListViewRailingAss.Focus()
    End Sub

End Class
