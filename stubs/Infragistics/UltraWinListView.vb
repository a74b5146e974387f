' Stand-in for Infragistics.Win.UltraWinListView (Infragistics): UltraListView, a UserControl around a Windows Forms
' ListView, with its items, selection, view settings and events.
Namespace Infragistics.Win.UltraWinListView

    ''' <summary>The list's view. LargeIcons and Tile are aliases of Icons and Tiles (the dialogs use both names).</summary>
    Public Enum UltraListViewStyle
        Details = 0
        Tiles = 1
        List = 2
        Icons = 3
        Thumbnails = 4
        LargeIcons = 3
        Tile = 1
    End Enum

    Public Enum SelectionType
        [Default] = 0
        None = 1
        [Single] = 2
        Extended = 3
    End Enum

    Public Enum AutoFitColumns
        [Default] = 0
        None = 1
        ResizeAllColumns = 2
    End Enum

    <Flags>
    Public Enum ColumnAutoSizeMode
        [Default] = 0
        None = 1
        Header = 2
        VisibleItems = 4
        AllItems = 8
        VisibleItemsAndHeader = 6
        AllItemsAndHeader = 10
    End Enum

    Public Delegate Sub ItemActivatedEventHandler(sender As Object, e As ItemActivatedEventArgs)
    Public Delegate Sub ItemSelectionChangedEventHandler(sender As Object, e As ItemSelectionChangedEventArgs)
    Public Delegate Sub ItemDoubleClickEventHandler(sender As Object, e As ItemDoubleClickEventArgs)

    Public Class ItemActivatedEventArgs
        Inherits EventArgs
        Private ReadOnly m_Item As UltraListViewItem
        Public Sub New(item As UltraListViewItem)
            m_Item = item
        End Sub
        Public ReadOnly Property Item As UltraListViewItem
            Get
                Return m_Item
            End Get
        End Property
    End Class

    Public Class ItemDoubleClickEventArgs
        Inherits EventArgs
        Private ReadOnly m_Item As UltraListViewItem
        Public Sub New(item As UltraListViewItem)
            m_Item = item
        End Sub
        Public ReadOnly Property Item As UltraListViewItem
            Get
                Return m_Item
            End Get
        End Property
    End Class

    ''' <summary>Carries the selection after the change (SelectedItems(0) throws when it is empty).</summary>
    Public Class ItemSelectionChangedEventArgs
        Inherits EventArgs
        Private ReadOnly m_Selected As UltraListViewSelectedItemsCollection
        Public Sub New(selectedItems As UltraListViewSelectedItemsCollection)
            m_Selected = selectedItems
        End Sub
        Public ReadOnly Property SelectedItems As UltraListViewSelectedItemsCollection
            Get
                Return m_Selected
            End Get
        End Property
    End Class

    ''' <summary>An item of the list. Its Text is the string of its Value; Appearance.Image is its picture.</summary>
    Public Class UltraListViewItem
        Private m_Key As String
        Private m_Value As Object
        Private m_Appearance As Appearance
        Private m_Tag As Object
        Friend m_Owner As UltraListView
        Friend m_Lvi As ListViewItem

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(key As String)
            m_Key = key
            Appearance = New Appearance()
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return m_Key
            End Get
        End Property

        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(value As Object)
                m_Value = value
                If m_Lvi IsNot Nothing Then m_Lvi.Text = Text
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get
                If m_Value Is Nothing Then Return ""
                Return m_Value.ToString()
            End Get
        End Property

        Public Property Tag As Object
            Get
                Return m_Tag
            End Get
            Set(value As Object)
                m_Tag = value
            End Set
        End Property

        Public Property Appearance As Appearance
            Get
                Return m_Appearance
            End Get
            Set(value As Appearance)
                If m_Appearance IsNot Nothing Then RemoveHandler m_Appearance.Changed, AddressOf Appearance_Changed
                m_Appearance = If(value, New Appearance())
                AddHandler m_Appearance.Changed, AddressOf Appearance_Changed
                Appearance_Changed(Nothing, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The list that holds the item, or Nothing.</summary>
        Public ReadOnly Property Control As UltraListView
            Get
                Return m_Owner
            End Get
        End Property

        Public ReadOnly Property IsSelected As Boolean
            Get
                Return m_Owner IsNot Nothing AndAlso m_Owner.SelectedItems.Contains(Me)
            End Get
        End Property

        ''' <summary>
        ''' An item's Appearance only supplies its picture in this stub; unlike Infragistics, its
        ''' colors and fonts are not applied to the item.
        ''' </summary>
        Private Sub Appearance_Changed(sender As Object, e As EventArgs)
            If m_Owner IsNot Nothing Then m_Owner.RefreshImages()
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>The list's items, in order.</summary>
    Public Class UltraListViewItemsCollection
        Implements IEnumerable

        Private ReadOnly m_Owner As UltraListView
        Private ReadOnly m_List As New List(Of UltraListViewItem)

        Friend Sub New(owner As UltraListView)
            m_Owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraListViewItem
            Get
                Return m_List(index)
            End Get
        End Property

        Public Function Add(item As UltraListViewItem) As UltraListViewItem
            If item Is Nothing Then Throw New ArgumentNullException("item")
            If item.m_Owner IsNot Nothing Then Throw New ArgumentException("The item already belongs to a list.")
            m_List.Add(item)
            m_Owner.AddItemInternal(item)
            Return item
        End Function

        Public Function Add(key As String, value As Object) As UltraListViewItem
            Dim item As New UltraListViewItem(key)
            item.Value = value
            Return Add(item)
        End Function

        Public Sub Clear()
            m_Owner.ClearItemsInternal()
            m_List.Clear()
        End Sub

        Public Function Contains(item As UltraListViewItem) As Boolean
            Return m_List.Contains(item)
        End Function

        Public Function IndexOf(item As UltraListViewItem) As Integer
            Return m_List.IndexOf(item)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' Selected items. The list's own collection selects and deselects items (raising ItemSelectionChanged);
    ''' the one in ItemSelectionChangedEventArgs is a snapshot.
    ''' </summary>
    Public Class UltraListViewSelectedItemsCollection
        Implements IEnumerable

        Private ReadOnly m_Owner As UltraListView
        Friend ReadOnly m_List As List(Of UltraListViewItem)

        Friend Sub New(owner As UltraListView, items As List(Of UltraListViewItem))
            m_Owner = owner
            m_List = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraListViewItem
            Get
                Return m_List(index)
            End Get
        End Property

        Public Function Contains(item As UltraListViewItem) As Boolean
            Return m_List.Contains(item)
        End Function

        ''' <summary>Selects the item (with SelectionType Single, instead of the current one).</summary>
        Public Sub Add(item As UltraListViewItem)
            If m_Owner Is Nothing Then Throw New NotSupportedException("Snapshot of a selection.")
            m_Owner.SelectInternal(item)
        End Sub

        Public Sub Remove(item As UltraListViewItem)
            If m_Owner Is Nothing Then Throw New NotSupportedException("Snapshot of a selection.")
            m_Owner.DeselectInternal(item)
        End Sub

        Public Sub Clear()
            If m_Owner Is Nothing Then Throw New NotSupportedException("Snapshot of a selection.")
            m_Owner.ClearSelectionInternal()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class

    Public Class UltraListViewItemSettings
        Private ReadOnly m_Owner As UltraListView
        Private m_HideSelection As Boolean = True
        Private m_HotTracking As Boolean
        Private m_SelectedAppearance As New Appearance()
        Private m_SelectionType As SelectionType = SelectionType.Default

        Friend Sub New(owner As UltraListView)
            m_Owner = owner
        End Sub

        Public Property HideSelection As Boolean
            Get
                Return m_HideSelection
            End Get
            Set(value As Boolean)
                m_HideSelection = value
                m_Owner.ApplySettings()
            End Set
        End Property

        ''' <summary>Kept only (the inner ListView's hot tracking would also select on hover).</summary>
        Public Property HotTracking As Boolean
            Get
                Return m_HotTracking
            End Get
            Set(value As Boolean)
                m_HotTracking = value
            End Set
        End Property

        ''' <summary>
        ''' SelectedAppearance is only stored in this stub and is never applied to selected items,
        ''' unlike Infragistics, where it styles them.
        ''' </summary>
        Public Property SelectedAppearance As Appearance
            Get
                Return m_SelectedAppearance
            End Get
            Set(value As Appearance)
                m_SelectedAppearance = If(value, New Appearance())
            End Set
        End Property

        Public Property SelectionType As SelectionType
            Get
                Return m_SelectionType
            End Get
            Set(value As SelectionType)
                m_SelectionType = value
                m_Owner.ApplySettings()
            End Set
        End Property
    End Class

    ''' <summary>Icons view settings: those of the thumbnails plus the item size; ImageSize (0, 0) means the default 32 x 32.</summary>
    Public Class UltraListViewIconsSettings
        Inherits UltraListViewThumbnailSettings

        Friend Sub New(owner As UltraListView)
            MyBase.New(owner)
        End Sub

        Public Property ItemSize As Size = Size.Empty
    End Class

    ''' <summary>Thumbnails (and Tiles) view settings; ImageSize (0, 0) means the default 96 x 96.</summary>
    Public Class UltraListViewThumbnailSettings
        Private ReadOnly m_Owner As UltraListView
        Private m_ImageSize As Size = Size.Empty
        Private m_Spacing As Size = Size.Empty

        Friend Sub New(owner As UltraListView)
            m_Owner = owner
        End Sub

        Public Property ImageSize As Size
            Get
                Return m_ImageSize
            End Get
            Set(value As Size)
                m_ImageSize = value
                m_Owner.RefreshImages()
            End Set
        End Property

        ''' <summary>
        ''' Spacing is only stored in this stub and does not change the gap between items, unlike
        ''' Infragistics.
        ''' </summary>
        Public Property Spacing As Size
            Get
                Return m_Spacing
            End Get
            Set(value As Size)
                m_Spacing = value
            End Set
        End Property
    End Class

    ''' <summary>Details view settings: one column, fitted to the list width with ResizeAllColumns.</summary>
    Public Class UltraListViewDetailsSettings
        Private ReadOnly m_Owner As UltraListView
        Private m_AutoFit As AutoFitColumns = AutoFitColumns.Default
        Private m_AutoSizeMode As ColumnAutoSizeMode = ColumnAutoSizeMode.Default
        Private m_ShowSort As Boolean

        Friend Sub New(owner As UltraListView)
            m_Owner = owner
        End Sub

        Public Property AutoFitColumns As AutoFitColumns
            Get
                Return m_AutoFit
            End Get
            Set(value As AutoFitColumns)
                m_AutoFit = value
                m_Owner.FitColumns()
            End Set
        End Property

        ''' <summary>
        ''' ColumnAutoSizeMode is only stored in this stub and sizes no column, unlike Infragistics,
        ''' where it decides what an auto-sized column fits.
        ''' </summary>
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode
            Get
                Return m_AutoSizeMode
            End Get
            Set(value As ColumnAutoSizeMode)
                m_AutoSizeMode = value
            End Set
        End Property

        ''' <summary>
        ''' ColumnsShowSortIndicators is only stored in this stub: headers are not clickable and
        ''' show no sort arrows, unlike Infragistics.
        ''' </summary>
        Public Property ColumnsShowSortIndicators As Boolean
            Get
                Return m_ShowSort
            End Get
            Set(value As Boolean)
                m_ShowSort = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' List of items with pictures. A user's click (or arrow key) on an item selects it and makes it the active item:
    ''' ItemSelectionChanged then ItemActivated are raised. Enter or a double click raises ItemActivated again (and a
    ''' double click ItemDoubleClick). SelectedItems.Add/Clear raise ItemSelectionChanged; Items.Clear does so while
    ''' IsUpdating is True.
    ''' </summary>
    Public Class UltraListView
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly m_lv As ListView
        Private ReadOnly m_Items As UltraListViewItemsCollection
        Private ReadOnly m_SelList As New List(Of UltraListViewItem)
        Private ReadOnly m_Selected As UltraListViewSelectedItemsCollection
        Private ReadOnly m_ItemSettings As UltraListViewItemSettings
        Private ReadOnly m_Icons As UltraListViewIconsSettings
        Private ReadOnly m_Thumbs As UltraListViewThumbnailSettings
        Private ReadOnly m_Details As UltraListViewDetailsSettings
        Private m_Appearance As Appearance
        Private m_View As UltraListViewStyle = UltraListViewStyle.Icons
        Private m_ActiveItem As UltraListViewItem
        Private m_LargeImages As ImageList
        Private m_SmallImages As ImageList
        Private m_iUpdating As Integer
        Private m_bInit As Boolean
        Private m_bInternal As Boolean
        Private m_bSyncPending As Boolean

        Public Event ItemActivated As ItemActivatedEventHandler
        Public Event ItemSelectionChanged As ItemSelectionChangedEventHandler
        Public Event ItemDoubleClick As ItemDoubleClickEventHandler

        Public Sub New()
            m_Items = New UltraListViewItemsCollection(Me)
            m_Selected = New UltraListViewSelectedItemsCollection(Me, m_SelList)
            m_ItemSettings = New UltraListViewItemSettings(Me)
            m_Icons = New UltraListViewIconsSettings(Me)
            m_Thumbs = New UltraListViewThumbnailSettings(Me)
            m_Details = New UltraListViewDetailsSettings(Me)
            m_lv = New ListView()
            m_lv.Dock = DockStyle.Fill
            m_lv.MultiSelect = False
            m_lv.HideSelection = True
            m_lv.FullRowSelect = True
            m_lv.HeaderStyle = ColumnHeaderStyle.Nonclickable
            m_lv.Columns.Add("", 100)
            AddHandler m_lv.SelectedIndexChanged, AddressOf Lv_SelectedIndexChanged
            AddHandler m_lv.MouseUp, AddressOf Lv_MouseUp
            AddHandler m_lv.MouseDoubleClick, AddressOf Lv_MouseDoubleClick
            AddHandler m_lv.ItemActivate, AddressOf Lv_ItemActivate
            Me.Controls.Add(m_lv)
            Appearance = New Appearance()
            RefreshImages()
        End Sub

#Region "Properties"
        Public Property Appearance As Appearance
            Get
                Return m_Appearance
            End Get
            Set(value As Appearance)
                If m_Appearance IsNot Nothing Then RemoveHandler m_Appearance.Changed, AddressOf Appearance_Changed
                m_Appearance = If(value, New Appearance())
                AddHandler m_Appearance.Changed, AddressOf Appearance_Changed
                Appearance_Changed(Nothing, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property Items As UltraListViewItemsCollection
            Get
                Return m_Items
            End Get
        End Property

        Public ReadOnly Property SelectedItems As UltraListViewSelectedItemsCollection
            Get
                Return m_Selected
            End Get
        End Property

        ''' <summary>The item last activated (by a click, a key or Enter), or Nothing.</summary>
        Public Property ActiveItem As UltraListViewItem
            Get
                Return m_ActiveItem
            End Get
            Set(value As UltraListViewItem)
                If value IsNot Nothing AndAlso value.m_Owner IsNot Me Then Throw New ArgumentException("The item is not in this list.")
                If value Is m_ActiveItem Then Return
                m_ActiveItem = value
                If value IsNot Nothing Then
                    m_bInternal = True
                    Try
                        value.m_Lvi.Focused = True
                    Finally
                        m_bInternal = False
                    End Try
                    RaiseEvent ItemActivated(Me, New ItemActivatedEventArgs(value))
                End If
            End Set
        End Property

        Public ReadOnly Property ItemSettings As UltraListViewItemSettings
            Get
                Return m_ItemSettings
            End Get
        End Property

        Public ReadOnly Property ViewSettingsIcons As UltraListViewIconsSettings
            Get
                Return m_Icons
            End Get
        End Property

        Public ReadOnly Property ViewSettingsThumbnails As UltraListViewThumbnailSettings
            Get
                Return m_Thumbs
            End Get
        End Property

        Public ReadOnly Property ViewSettingsDetails As UltraListViewDetailsSettings
            Get
                Return m_Details
            End Get
        End Property

        Public Property View As UltraListViewStyle
            Get
                Return m_View
            End Get
            Set(value As UltraListViewStyle)
                If value < UltraListViewStyle.Details OrElse value > UltraListViewStyle.Thumbnails Then Return ' not a view: ignored
                m_View = value
                RefreshImages()
            End Set
        End Property

        ''' <summary>True between BeginUpdate and EndUpdate (and while Items.Clear runs).</summary>
        Public ReadOnly Property IsUpdating As Boolean
            Get
                Return m_iUpdating > 0
            End Get
        End Property
#End Region

#Region "Methods"
        Public Sub BeginUpdate()
            m_iUpdating += 1
            m_lv.BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            If m_iUpdating = 0 Then Return
            m_iUpdating -= 1
            m_lv.EndUpdate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_bInit = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_bInit = False
            ApplySettings()
            RefreshImages()
        End Sub
#End Region

#Region "Inner list"
        Friend Sub AddItemInternal(item As UltraListViewItem)
            item.m_Owner = Me
            Dim lvi As New ListViewItem(item.Text)
            lvi.Tag = item
            item.m_Lvi = lvi
            Dim img As Image = item.Appearance.ImageObject
            If img IsNot Nothing AndAlso Not m_bInit Then
                m_LargeImages.Images.Add(img)
                m_SmallImages.Images.Add(img)
                lvi.ImageIndex = m_LargeImages.Images.Count - 1
            End If
            m_bInternal = True
            Try
                m_lv.Items.Add(lvi)
            Finally
                m_bInternal = False
            End Try
        End Sub

        Friend Sub ClearItemsInternal()
            BeginUpdate()
            Try
                If m_SelList.Count > 0 Then ClearSelectionInternal()
                m_ActiveItem = Nothing
                m_bInternal = True
                m_lv.Items.Clear()
                m_bInternal = False
                For Each item As UltraListViewItem In m_Items
                    item.m_Owner = Nothing
                    item.m_Lvi = Nothing
                Next
                RefreshImages()
            Finally
                m_bInternal = False
                EndUpdate()
            End Try
        End Sub

        Friend Sub SelectInternal(item As UltraListViewItem)
            If item Is Nothing OrElse item.m_Owner IsNot Me OrElse m_SelList.Contains(item) Then Return
            If m_ItemSettings.SelectionType = SelectionType.None Then Return
            m_bInternal = True
            Try
                If m_ItemSettings.SelectionType <> SelectionType.Extended Then
                    For Each old As UltraListViewItem In m_SelList
                        old.m_Lvi.Selected = False
                    Next
                    m_SelList.Clear()
                End If
                m_SelList.Add(item)
                item.m_Lvi.Selected = True
            Finally
                m_bInternal = False
            End Try
            RaiseSelectionChanged()
        End Sub

        Friend Sub DeselectInternal(item As UltraListViewItem)
            If item Is Nothing OrElse Not m_SelList.Contains(item) Then Return
            m_bInternal = True
            Try
                m_SelList.Remove(item)
                item.m_Lvi.Selected = False
            Finally
                m_bInternal = False
            End Try
            RaiseSelectionChanged()
        End Sub

        Friend Sub ClearSelectionInternal()
            If m_SelList.Count = 0 Then Return
            m_bInternal = True
            Try
                For Each old As UltraListViewItem In m_SelList
                    If old.m_Lvi IsNot Nothing Then old.m_Lvi.Selected = False
                Next
                m_SelList.Clear()
            Finally
                m_bInternal = False
            End Try
            RaiseSelectionChanged()
        End Sub

        Private Sub RaiseSelectionChanged()
            Dim snap As New UltraListViewSelectedItemsCollection(Nothing, New List(Of UltraListViewItem)(m_SelList))
            RaiseEvent ItemSelectionChanged(Me, New ItemSelectionChangedEventArgs(snap))
        End Sub

        ''' <summary>Takes a user's selection from the inner ListView (its changes come one by one, so after them).</summary>
        Private Sub Lv_SelectedIndexChanged(sender As Object, e As EventArgs)
            If m_bInternal OrElse m_bSyncPending Then Return
            If m_lv.IsHandleCreated Then
                m_bSyncPending = True
                m_lv.BeginInvoke(New MethodInvoker(AddressOf SyncFromInner))
            Else
                SyncFromInner()
            End If
        End Sub

        Private Sub SyncFromInner()
            m_bSyncPending = False
            If IsDisposed Then Return
            Dim lst As New List(Of UltraListViewItem)
            For Each lvi As ListViewItem In m_lv.SelectedItems
                Dim it As UltraListViewItem = TryCast(lvi.Tag, UltraListViewItem)
                If it IsNot Nothing Then lst.Add(it)
            Next
            Dim bSame As Boolean = lst.Count = m_SelList.Count
            If bSame Then
                For i As Integer = 0 To lst.Count - 1
                    If lst(i) IsNot m_SelList(i) Then bSame = False
                Next
            End If
            If Not bSame Then
                m_SelList.Clear()
                m_SelList.AddRange(lst)
                RaiseSelectionChanged()
            End If
            Dim focused As ListViewItem = m_lv.FocusedItem
            If focused IsNot Nothing AndAlso focused.Selected Then ActiveItem = TryCast(focused.Tag, UltraListViewItem)
        End Sub

        Private Sub Lv_MouseUp(sender As Object, e As MouseEventArgs)
            If e.Button <> MouseButtons.Left Then Return
            Dim lvi As ListViewItem = m_lv.GetItemAt(e.X, e.Y)
            If lvi Is Nothing Then Return
            If m_bSyncPending Then SyncFromInner()
            ActiveItem = TryCast(lvi.Tag, UltraListViewItem)
        End Sub

        Private Sub Lv_ItemActivate(sender As Object, e As EventArgs)
            Dim lvi As ListViewItem = m_lv.FocusedItem
            If lvi Is Nothing AndAlso m_lv.SelectedItems.Count > 0 Then lvi = m_lv.SelectedItems(0)
            If lvi Is Nothing Then Return
            If m_bSyncPending Then SyncFromInner()
            Dim item As UltraListViewItem = TryCast(lvi.Tag, UltraListViewItem)
            If item Is Nothing Then Return
            If item Is m_ActiveItem Then
                RaiseEvent ItemActivated(Me, New ItemActivatedEventArgs(item))
            Else
                ActiveItem = item
            End If
        End Sub

        Private Sub Lv_MouseDoubleClick(sender As Object, e As MouseEventArgs)
            Dim lvi As ListViewItem = m_lv.GetItemAt(e.X, e.Y)
            If lvi Is Nothing Then Return
            Dim item As UltraListViewItem = TryCast(lvi.Tag, UltraListViewItem)
            If item IsNot Nothing Then RaiseEvent ItemDoubleClick(Me, New ItemDoubleClickEventArgs(item))
        End Sub

        Friend Sub ApplySettings()
            If m_bInit Then Return
            m_lv.HideSelection = m_ItemSettings.HideSelection
            m_lv.MultiSelect = (m_ItemSettings.SelectionType = SelectionType.Extended)
        End Sub

        Private Function ImageSizeForView() As Size
            Dim sz As Size
            Select Case m_View
                Case UltraListViewStyle.Icons
                    sz = m_Icons.ImageSize
                    If sz.Width <= 0 OrElse sz.Height <= 0 Then sz = New Size(32, 32)
                Case UltraListViewStyle.Thumbnails, UltraListViewStyle.Tiles
                    sz = m_Thumbs.ImageSize
                    If sz.Width <= 0 OrElse sz.Height <= 0 Then sz = New Size(96, 96)
                Case Else
                    sz = New Size(16, 16)
            End Select
            Return New Size(Math.Min(256, sz.Width), Math.Min(256, sz.Height))
        End Function

        ''' <summary>Rebuilds the image lists and sets the inner view for the current View and settings.</summary>
        Friend Sub RefreshImages()
            If m_bInit Then Return
            Dim oldLarge As ImageList = m_LargeImages
            Dim oldSmall As ImageList = m_SmallImages
            m_LargeImages = New ImageList()
            m_LargeImages.ColorDepth = ColorDepth.Depth32Bit
            m_LargeImages.ImageSize = ImageSizeForView()
            m_SmallImages = New ImageList()
            m_SmallImages.ColorDepth = ColorDepth.Depth32Bit
            m_SmallImages.ImageSize = New Size(16, 16)
            m_lv.BeginUpdate()
            Try
                For Each lvi As ListViewItem In m_lv.Items
                    Dim item As UltraListViewItem = TryCast(lvi.Tag, UltraListViewItem)
                    Dim img As Image = If(item Is Nothing, Nothing, item.Appearance.ImageObject)
                    If img IsNot Nothing Then
                        m_LargeImages.Images.Add(img)
                        m_SmallImages.Images.Add(img)
                        lvi.ImageIndex = m_LargeImages.Images.Count - 1
                    Else
                        lvi.ImageIndex = -1
                    End If
                Next
                m_lv.LargeImageList = m_LargeImages
                m_lv.SmallImageList = m_SmallImages
                Select Case m_View
                    Case UltraListViewStyle.Details
                        m_lv.View = System.Windows.Forms.View.Details
                    Case UltraListViewStyle.List
                        m_lv.View = System.Windows.Forms.View.List
                    Case UltraListViewStyle.Tiles
                        Dim isz As Size = m_LargeImages.ImageSize
                        m_lv.TileSize = New Size(isz.Width + 160, isz.Height + 6)
                        m_lv.View = System.Windows.Forms.View.Tile
                    Case Else
                        m_lv.View = System.Windows.Forms.View.LargeIcon
                End Select
            Finally
                m_lv.EndUpdate()
            End Try
            FitColumns()
            If oldLarge IsNot Nothing Then oldLarge.Dispose()
            If oldSmall IsNot Nothing Then oldSmall.Dispose()
        End Sub

        Friend Sub FitColumns()
            If m_lv.Columns.Count = 0 Then Return
            Dim w As Integer = m_lv.ClientSize.Width - 4
            If m_Details.AutoFitColumns <> AutoFitColumns.ResizeAllColumns Then w = Math.Max(w, 150)
            m_lv.Columns(0).Width = Math.Max(20, w)
        End Sub

        ''' <summary>
        ''' Only the back and fore colors of the list's Appearance are applied in this stub; unlike
        ''' Infragistics, its other settings, such as fonts, are not.
        ''' </summary>
        Private Sub Appearance_Changed(sender As Object, e As EventArgs)
            Dim c As Color = m_Appearance.BackColor
            m_lv.BackColor = If(c.IsEmpty OrElse c.A < 255, SystemColors.Window, c)
            m_lv.ForeColor = If(m_Appearance.ForeColor.IsEmpty, SystemColors.WindowText, m_Appearance.ForeColor)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            m_lv.Focus()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            If m_lv IsNot Nothing Then FitColumns()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If m_LargeImages IsNot Nothing Then m_LargeImages.Dispose()
                If m_SmallImages IsNot Nothing Then m_SmallImages.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
#End Region

    End Class

End Namespace
