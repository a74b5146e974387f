Partial Class dlgRailings
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnTriBall As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboPlacement As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToggleMirror As System.Windows.Forms.CheckBox
    Friend WithEvents lblPlacement As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents dropBtnRailingElement As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents PopupContainerRailing As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents UltraListViewRailing As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ToolViewRailing As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownView As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsRailingListDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsRailingListIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsRailingListTiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtLength As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents UDNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dropBtnIntermediateRailElement As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents PopupContainerIntermediateRail As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents UltraListViewIntermediateRail As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ToolViewIntermediateRail As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsIntermediateRailListDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsIntermediateRailListIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsIntermediateRailListTiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtStartExtension As System.Windows.Forms.TextBox
    Friend WithEvents txtEndExtension As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents dropBtnHandRailElement As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents PopupContainerHandrail As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents UltraListViewHandrail As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ToolViewHandrail As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsHandrailListDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsHandrailListIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsHandrailListTiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupHandrail As System.Windows.Forms.GroupBox
    Friend WithEvents ToggleHandrail As System.Windows.Forms.CheckBox
    Friend WithEvents GroupIntermediateRail As System.Windows.Forms.GroupBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtIntRailOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtIntRailDist As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents UDIntRailNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToggleIntermediateRail As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleKickStrip As System.Windows.Forms.CheckBox
    Friend WithEvents GroupKickStrip As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents dropBtnKickStripElement As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents PopupContainerKickStrip As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents UltraListViewKickStrip As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ToolViewKickStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownButton4 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsKickStripListDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsKickStripListIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsKickStripListTiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlgLibSetting As System.Windows.Forms.Button
    Friend WithEvents GroupRailingAss As System.Windows.Forms.GroupBox
    Friend WithEvents GridParams As System.Windows.Forms.DataGridView
    Friend WithEvents dropBtnRailingAss As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents PopupContainerRailingAss As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents UltraListViewRailingAss As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ToolViewRailingAss As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownButton3 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsRailingAssListDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsRailingAssListIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsRailingAssListTiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerCloseUp As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgRailings))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.btnTriBall = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ComboPlacement = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToggleMirror = New System.Windows.Forms.CheckBox()
        Me.lblPlacement = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.dropBtnRailingElement = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopupContainerRailing = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewRailing = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ToolViewRailing = New System.Windows.Forms.ToolStrip()
        Me.ToolStripDropDownView = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsRailingListDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsRailingListIcons = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsRailingListTiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtLength = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.UDNumber = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.txtStart = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtEnd = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dropBtnIntermediateRailElement = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopupContainerIntermediateRail = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewIntermediateRail = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ToolViewIntermediateRail = New System.Windows.Forms.ToolStrip()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsIntermediateRailListDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsIntermediateRailListIcons = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsIntermediateRailListTiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtStartExtension = New System.Windows.Forms.TextBox()
        Me.txtEndExtension = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.dropBtnHandRailElement = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopupContainerHandrail = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewHandrail = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ToolViewHandrail = New System.Windows.Forms.ToolStrip()
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsHandrailListDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsHandrailListIcons = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsHandrailListTiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupHandrail = New System.Windows.Forms.GroupBox()
        Me.ToggleHandrail = New System.Windows.Forms.CheckBox()
        Me.GroupIntermediateRail = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtIntRailOffset = New System.Windows.Forms.TextBox()
        Me.txtIntRailDist = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.UDIntRailNumber = New System.Windows.Forms.NumericUpDown()
        Me.ToggleIntermediateRail = New System.Windows.Forms.CheckBox()
        Me.ToggleKickStrip = New System.Windows.Forms.CheckBox()
        Me.GroupKickStrip = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.dropBtnKickStripElement = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopupContainerKickStrip = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewKickStrip = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ToolViewKickStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripDropDownButton4 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsKickStripListDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsKickStripListIcons = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsKickStripListTiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.dlgLibSetting = New System.Windows.Forms.Button()
        Me.GroupRailingAss = New System.Windows.Forms.GroupBox()
        Me.GridParams = New System.Windows.Forms.DataGridView()
        Me.dropBtnRailingAss = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopupContainerRailingAss = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewRailingAss = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ToolViewRailingAss = New System.Windows.Forms.ToolStrip()
        Me.ToolStripDropDownButton3 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsRailingAssListDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsRailingAssListIcons = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsRailingAssListTiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerCloseUp = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.UltraListViewRailing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewRailing.SuspendLayout()
        CType(Me.UDNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.UltraListViewIntermediateRail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewIntermediateRail.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.UltraListViewHandrail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewHandrail.SuspendLayout()
        Me.GroupHandrail.SuspendLayout()
        Me.GroupIntermediateRail.SuspendLayout()
        CType(Me.UDIntRailNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupKickStrip.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.UltraListViewKickStrip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewKickStrip.SuspendLayout()
        Me.GroupRailingAss.SuspendLayout()
        CType(Me.GridParams, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraListViewRailingAss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewRailingAss.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnTriBall
        '
        resources.ApplyResources(Me.btnTriBall, "btnTriBall")
        Me.btnTriBall.FlatAppearance.BorderSize = 0
        Me.btnTriBall.Image = My.Resources.IpMech_02
        Me.btnTriBall.Name = "btnTriBall"
        Me.btnTriBall.TabStop = False
        Me.btnTriBall.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.FlatAppearance.BorderSize = 0
        Me.btnApply.Image = My.Resources.IpMech_03
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabStop = False
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.FlatAppearance.BorderSize = 0
        Me.btnOk.Image = My.Resources.IpMech_04
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabStop = False
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.FlatAppearance.BorderSize = 0
        Me.btnCancel.Image = My.Resources.IpMech_05
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabStop = False
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.ComboPlacement)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.ToggleMirror)
        Me.GroupBox3.Controls.Add(Me.lblPlacement)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.GroupBox2)
        Me.GroupBox3.Controls.Add(Me.txtLength)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.UDNumber)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.txtHeight)
        Me.GroupBox3.Controls.Add(Me.txtStart)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.txtEnd)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'ComboPlacement
        '
        resources.ApplyResources(Me.ComboPlacement, "ComboPlacement")
        Me.ComboPlacement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPlacement.FormattingEnabled = True
        Me.ComboPlacement.Items.AddRange(New Object() {resources.GetString("ComboPlacement.Items"), resources.GetString("ComboPlacement.Items1")})
        Me.ComboPlacement.Name = "ComboPlacement"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ToggleMirror
        '
        resources.ApplyResources(Me.ToggleMirror, "ToggleMirror")
        Me.ToggleMirror.Name = "ToggleMirror"
        Me.ToggleMirror.UseVisualStyleBackColor = True
        '
        'lblPlacement
        '
        resources.ApplyResources(Me.lblPlacement, "lblPlacement")
        Me.lblPlacement.Name = "lblPlacement"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.dropBtnRailingElement)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.ToolViewRailing)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'dropBtnRailingElement
        '
        resources.ApplyResources(Me.dropBtnRailingElement, "dropBtnRailingElement")
        Me.dropBtnRailingElement.ImageSize = New System.Drawing.Size(0, 0)
        Me.dropBtnRailingElement.Name = "dropBtnRailingElement"
        Me.dropBtnRailingElement.PopupItemKey = "UltraListViewRailing"
        Me.dropBtnRailingElement.PopupItemProvider = Me.PopupContainerRailing
        Me.dropBtnRailingElement.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.dropBtnRailingElement.Tag = "1"
        Me.dropBtnRailingElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'PopupContainerRailing
        '
        Me.PopupContainerRailing.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerRailing.PopupControl = Me.UltraListViewRailing
        '
        'UltraListViewRailing
        '
        resources.ApplyResources(Me.UltraListViewRailing, "UltraListViewRailing")
        Appearance1.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance1.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        resources.ApplyResources(Appearance1, "Appearance1")
        Me.UltraListViewRailing.Appearance = Appearance1
        Me.UltraListViewRailing.ItemSettings.HideSelection = False
        Me.UltraListViewRailing.ItemSettings.HotTracking = True
        Appearance2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Appearance2, "Appearance2")
        Me.UltraListViewRailing.ItemSettings.SelectedAppearance = Appearance2
        Me.UltraListViewRailing.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.[Single]
        Me.UltraListViewRailing.Name = "UltraListViewRailing"
        Me.UltraListViewRailing.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Thumbnails
        Me.UltraListViewRailing.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewRailing.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewRailing.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewRailing.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'ToolViewRailing
        '
        resources.ApplyResources(Me.ToolViewRailing, "ToolViewRailing")
        Me.ToolViewRailing.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewRailing.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownView})
        Me.ToolViewRailing.Name = "ToolViewRailing"
        Me.ToolViewRailing.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownView
        '
        resources.ApplyResources(Me.ToolStripDropDownView, "ToolStripDropDownView")
        Me.ToolStripDropDownView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsRailingListDetails, Me.tsRailingListIcons, Me.tsRailingListTiles})
        Me.ToolStripDropDownView.Image = My.Resources.attributes_display
        Me.ToolStripDropDownView.Name = "ToolStripDropDownView"
        '
        'tsRailingListDetails
        '
        resources.ApplyResources(Me.tsRailingListDetails, "tsRailingListDetails")
        Me.tsRailingListDetails.Image = My.Resources.application_view_detail
        Me.tsRailingListDetails.Name = "tsRailingListDetails"
        '
        'tsRailingListIcons
        '
        resources.ApplyResources(Me.tsRailingListIcons, "tsRailingListIcons")
        Me.tsRailingListIcons.Image = My.Resources.application_view_icons
        Me.tsRailingListIcons.Name = "tsRailingListIcons"
        '
        'tsRailingListTiles
        '
        resources.ApplyResources(Me.tsRailingListTiles, "tsRailingListTiles")
        Me.tsRailingListTiles.Image = My.Resources.application_view_tile
        Me.tsRailingListTiles.Name = "tsRailingListTiles"
        '
        'txtLength
        '
        resources.ApplyResources(Me.txtLength, "txtLength")
        Me.txtLength.Name = "txtLength"
        Me.txtLength.TabStop = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'UDNumber
        '
        resources.ApplyResources(Me.UDNumber, "UDNumber")
        Me.UDNumber.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDNumber.Name = "UDNumber"
        Me.UDNumber.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtHeight
        '
        resources.ApplyResources(Me.txtHeight, "txtHeight")
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.TabStop = False
        '
        'txtStart
        '
        resources.ApplyResources(Me.txtStart, "txtStart")
        Me.txtStart.Name = "txtStart"
        Me.txtStart.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtEnd
        '
        resources.ApplyResources(Me.txtEnd, "txtEnd")
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.TabStop = False
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.dropBtnIntermediateRailElement)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.ToolViewIntermediateRail)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'dropBtnIntermediateRailElement
        '
        resources.ApplyResources(Me.dropBtnIntermediateRailElement, "dropBtnIntermediateRailElement")
        Me.dropBtnIntermediateRailElement.ImageSize = New System.Drawing.Size(0, 0)
        Me.dropBtnIntermediateRailElement.Name = "dropBtnIntermediateRailElement"
        Me.dropBtnIntermediateRailElement.PopupItemKey = "UltraListViewIntermediateRail"
        Me.dropBtnIntermediateRailElement.PopupItemProvider = Me.PopupContainerIntermediateRail
        Me.dropBtnIntermediateRailElement.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.dropBtnIntermediateRailElement.Tag = "1"
        Me.dropBtnIntermediateRailElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PopupContainerIntermediateRail
        '
        Me.PopupContainerIntermediateRail.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerIntermediateRail.PopupControl = Me.UltraListViewIntermediateRail
        '
        'UltraListViewIntermediateRail
        '
        resources.ApplyResources(Me.UltraListViewIntermediateRail, "UltraListViewIntermediateRail")
        Appearance3.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance3.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        resources.ApplyResources(Appearance3, "Appearance3")
        Me.UltraListViewIntermediateRail.Appearance = Appearance3
        Me.UltraListViewIntermediateRail.ItemSettings.HideSelection = False
        Me.UltraListViewIntermediateRail.ItemSettings.HotTracking = True
        Appearance4.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Appearance4, "Appearance4")
        Me.UltraListViewIntermediateRail.ItemSettings.SelectedAppearance = Appearance4
        Me.UltraListViewIntermediateRail.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.[Single]
        Me.UltraListViewIntermediateRail.Name = "UltraListViewIntermediateRail"
        Me.UltraListViewIntermediateRail.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Thumbnails
        Me.UltraListViewIntermediateRail.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewIntermediateRail.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewIntermediateRail.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewIntermediateRail.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'ToolViewIntermediateRail
        '
        resources.ApplyResources(Me.ToolViewIntermediateRail, "ToolViewIntermediateRail")
        Me.ToolViewIntermediateRail.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewIntermediateRail.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton1})
        Me.ToolViewIntermediateRail.Name = "ToolViewIntermediateRail"
        Me.ToolViewIntermediateRail.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownButton1
        '
        resources.ApplyResources(Me.ToolStripDropDownButton1, "ToolStripDropDownButton1")
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsIntermediateRailListDetails, Me.tsIntermediateRailListIcons, Me.tsIntermediateRailListTiles})
        Me.ToolStripDropDownButton1.Image = My.Resources.attributes_display
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        '
        'tsIntermediateRailListDetails
        '
        resources.ApplyResources(Me.tsIntermediateRailListDetails, "tsIntermediateRailListDetails")
        Me.tsIntermediateRailListDetails.Image = My.Resources.application_view_detail
        Me.tsIntermediateRailListDetails.Name = "tsIntermediateRailListDetails"
        '
        'tsIntermediateRailListIcons
        '
        resources.ApplyResources(Me.tsIntermediateRailListIcons, "tsIntermediateRailListIcons")
        Me.tsIntermediateRailListIcons.Image = My.Resources.application_view_icons
        Me.tsIntermediateRailListIcons.Name = "tsIntermediateRailListIcons"
        '
        'tsIntermediateRailListTiles
        '
        resources.ApplyResources(Me.tsIntermediateRailListTiles, "tsIntermediateRailListTiles")
        Me.tsIntermediateRailListTiles.Image = My.Resources.application_view_tile
        Me.tsIntermediateRailListTiles.Name = "tsIntermediateRailListTiles"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'txtStartExtension
        '
        resources.ApplyResources(Me.txtStartExtension, "txtStartExtension")
        Me.txtStartExtension.Name = "txtStartExtension"
        Me.txtStartExtension.TabStop = False
        '
        'txtEndExtension
        '
        resources.ApplyResources(Me.txtEndExtension, "txtEndExtension")
        Me.txtEndExtension.Name = "txtEndExtension"
        Me.txtEndExtension.TabStop = False
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.dropBtnHandRailElement)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.ToolViewHandrail)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'dropBtnHandRailElement
        '
        resources.ApplyResources(Me.dropBtnHandRailElement, "dropBtnHandRailElement")
        Me.dropBtnHandRailElement.ImageSize = New System.Drawing.Size(0, 0)
        Me.dropBtnHandRailElement.Name = "dropBtnHandRailElement"
        Me.dropBtnHandRailElement.PopupItemKey = "UltraListViewHandrail"
        Me.dropBtnHandRailElement.PopupItemProvider = Me.PopupContainerHandrail
        Me.dropBtnHandRailElement.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.dropBtnHandRailElement.Tag = "1"
        Me.dropBtnHandRailElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PopupContainerHandrail
        '
        Me.PopupContainerHandrail.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerHandrail.PopupControl = Me.UltraListViewHandrail
        '
        'UltraListViewHandrail
        '
        resources.ApplyResources(Me.UltraListViewHandrail, "UltraListViewHandrail")
        Appearance5.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance5.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        resources.ApplyResources(Appearance5, "Appearance5")
        Me.UltraListViewHandrail.Appearance = Appearance5
        Me.UltraListViewHandrail.ItemSettings.HideSelection = False
        Me.UltraListViewHandrail.ItemSettings.HotTracking = True
        Appearance6.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Appearance6, "Appearance6")
        Me.UltraListViewHandrail.ItemSettings.SelectedAppearance = Appearance6
        Me.UltraListViewHandrail.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.[Single]
        Me.UltraListViewHandrail.Name = "UltraListViewHandrail"
        Me.UltraListViewHandrail.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Thumbnails
        Me.UltraListViewHandrail.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewHandrail.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewHandrail.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewHandrail.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'ToolViewHandrail
        '
        resources.ApplyResources(Me.ToolViewHandrail, "ToolViewHandrail")
        Me.ToolViewHandrail.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewHandrail.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton2})
        Me.ToolViewHandrail.Name = "ToolViewHandrail"
        Me.ToolViewHandrail.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownButton2
        '
        resources.ApplyResources(Me.ToolStripDropDownButton2, "ToolStripDropDownButton2")
        Me.ToolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsHandrailListDetails, Me.tsHandrailListIcons, Me.tsHandrailListTiles})
        Me.ToolStripDropDownButton2.Image = My.Resources.attributes_display
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        '
        'tsHandrailListDetails
        '
        resources.ApplyResources(Me.tsHandrailListDetails, "tsHandrailListDetails")
        Me.tsHandrailListDetails.Image = My.Resources.application_view_detail
        Me.tsHandrailListDetails.Name = "tsHandrailListDetails"
        '
        'tsHandrailListIcons
        '
        resources.ApplyResources(Me.tsHandrailListIcons, "tsHandrailListIcons")
        Me.tsHandrailListIcons.Image = My.Resources.application_view_icons
        Me.tsHandrailListIcons.Name = "tsHandrailListIcons"
        '
        'tsHandrailListTiles
        '
        resources.ApplyResources(Me.tsHandrailListTiles, "tsHandrailListTiles")
        Me.tsHandrailListTiles.Image = My.Resources.application_view_tile
        Me.tsHandrailListTiles.Name = "tsHandrailListTiles"
        '
        'GroupHandrail
        '
        resources.ApplyResources(Me.GroupHandrail, "GroupHandrail")
        Me.GroupHandrail.Controls.Add(Me.GroupBox4)
        Me.GroupHandrail.Controls.Add(Me.txtStartExtension)
        Me.GroupHandrail.Controls.Add(Me.Label14)
        Me.GroupHandrail.Controls.Add(Me.txtEndExtension)
        Me.GroupHandrail.Controls.Add(Me.Label13)
        Me.GroupHandrail.Name = "GroupHandrail"
        Me.GroupHandrail.TabStop = False
        '
        'ToggleHandrail
        '
        resources.ApplyResources(Me.ToggleHandrail, "ToggleHandrail")
        Me.ToggleHandrail.Name = "ToggleHandrail"
        Me.ToggleHandrail.UseVisualStyleBackColor = True
        '
        'GroupIntermediateRail
        '
        resources.ApplyResources(Me.GroupIntermediateRail, "GroupIntermediateRail")
        Me.GroupIntermediateRail.Controls.Add(Me.Label15)
        Me.GroupIntermediateRail.Controls.Add(Me.txtIntRailOffset)
        Me.GroupIntermediateRail.Controls.Add(Me.GroupBox1)
        Me.GroupIntermediateRail.Name = "GroupIntermediateRail"
        Me.GroupIntermediateRail.TabStop = False
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'txtIntRailOffset
        '
        resources.ApplyResources(Me.txtIntRailOffset, "txtIntRailOffset")
        Me.txtIntRailOffset.Name = "txtIntRailOffset"
        Me.txtIntRailOffset.TabStop = False
        '
        'txtIntRailDist
        '
        resources.ApplyResources(Me.txtIntRailDist, "txtIntRailDist")
        Me.txtIntRailDist.Name = "txtIntRailDist"
        Me.txtIntRailDist.TabStop = False
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'UDIntRailNumber
        '
        resources.ApplyResources(Me.UDIntRailNumber, "UDIntRailNumber")
        Me.UDIntRailNumber.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDIntRailNumber.Name = "UDIntRailNumber"
        Me.UDIntRailNumber.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'ToggleIntermediateRail
        '
        resources.ApplyResources(Me.ToggleIntermediateRail, "ToggleIntermediateRail")
        Me.ToggleIntermediateRail.Name = "ToggleIntermediateRail"
        Me.ToggleIntermediateRail.UseVisualStyleBackColor = True
        '
        'ToggleKickStrip
        '
        resources.ApplyResources(Me.ToggleKickStrip, "ToggleKickStrip")
        Me.ToggleKickStrip.Name = "ToggleKickStrip"
        Me.ToggleKickStrip.UseVisualStyleBackColor = True
        '
        'GroupKickStrip
        '
        resources.ApplyResources(Me.GroupKickStrip, "GroupKickStrip")
        Me.GroupKickStrip.Controls.Add(Me.GroupBox7)
        Me.GroupKickStrip.Name = "GroupKickStrip"
        Me.GroupKickStrip.TabStop = False
        '
        'GroupBox7
        '
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Controls.Add(Me.dropBtnKickStripElement)
        Me.GroupBox7.Controls.Add(Me.Label3)
        Me.GroupBox7.Controls.Add(Me.ToolViewKickStrip)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        '
        'dropBtnKickStripElement
        '
        resources.ApplyResources(Me.dropBtnKickStripElement, "dropBtnKickStripElement")
        Me.dropBtnKickStripElement.ImageSize = New System.Drawing.Size(0, 0)
        Me.dropBtnKickStripElement.Name = "dropBtnKickStripElement"
        Me.dropBtnKickStripElement.PopupItemKey = "UltraListViewKickStrip"
        Me.dropBtnKickStripElement.PopupItemProvider = Me.PopupContainerKickStrip
        Me.dropBtnKickStripElement.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.dropBtnKickStripElement.Tag = "1"
        Me.dropBtnKickStripElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PopupContainerKickStrip
        '
        Me.PopupContainerKickStrip.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerKickStrip.PopupControl = Me.UltraListViewKickStrip
        '
        'UltraListViewKickStrip
        '
        resources.ApplyResources(Me.UltraListViewKickStrip, "UltraListViewKickStrip")
        Appearance7.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance7.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        resources.ApplyResources(Appearance7, "Appearance7")
        Me.UltraListViewKickStrip.Appearance = Appearance7
        Me.UltraListViewKickStrip.ItemSettings.HideSelection = False
        Me.UltraListViewKickStrip.ItemSettings.HotTracking = True
        Appearance8.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Appearance8, "Appearance8")
        Me.UltraListViewKickStrip.ItemSettings.SelectedAppearance = Appearance8
        Me.UltraListViewKickStrip.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.[Single]
        Me.UltraListViewKickStrip.Name = "UltraListViewKickStrip"
        Me.UltraListViewKickStrip.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Thumbnails
        Me.UltraListViewKickStrip.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewKickStrip.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewKickStrip.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewKickStrip.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'ToolViewKickStrip
        '
        resources.ApplyResources(Me.ToolViewKickStrip, "ToolViewKickStrip")
        Me.ToolViewKickStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewKickStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton4})
        Me.ToolViewKickStrip.Name = "ToolViewKickStrip"
        Me.ToolViewKickStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownButton4
        '
        resources.ApplyResources(Me.ToolStripDropDownButton4, "ToolStripDropDownButton4")
        Me.ToolStripDropDownButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton4.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsKickStripListDetails, Me.tsKickStripListIcons, Me.tsKickStripListTiles})
        Me.ToolStripDropDownButton4.Image = My.Resources.attributes_display
        Me.ToolStripDropDownButton4.Name = "ToolStripDropDownButton4"
        '
        'tsKickStripListDetails
        '
        resources.ApplyResources(Me.tsKickStripListDetails, "tsKickStripListDetails")
        Me.tsKickStripListDetails.Image = My.Resources.application_view_detail
        Me.tsKickStripListDetails.Name = "tsKickStripListDetails"
        '
        'tsKickStripListIcons
        '
        resources.ApplyResources(Me.tsKickStripListIcons, "tsKickStripListIcons")
        Me.tsKickStripListIcons.Image = My.Resources.application_view_icons
        Me.tsKickStripListIcons.Name = "tsKickStripListIcons"
        '
        'tsKickStripListTiles
        '
        resources.ApplyResources(Me.tsKickStripListTiles, "tsKickStripListTiles")
        Me.tsKickStripListTiles.Image = My.Resources.application_view_tile
        Me.tsKickStripListTiles.Name = "tsKickStripListTiles"
        '
        'dlgLibSetting
        '
        resources.ApplyResources(Me.dlgLibSetting, "dlgLibSetting")
        Me.dlgLibSetting.FlatAppearance.BorderSize = 0
        Me.dlgLibSetting.Image = My.Resources.folder_wrench
        Me.dlgLibSetting.Name = "dlgLibSetting"
        Me.dlgLibSetting.TabStop = False
        Me.dlgLibSetting.UseVisualStyleBackColor = True
        '
        'GroupRailingAss
        '
        resources.ApplyResources(Me.GroupRailingAss, "GroupRailingAss")
        Me.GroupRailingAss.Controls.Add(Me.GridParams)
        Me.GroupRailingAss.Controls.Add(Me.dropBtnRailingAss)
        Me.GroupRailingAss.Controls.Add(Me.Label18)
        Me.GroupRailingAss.Controls.Add(Me.ToolViewRailingAss)
        Me.GroupRailingAss.Name = "GroupRailingAss"
        Me.GroupRailingAss.TabStop = False
        '
        'GridParams
        '
        resources.ApplyResources(Me.GridParams, "GridParams")
        Me.GridParams.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridParams.Name = "GridParams"
        '
        'dropBtnRailingAss
        '
        resources.ApplyResources(Me.dropBtnRailingAss, "dropBtnRailingAss")
        Me.dropBtnRailingAss.ImageSize = New System.Drawing.Size(0, 0)
        Me.dropBtnRailingAss.Name = "dropBtnRailingAss"
        Me.dropBtnRailingAss.PopupItemKey = "UltraListViewRailingAss"
        Me.dropBtnRailingAss.PopupItemProvider = Me.PopupContainerRailingAss
        Me.dropBtnRailingAss.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.dropBtnRailingAss.Tag = "1"
        Me.dropBtnRailingAss.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'PopupContainerRailingAss
        '
        Me.PopupContainerRailingAss.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerRailingAss.PopupControl = Me.UltraListViewRailingAss
        '
        'UltraListViewRailingAss
        '
        resources.ApplyResources(Me.UltraListViewRailingAss, "UltraListViewRailingAss")
        Appearance9.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance9.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        resources.ApplyResources(Appearance9, "Appearance9")
        Me.UltraListViewRailingAss.Appearance = Appearance9
        Me.UltraListViewRailingAss.ItemSettings.HideSelection = False
        Me.UltraListViewRailingAss.ItemSettings.HotTracking = True
        Appearance10.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Appearance10, "Appearance10")
        Me.UltraListViewRailingAss.ItemSettings.SelectedAppearance = Appearance10
        Me.UltraListViewRailingAss.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.[Single]
        Me.UltraListViewRailingAss.Name = "UltraListViewRailingAss"
        Me.UltraListViewRailingAss.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Thumbnails
        Me.UltraListViewRailingAss.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewRailingAss.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewRailingAss.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewRailingAss.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'ToolViewRailingAss
        '
        resources.ApplyResources(Me.ToolViewRailingAss, "ToolViewRailingAss")
        Me.ToolViewRailingAss.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewRailingAss.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton3})
        Me.ToolViewRailingAss.Name = "ToolViewRailingAss"
        Me.ToolViewRailingAss.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownButton3
        '
        resources.ApplyResources(Me.ToolStripDropDownButton3, "ToolStripDropDownButton3")
        Me.ToolStripDropDownButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsRailingAssListDetails, Me.tsRailingAssListIcons, Me.tsRailingAssListTiles})
        Me.ToolStripDropDownButton3.Image = My.Resources.attributes_display
        Me.ToolStripDropDownButton3.Name = "ToolStripDropDownButton3"
        '
        'tsRailingAssListDetails
        '
        resources.ApplyResources(Me.tsRailingAssListDetails, "tsRailingAssListDetails")
        Me.tsRailingAssListDetails.Image = My.Resources.application_view_detail
        Me.tsRailingAssListDetails.Name = "tsRailingAssListDetails"
        '
        'tsRailingAssListIcons
        '
        resources.ApplyResources(Me.tsRailingAssListIcons, "tsRailingAssListIcons")
        Me.tsRailingAssListIcons.Image = My.Resources.application_view_icons
        Me.tsRailingAssListIcons.Name = "tsRailingAssListIcons"
        '
        'tsRailingAssListTiles
        '
        resources.ApplyResources(Me.tsRailingAssListTiles, "tsRailingAssListTiles")
        Me.tsRailingAssListTiles.Image = My.Resources.application_view_tile
        Me.tsRailingAssListTiles.Name = "tsRailingAssListTiles"
        '
        'dlgRailings
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UltraListViewRailingAss)
        Me.Controls.Add(Me.GroupRailingAss)
        Me.Controls.Add(Me.dlgLibSetting)
        Me.Controls.Add(Me.txtIntRailDist)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.UltraListViewKickStrip)
        Me.Controls.Add(Me.UDIntRailNumber)
        Me.Controls.Add(Me.ToggleKickStrip)
        Me.Controls.Add(Me.GroupKickStrip)
        Me.Controls.Add(Me.UltraListViewIntermediateRail)
        Me.Controls.Add(Me.ToggleIntermediateRail)
        Me.Controls.Add(Me.GroupIntermediateRail)
        Me.Controls.Add(Me.UltraListViewHandrail)
        Me.Controls.Add(Me.ToggleHandrail)
        Me.Controls.Add(Me.GroupHandrail)
        Me.Controls.Add(Me.UltraListViewRailing)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnTriBall)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgRailings"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.UltraListViewRailing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewRailing.ResumeLayout(False)
        Me.ToolViewRailing.PerformLayout()
        CType(Me.UDNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.UltraListViewIntermediateRail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewIntermediateRail.ResumeLayout(False)
        Me.ToolViewIntermediateRail.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.UltraListViewHandrail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewHandrail.ResumeLayout(False)
        Me.ToolViewHandrail.PerformLayout()
        Me.GroupHandrail.ResumeLayout(False)
        Me.GroupHandrail.PerformLayout()
        Me.GroupIntermediateRail.ResumeLayout(False)
        Me.GroupIntermediateRail.PerformLayout()
        CType(Me.UDIntRailNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupKickStrip.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        CType(Me.UltraListViewKickStrip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewKickStrip.ResumeLayout(False)
        Me.ToolViewKickStrip.PerformLayout()
        Me.GroupRailingAss.ResumeLayout(False)
        Me.GroupRailingAss.PerformLayout()
        CType(Me.GridParams, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraListViewRailingAss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewRailingAss.ResumeLayout(False)
        Me.ToolViewRailingAss.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
