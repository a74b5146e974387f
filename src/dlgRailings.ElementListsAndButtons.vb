' Links the railings dialog's drop-down list views, text boxes, up-down controls and buttons to
' the shared model object m_cIPRORailings, which every handler reads or writes. Choosing an item
' in one of the five element lists copies its text to the matching drop button caption and to a
' model-name property, then enables TimerCloseUp. The view-style buttons and popup resizes store
' their state with SaveSetting under "IronPROXT-Railings"/"Dialog". Numeric text boxes parse their
' text when they validate and push the value into the model. Ok and Apply place the railings and
' set m_bApplyPressed, and Cancel reads that flag to decide what to delete.
Option Explicit On 

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.Misc

Partial Public Class dlgRailings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Activation handler for the railing assembly list. Unlike the other four lists, which only
    ''' store a model name, it also calls PlaceRailingAss at once, so activating an entry changes
    ''' the placed assembly immediately.
    ''' </summary>
    Private Sub UltraListViewRailingAssItemActivated(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemActivatedEventArgs) Handles UltraListViewRailingAss.ItemActivated

        'Compose model
        Try
            ' Returns while the list is inside an update batch, so filling the list in code cannot
            ' start a placement.
            If UltraListViewRailingAss.IsUpdating Then
                Exit Sub
            End If

            ' An activation with no item has nothing to apply, so the handler ends before touching
            ' the caption or the model.
            If e.Item Is Nothing Then
                Exit Sub
            End If

            System.Diagnostics.Debug.Print("Called UltraListViewModels_ItemActivated")

            Dim oItem As Infragistics.Win.UltraWinListView.UltraListViewItem
            oItem = e.Item()
            dropBtnRailingAss.Text = oItem.Text

            ' Clearing first and then adding leaves the activated item as the only selected one,
            ' so the highlight matches the caption.
            UltraListViewRailingAss.SelectedItems.Clear()
            UltraListViewRailingAss.SelectedItems.Add(oItem)

            ' The name is assigned first, so the PlaceRailingAss call below runs with the new
            ' model name already stored.
            m_cIPRORailings.RailingAssModelName = oItem.Text
            m_cIPRORailings.PlaceRailingAss(False)

            ' The handler does not finish the interaction itself; it arms TimerCloseUp, so
            ' whatever the timer's tick does runs after this event has returned.
            TimerCloseUp.Enabled = True


        Catch ex As Exception

        End Try

    End Sub

    Private Sub UltraListViewRailingAss_ItemDoubleClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemDoubleClickEventArgs) Handles UltraListViewRailingAss.ItemDoubleClick

    End Sub

    Private Sub UltraListViewRailingAss_ItemSelectionChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles UltraListViewRailingAss.ItemSelectionChanged

    End Sub

    ''' <summary>
    ''' Stores the railing assembly popup's list size after the user resizes it, writing only the
    ''' values that differ from what is stored. For example, stored W=300 and H=200 with the list
    ''' now 350 by 200 writes W=350 and skips H.
    ''' </summary>
    Private Sub PopupContainerRailingAss_AfterDropDownResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupContainerRailingAss.AfterDropDownResize
        Dim lHistoryW As Integer
        Dim lHistoryH As Integer

        ' GetSetting returns the default 0 when the key is missing, so the first resize writes
        ' both values unless a dimension is really 0. Val turns a non-numeric stored string into 0
        ' as well.
        lHistoryW = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_W", 0))
        lHistoryH = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_H", 0))

        If lHistoryW <> UltraListViewRailingAss.Width Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_W", UltraListViewRailingAss.Width)
        End If

        If lHistoryH <> UltraListViewRailingAss.Height Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewRailingsAss_H", UltraListViewRailingAss.Height)
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------------------
    Private Sub tsRailingListDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsRailingListDetails.Click
        ' Switches the railing list to Details view. Only this style also sets column auto-fit, so
        ' the columns are sized to their items and headers each time Details is chosen.
        UltraListViewRailing.View = UltraWinListView.UltraListViewStyle.Details

        UltraListViewRailing.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewRailing.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItemsAndHeader
        UltraListViewRailing.ViewSettingsDetails.ColumnsShowSortIndicators = True
        ' The View key holds the last chosen style, so it can be read back when the dialog is
        ' opened again. The icon and tile handlers write the same key.
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailings", UltraListViewRailing.View)
    End Sub

    Private Sub tsRailingListIcons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsRailingListIcons.Click
        UltraListViewRailing.View = UltraWinListView.UltraListViewStyle.LargeIcons
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailings", UltraListViewRailing.View)
    End Sub

    Private Sub tsRailingListTiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsRailingListTiles.Click
        UltraListViewRailing.View = UltraWinListView.UltraListViewStyle.Tile
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewRailings", UltraListViewRailing.View)
    End Sub

    ''' <summary>
    ''' Opens the popup and then gives the list focus, so arrow keys and Enter work in the list
    ''' right away without a click.
    ''' </summary>
    Private Sub dropBtnRailingElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dropBtnRailingElement.Click
        dropBtnRailingElement.DropDown()
        UltraListViewRailing.Focus()
    End Sub

    ''' <summary>
    ''' Stores the chosen railing model name. No placement is done here, only the name is set,
    ''' unlike the assembly list.
    ''' </summary>
    Private Sub UltraListViewRailing_ItemSelectionChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles UltraListViewRailing.ItemSelectionChanged
        ' Called when the selection is changed.
        Try
            If UltraListViewRailing.IsUpdating Then
                Exit Sub
            End If

            ' When the selection becomes empty, for example while items are deselected, the
            ' handler leaves and the model keeps its previous name.
            If (e.SelectedItems.Count = 0) Then Exit Sub

            Dim oItem As Infragistics.Win.UltraWinListView.UltraListViewItem
            ' If several items are selected, only the first one in the event's collection is used.
            oItem = e.SelectedItems(0)
            dropBtnRailingElement.Text = oItem.Text

            m_cIPRORailings.RailingModelName = oItem.Text

            ' Arms the same TimerCloseUp as the other lists, so this list ends the same way after
            ' a choice.
            TimerCloseUp.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the assembly popup, but with the railing list's own W/H keys. Keeping the
    ''' key names distinct lets each popup remember its own size.
    ''' </summary>
    Private Sub PopupContainerRailing_AfterDropDownResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupContainerRailing.AfterDropDownResize
        Dim lHistoryW As Integer
        Dim lHistoryH As Integer

        lHistoryW = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailings_W", 0))
        lHistoryH = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewRailings_H", 0))

        If lHistoryW <> UltraListViewRailing.Width Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewRailings_W", UltraListViewRailing.Width)
        End If

        If lHistoryH <> UltraListViewRailing.Height Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewRailings_H", UltraListViewRailing.Height)
        End If
    End Sub
    '----------------------------------------------------------------------------------------------------------------
    Private Sub tsHandrailListDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsHandrailListDetails.Click
        ' Handrail list counterpart of the railing Details handler, storing its style under the
        ' ViewHandrail key.
        UltraListViewHandrail.View = UltraWinListView.UltraListViewStyle.Details

        UltraListViewHandrail.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewHandrail.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItemsAndHeader
        UltraListViewHandrail.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewHandrail", UltraListViewHandrail.View)
    End Sub

    Private Sub tsHandrailListIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsHandrailListIcons.Click
        ' LargeIcons leaves the Details auto-fit settings as they are; only the view and the
        ' stored key change.
        UltraListViewHandrail.View = UltraWinListView.UltraListViewStyle.LargeIcons
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewHandrail", UltraListViewHandrail.View)
    End Sub

    Private Sub tsHandrailListTiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsHandrailListTiles.Click
        UltraListViewHandrail.View = UltraWinListView.UltraListViewStyle.Tile
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewHandrail", UltraListViewHandrail.View)
    End Sub

    ''' <summary>
    ''' Drops the handrail popup and focuses its list for keyboard selection.
    ''' </summary>
    Private Sub dropBtnHandRailElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dropBtnHandRailElement.Click
        dropBtnHandRailElement.DropDown()
        UltraListViewHandrail.Focus()
    End Sub

    Private Sub UltraListViewHandrail_ItemActivated(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemActivatedEventArgs) Handles UltraListViewHandrail.ItemActivated
        ' Used to activated the item from the listview.
    End Sub

    ''' <summary>
    ''' Handrail list selection handler. It follows the same guard order as the railing list: update
    ''' batch, then empty selection, then first item.
    ''' </summary>
    Private Sub UltraListViewHandrail_ItemSelectionChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles UltraListViewHandrail.ItemSelectionChanged
        ' Called when the selection is changed.
        Try
            If UltraListViewHandrail.IsUpdating Then
                Exit Sub
            End If

            If (e.SelectedItems.Count = 0) Then Exit Sub

            Dim oItem As Infragistics.Win.UltraWinListView.UltraListViewItem
            oItem = e.SelectedItems(0)
            dropBtnHandRailElement.Text = oItem.Text

            ' Only the handrail model name changes; the railing and other element names in the
            ' model are left as they are.
            m_cIPRORailings.HandrailModelName = oItem.Text

            TimerCloseUp.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the handrail popup list size under ListViewHandrail_W/_H when it differs from the
    ''' stored value.
    ''' </summary>
    Private Sub PopupContainerHandrail_AfterDropDownResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupContainerHandrail.AfterDropDownResize
        Dim lHistoryW As Integer
        Dim lHistoryH As Integer

        lHistoryW = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewHandrail_W", 0))
        lHistoryH = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewHandrail_H", 0))

        If lHistoryW <> UltraListViewHandrail.Width Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewHandrail_W", UltraListViewHandrail.Width)
        End If

        If lHistoryH <> UltraListViewHandrail.Height Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewHandrail_H", UltraListViewHandrail.Height)
        End If
    End Sub
    '----------------------------------------------------------------------------------------------------------------
    Private Sub tsIntermediateRailListDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsIntermediateRailListDetails.Click
        ' Intermediate rail list counterpart of the Details handler, storing its style under
        ' ViewIntermediateRail.
        UltraListViewIntermediateRail.View = UltraWinListView.UltraListViewStyle.Details

        UltraListViewIntermediateRail.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewIntermediateRail.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItemsAndHeader
        UltraListViewIntermediateRail.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewIntermediateRail", UltraListViewIntermediateRail.View)
    End Sub

    Private Sub tsIntermediateRailListIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsIntermediateRailListIcons.Click
        UltraListViewIntermediateRail.View = UltraWinListView.UltraListViewStyle.LargeIcons
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewIntermediateRail", UltraListViewIntermediateRail.View)
    End Sub

    Private Sub tsIntermediateRailListTiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsIntermediateRailListTiles.Click
        UltraListViewIntermediateRail.View = UltraWinListView.UltraListViewStyle.Tile
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewIntermediateRail", UltraListViewIntermediateRail.View)
    End Sub

    ''' <summary>
    ''' Drops the intermediate rail popup and focuses its list.
    ''' </summary>
    Private Sub dropBtnIntermediateRailElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dropBtnIntermediateRailElement.Click
        dropBtnIntermediateRailElement.DropDown()
        UltraListViewIntermediateRail.Focus()
    End Sub

    Private Sub UltraListViewIntermediateRail_ItemActivated(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemActivatedEventArgs) Handles UltraListViewIntermediateRail.ItemActivated
        ' Used to activated the item from the listview.
    End Sub

    ''' <summary>
    ''' Intermediate rail selection handler using the same guards as the other element lists.
    ''' </summary>
    Private Sub UltraListViewIntermediateRail_ItemSelectionChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles UltraListViewIntermediateRail.ItemSelectionChanged
        ' Called when the selection is changed.
        Try
            If UltraListViewIntermediateRail.IsUpdating Then
                Exit Sub
            End If

            If (e.SelectedItems.Count = 0) Then Exit Sub

            Dim oItem As Infragistics.Win.UltraWinListView.UltraListViewItem
            oItem = e.SelectedItems(0)
            dropBtnIntermediateRailElement.Text = oItem.Text

            ' Stores the intermediate rail model name in the model; nothing is placed here.
            m_cIPRORailings.IntermediateRailModelName = oItem.Text

            TimerCloseUp.Enabled = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Saves the intermediate rail popup list size under its own W/H keys, writing only the values
    ''' that changed.
    ''' </summary>
    Private Sub PopupContainerIntermediateRail_AfterDropDownResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupContainerIntermediateRail.AfterDropDownResize
        Dim lHistoryW As Integer
        Dim lHistoryH As Integer

        lHistoryW = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewIntermediateRail_W", 0))
        lHistoryH = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewIntermediateRail_H", 0))

        If lHistoryW <> UltraListViewIntermediateRail.Width Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewIntermediateRail_W", UltraListViewIntermediateRail.Width)
        End If

        If lHistoryH <> UltraListViewIntermediateRail.Height Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewIntermediateRail_H", UltraListViewIntermediateRail.Height)
        End If
    End Sub
    ''' <summary>
    ''' Kick strip list counterpart of the Details handler, storing its style under ViewKickStrip.
    ''' </summary>
    Private Sub tsKickStripListDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsKickStripListDetails.Click
        UltraListViewKickStrip.View = UltraWinListView.UltraListViewStyle.Details

        UltraListViewKickStrip.ViewSettingsDetails.AutoFitColumns = Infragistics.Win.UltraWinListView.AutoFitColumns.ResizeAllColumns
        UltraListViewKickStrip.ViewSettingsDetails.ColumnAutoSizeMode = Infragistics.Win.UltraWinListView.ColumnAutoSizeMode.AllItemsAndHeader
        UltraListViewKickStrip.ViewSettingsDetails.ColumnsShowSortIndicators = True
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewKickStrip", UltraListViewKickStrip.View)
    End Sub

    Private Sub tsKickStripListIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsKickStripListIcons.Click
        UltraListViewKickStrip.View = UltraWinListView.UltraListViewStyle.LargeIcons
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewKickStrip", UltraListViewKickStrip.View)
    End Sub

    Private Sub tsKickStripListTiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsKickStripListTiles.Click
        UltraListViewKickStrip.View = UltraWinListView.UltraListViewStyle.Tile
        SaveSetting("IronPROXT-Railings", "Dialog", "ViewKickStrip", UltraListViewKickStrip.View)
    End Sub

    ''' <summary>
    ''' Drops the kick strip popup and focuses its list.
    ''' </summary>
    Private Sub dropBtnKickStripElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dropBtnKickStripElement.Click
        dropBtnKickStripElement.DropDown()
        UltraListViewKickStrip.Focus()
    End Sub

    Private Sub UltraListViewKickStrip_ItemActivated(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemActivatedEventArgs) Handles UltraListViewKickStrip.ItemActivated
        ' Used to activated the item from the listview.
    End Sub

    ''' <summary>
    ''' Kick strip selection handler using the same guards as the other element lists.
    ''' </summary>
    Private Sub UltraListViewKickStrip_ItemSelectionChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs) Handles UltraListViewKickStrip.ItemSelectionChanged
        ' Called when the selection is changed.
        Try
            If UltraListViewKickStrip.IsUpdating Then
                Exit Sub
            End If

            If (e.SelectedItems.Count = 0) Then Exit Sub

            Dim oItem As Infragistics.Win.UltraWinListView.UltraListViewItem
            oItem = e.SelectedItems(0)
            dropBtnKickStripElement.Text = oItem.Text

            ' Stores the kick strip model name in the model.
            m_cIPRORailings.KickStripModelName = oItem.Text

            TimerCloseUp.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the kick strip popup list size under ListViewKickStrip_W/_H when it differs from the
    ''' stored value.
    ''' </summary>
    Private Sub PopupContainerKickStrip_AfterDropDownResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PopupContainerKickStrip.AfterDropDownResize
        Dim lHistoryW As Integer
        Dim lHistoryH As Integer

        lHistoryW = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewKickStrip_W", 0))
        lHistoryH = Val(GetSetting("IronPROXT-Railings", "Dialog", "ListViewKickStrip_H", 0))

        If lHistoryW <> UltraListViewKickStrip.Width Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewKickStrip_W", UltraListViewKickStrip.Width)
        End If

        If lHistoryH <> UltraListViewKickStrip.Height Then
            SaveSetting("IronPROXT-Railings", "Dialog", "ListViewKickStrip_H", UltraListViewKickStrip.Height)
        End If
    End Sub

    ''' <summary>
    ''' Chr(9) is Tab and Chr(13) is Enter. Either key moves focus from the start extension box to
    ''' the end extension box, and the end box sends focus back, so the two boxes form a loop.
    ''' </summary>
    Private Sub txtStartExtension_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStartExtension.KeyPress
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then

            txtEndExtension.Focus()
            ' Clears any selection in the target box, so the next keystroke adds to its text
            ' instead of replacing the selected part.
            txtEndExtension.SelectionLength = 0
        End If
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub txtEndExtension_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEndExtension.KeyPress
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtStartExtension.Focus()
            txtStartExtension.SelectionLength = 0
        End If
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub txtStart_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStart.KeyPress
        ' Start and end offset boxes form a second two-way loop with the same keys.
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtEnd.Focus()
            txtEnd.SelectionLength = 0
        End If
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub txtEnd_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEnd.KeyPress
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtStart.Focus()
            txtStart.SelectionLength = 0
        End If
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub txtIntRailOffset_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIntRailOffset.KeyPress
        ' The offset box hands focus to the up-down number control. No SelectionLength is set
        ' because the target is not a text box.
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            UDIntRailNumber.Focus()
        End If
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub txtIntRailDist_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIntRailDist.KeyPress
        ' The distance box passes focus to the offset box, and the offset box passes it to
        ' UDIntRailNumber, making a one-way chain of three controls.
        If e.KeyChar = Chr(9) Or e.KeyChar = Chr(13) Then
            txtIntRailOffset.Focus()
            txtIntRailOffset.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' Commas are turned into dots because Val only accepts a dot as the decimal mark and stops at
    ''' the first character it cannot read. For example, "12,5" becomes 12.5, while without the
    ''' replace it would give 12. Empty text gives 0, and Cancel is never set, so any text is
    ''' accepted.
    ''' </summary>
    Private Sub txtStartExtension_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtStartExtension.Validating
        Dim dVal As Double

        dVal = Val(txtStartExtension.Text.Replace(",", "."))
        m_cIPRORailings.StartHandrailExtension = dVal
    End Sub

    Private Sub txtEndExtension_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtEndExtension.Validating
        Dim dVal As Double

        dVal = Val(txtEndExtension.Text.Replace(",", "."))
        m_cIPRORailings.EndHandrailExtension = dVal
    End Sub

    Private Sub txtStart_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtStart.Validating
        Dim dVal As Double

        dVal = Val(txtStart.Text.Replace(",", "."))
        m_cIPRORailings.StartOffset = dVal
    End Sub

    Private Sub txtEnd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtEnd.Validating
        Dim dVal As Double

        dVal = Val(txtEnd.Text.Replace(",", "."))
        m_cIPRORailings.EndOffset = dVal
    End Sub

    ''' <summary>
    ''' A negative result skips the model and leaves the text unchanged. When SetLength returns
    ''' False, e.Cancel keeps focus in the box until an accepted value is entered.
    ''' </summary>
    Private Sub txtLength_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLength.Validating
        Dim dVal As Double

        dVal = Val(txtLength.Text.Replace(",", "."))
        If dVal >= 0 Then
            If m_cIPRORailings.SetLength(dVal) = False Then
                e.Cancel = True
            Else
                ' On success the box shows the length read back from the model, formatted with
                ' Precision decimals, a leading zero, no parentheses and no digit grouping. For
                ' example, 1234.5 with Precision 2 is shown as 1234.50 in the current culture's
                ' decimal mark.
                txtLength.Text = FormatNumber(m_cIPRORailings.GetLength(), m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike length, height never cancels validation. Both branches rewrite the box from
    ''' GetHeight, so a rejected value is replaced by the model's current height and focus moves on.
    ''' </summary>
    Private Sub txtHeight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHeight.Validating
        Dim dVal As Double

        dVal = Val(txtHeight.Text.Replace(",", "."))
        If dVal >= 0 Then
            If m_cIPRORailings.SetHeight(dVal) = False Then
                txtHeight.Text = FormatNumber(m_cIPRORailings.GetHeight(), m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            Else
                txtHeight.Text = FormatNumber(m_cIPRORailings.GetHeight(), m_cIPRORailings.Precision, TriState.True, TriState.False, TriState.False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' m_bOnInit stops value changes made while the dialog is being set up from writing back into
    ''' the model. The Nothing check covers an event raised before the model exists.
    ''' </summary>
    Private Sub UDNumber_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDNumber.ValueChanged
        If m_bOnInit Then
            Exit Sub
        End If

        If Not m_cIPRORailings Is Nothing Then
            ' Convert.ToInt32 on the Decimal value rounds half to even, so 2.5 becomes 2 and 3.5
            ' becomes 4.
            m_cIPRORailings.RailingsNumber = System.Convert.ToInt32(Me.UDNumber.Value)
        End If
    End Sub

    ''' <summary>
    ''' Same init and Nothing guards as UDNumber, writing the intermediate rail count.
    ''' </summary>
    Private Sub UDIntRailNumber_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDIntRailNumber.ValueChanged
        If m_bOnInit Then
            Exit Sub
        End If

        If Not m_cIPRORailings Is Nothing Then
            m_cIPRORailings.IntermediateNumber = System.Convert.ToInt32(Me.UDIntRailNumber.Value)
        End If
    End Sub

    Private Sub txtIntRailOffset_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtIntRailOffset.Validating
        Dim dVal As Double

        dVal = Val(txtIntRailOffset.Text.Replace(",", "."))
        ' Uses the same comma-to-dot parse as the other offset boxes; the value goes to the model
        ' with no range check and no cancel.
        m_cIPRORailings.IntermediateStartOffset = dVal
    End Sub

    Private Sub txtIntRailDist_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtIntRailDist.Validating
        Dim dVal As Double

        dVal = Val(txtIntRailDist.Text.Replace(",", "."))
        m_cIPRORailings.IntermediateDistance = dVal
    End Sub

    ''' <summary>
    ''' Skipped during initialization, like the up-down controls.
    ''' </summary>
    Private Sub ComboPlacement_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboPlacement.SelectedIndexChanged
        If m_bOnInit Then
            Exit Sub
        End If

        ' Only index 0 means vertical placement. Any other index, including -1 when nothing is
        ' selected, sets it to False.
        If ComboPlacement.SelectedIndex = 0 Then
            m_cIPRORailings.VerticalPlacement = True
        Else
            m_cIPRORailings.VerticalPlacement = False
        End If
    End Sub

    ''' <summary>
    ''' Gives focus to the host application's frame window and then posts a key-down message with
    ''' key code 121 to it. The post is queued and returns at once, and neither return value is
    ''' checked.
    ''' </summary>
    Private Sub btnTriBall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTriBall.Click
        Dim lReturn As Integer
        Dim lHWND As Integer

        lHWND = m_cIPRORailings.IZBaseApp.Frame.HWND
        lReturn = apiSetFocus(lHWND)

        lReturn = apiPostMessage(lHWND, WM_KEYDOWN, 121, Nothing)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Settings are saved and the railings placed before the flag is set and the preview
        ' removed, so the preview is only deleted after PlaceRailings has run.
        SaveSettings()
        ConfirmPlacement()
        m_bApplyPressed = True
        m_cIPRORailings.DeletePreviewElement()
        ' Closing here ends the dialog. Apply, by contrast, leaves it open.
        Me.Close()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' Closes the four element popups before saving, so none stays open over the dialog. The
        ' assembly drop button is not closed here.
        dropBtnRailingElement.CloseUp()
        dropBtnIntermediateRailElement.CloseUp()
        dropBtnHandRailElement.CloseUp()
        dropBtnKickStripElement.CloseUp()
        SaveSettings()
        ConfirmPlacement()
        ' Setting the flag tells a later Cancel that this insertion has already been placed, so
        ' Cancel deletes only the preview.
        m_bApplyPressed = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Deletion only happens for a new insertion. When editing, Cancel closes without deleting
        ' anything.
        If Me.m_bOnEdit = False Then 'this is a new insertion
            If m_bApplyPressed = False Then
                ' Nothing was applied yet, so the whole assembly created for this insertion is
                ' removed.
                m_cIPRORailings.DeleteRailingsAssembly()
            Else
                ' After Apply the placed railings stay, and only the preview element is removed.
                m_cIPRORailings.DeletePreviewElement()
            End If
        End If

        Me.Close()

    End Sub
    ''' <summary>
    ''' Shared by Ok and Apply, so both commit the railings through the same PlaceRailings call.
    ''' </summary>
    Private Sub ConfirmPlacement()
        m_cIPRORailings.PlaceRailings()
    End Sub

End Class
