Partial Class dlgSteelStairs
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteelStairs))
        Dim Appearance41 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance42 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance52 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance55 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance56 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.txtLength = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtWidth = New System.Windows.Forms.TextBox
        Me.txtHeight = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtAngle = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtSteps = New System.Windows.Forms.TextBox
        Me.txtRealLength = New System.Windows.Forms.TextBox
        Me.GroupLateral = New System.Windows.Forms.GroupBox
        Me.dropBtnLatDim = New Infragistics.Win.Misc.UltraDropDownButton
        Me.PopupContainerLatDim = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.GroupLateralDim = New System.Windows.Forms.GroupBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.txtLatC = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtLatTh = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtLatWidth = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtLatHeight = New System.Windows.Forms.TextBox
        Me.ToggleLatLibrary = New System.Windows.Forms.CheckBox
        Me.GroupLibLateral = New System.Windows.Forms.GroupBox
        Me.dropBtnLateralElement = New Infragistics.Win.Misc.UltraDropDownButton
        Me.PopupContainerLateral = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewLaterals = New Infragistics.Win.UltraWinListView.UltraListView
        Me.Label22 = New System.Windows.Forms.Label
        Me.ToolLateral = New System.Windows.Forms.ToolStrip
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.tsLateralListDetails = New System.Windows.Forms.ToolStripMenuItem
        Me.tsLateralListIcons = New System.Windows.Forms.ToolStripMenuItem
        Me.tsLateralListTiles = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnSettings = New System.Windows.Forms.Button
        Me.ComboPlacement = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.ComboPosition = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.ComboMeasure = New System.Windows.Forms.ComboBox
        Me.PopupContainerStep = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewSteps = New Infragistics.Win.UltraWinListView.UltraListView
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.txtStepOffset = New System.Windows.Forms.TextBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.UltraDropDownInfoStep = New Infragistics.Win.Misc.UltraDropDownButton
        Me.PopupContainerInfoClimb = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.GroupInfoClimb = New System.Windows.Forms.GroupBox
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.ToggleUserSteps = New System.Windows.Forms.CheckBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.lblMinClimb = New System.Windows.Forms.Label
        Me.txtStepThickness = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtDepth = New System.Windows.Forms.TextBox
        Me.txtStepClimb = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.dropBtnStepParams = New Infragistics.Win.Misc.UltraDropDownButton
        Me.PopupContainerStepParams = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.GroupStepParams = New System.Windows.Forms.GroupBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.txtStepRealClimb = New System.Windows.Forms.TextBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.txtStepYOffset = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.txtStepZOffset = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.dropBtnStepElement = New Infragistics.Win.Misc.UltraDropDownButton
        Me.ToggleLaterals = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ToolViewStep = New System.Windows.Forms.ToolStrip
        Me.ToolStripDropDownView = New System.Windows.Forms.ToolStripDropDownButton
        Me.tsStepListDetails = New System.Windows.Forms.ToolStripMenuItem
        Me.tsStepListIcons = New System.Windows.Forms.ToolStripMenuItem
        Me.tsStepListTiles = New System.Windows.Forms.ToolStripMenuItem
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnTriBall = New System.Windows.Forms.Button
        Me.GroupLanding = New System.Windows.Forms.GroupBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.txtLandingThickness = New System.Windows.Forms.TextBox
        Me.Label41 = New System.Windows.Forms.Label
        Me.ToggleLandingNotLastStep = New System.Windows.Forms.CheckBox
        Me.PicLanding = New System.Windows.Forms.PictureBox
        Me.ComboLandOffset = New System.Windows.Forms.ComboBox
        Me.lblOffsetX = New System.Windows.Forms.Label
        Me.lblOffset = New System.Windows.Forms.Label
        Me.txtLandOffset = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtLandingWidth = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.txtLandingDepth = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.ComboLandingType = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.dropBtnLandingElement = New Infragistics.Win.Misc.UltraDropDownButton
        Me.PopupContainerLanding = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewLanding = New Infragistics.Win.UltraWinListView.UltraListView
        Me.Label15 = New System.Windows.Forms.Label
        Me.ToolViewLanding = New System.Windows.Forms.ToolStrip
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.tsLandingListDetails = New System.Windows.Forms.ToolStripMenuItem
        Me.tsLandingListIcons = New System.Windows.Forms.ToolStripMenuItem
        Me.tsLandingListTiles = New System.Windows.Forms.ToolStripMenuItem
        Me.ToggleLanding = New System.Windows.Forms.CheckBox
        Me.dlgLibSetting = New System.Windows.Forms.Button
        Me.TimerCloseUp = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupLateral.SuspendLayout()
        Me.GroupLateralDim.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupLibLateral.SuspendLayout()
        CType(Me.UltraListViewLaterals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolLateral.SuspendLayout()
        CType(Me.UltraListViewSteps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupInfoClimb.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupStepParams.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.ToolViewStep.SuspendLayout()
        Me.GroupLanding.SuspendLayout()
        CType(Me.PicLanding, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        CType(Me.UltraListViewLanding, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewLanding.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Image = My.Resources.Resources.IpMech_04
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabStop = False
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Image = My.Resources.Resources.IpMech_05
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabStop = False
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label29)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.txtLength)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtWidth)
        Me.GroupBox1.Controls.Add(Me.txtHeight)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtAngle)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.stair_DIM
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'txtLength
        '
        resources.ApplyResources(Me.txtLength, "txtLength")
        Me.txtLength.Name = "txtLength"
        Me.txtLength.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtWidth
        '
        resources.ApplyResources(Me.txtWidth, "txtWidth")
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.TabStop = False
        '
        'txtHeight
        '
        resources.ApplyResources(Me.txtHeight, "txtHeight")
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'txtAngle
        '
        resources.ApplyResources(Me.txtAngle, "txtAngle")
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.ReadOnly = True
        Me.txtAngle.TabStop = False
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'txtSteps
        '
        resources.ApplyResources(Me.txtSteps, "txtSteps")
        Me.txtSteps.Name = "txtSteps"
        Me.txtSteps.ReadOnly = True
        Me.txtSteps.TabStop = False
        '
        'txtRealLength
        '
        resources.ApplyResources(Me.txtRealLength, "txtRealLength")
        Me.txtRealLength.Name = "txtRealLength"
        Me.txtRealLength.ReadOnly = True
        '
        'GroupLateral
        '
        Me.GroupLateral.Controls.Add(Me.dropBtnLatDim)
        Me.GroupLateral.Controls.Add(Me.ToggleLatLibrary)
        Me.GroupLateral.Controls.Add(Me.GroupLibLateral)
        Me.GroupLateral.Controls.Add(Me.BtnSettings)
        Me.GroupLateral.Controls.Add(Me.ComboPlacement)
        Me.GroupLateral.Controls.Add(Me.Label7)
        Me.GroupLateral.Controls.Add(Me.ComboPosition)
        Me.GroupLateral.Controls.Add(Me.Label6)
        Me.GroupLateral.Controls.Add(Me.Label5)
        Me.GroupLateral.Controls.Add(Me.ComboMeasure)
        resources.ApplyResources(Me.GroupLateral, "GroupLateral")
        Me.GroupLateral.Name = "GroupLateral"
        Me.GroupLateral.TabStop = False
        '
        'dropBtnLatDim
        '
        Appearance41.BackColor = System.Drawing.Color.Transparent
        Appearance41.BackColor2 = System.Drawing.Color.Transparent
        Appearance41.Image = My.Resources.Resources.Lateral_ICO
        Me.dropBtnLatDim.Appearance = Appearance41
        Me.dropBtnLatDim.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonSoft
        Me.dropBtnLatDim.ImageSize = New System.Drawing.Size(32, 32)
        resources.ApplyResources(Me.dropBtnLatDim, "dropBtnLatDim")
        Me.dropBtnLatDim.Name = "dropBtnLatDim"
        Me.dropBtnLatDim.PopupItemKey = "GroupLateralDim"
        Me.dropBtnLatDim.PopupItemProvider = Me.PopupContainerLatDim
        Me.dropBtnLatDim.ShowOutline = False
        Me.dropBtnLatDim.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.dropBtnLatDim.Tag = "1"
        Me.dropBtnLatDim.UseOsThemes = Infragistics.Win.DefaultableBoolean.False
        '
        'PopupContainerLatDim
        '
        Me.PopupContainerLatDim.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.None
        Me.PopupContainerLatDim.PopupControl = Me.GroupLateralDim
        '
        'GroupLateralDim
        '
        Me.GroupLateralDim.Controls.Add(Me.Label34)
        Me.GroupLateralDim.Controls.Add(Me.Label35)
        Me.GroupLateralDim.Controls.Add(Me.txtLatC)
        Me.GroupLateralDim.Controls.Add(Me.Label28)
        Me.GroupLateralDim.Controls.Add(Me.Label26)
        Me.GroupLateralDim.Controls.Add(Me.Label27)
        Me.GroupLateralDim.Controls.Add(Me.PictureBox3)
        Me.GroupLateralDim.Controls.Add(Me.Label25)
        Me.GroupLateralDim.Controls.Add(Me.txtLatTh)
        Me.GroupLateralDim.Controls.Add(Me.Label24)
        Me.GroupLateralDim.Controls.Add(Me.txtLatWidth)
        Me.GroupLateralDim.Controls.Add(Me.Label23)
        Me.GroupLateralDim.Controls.Add(Me.txtLatHeight)
        resources.ApplyResources(Me.GroupLateralDim, "GroupLateralDim")
        Me.GroupLateralDim.Name = "GroupLateralDim"
        Me.GroupLateralDim.TabStop = False
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'txtLatC
        '
        resources.ApplyResources(Me.txtLatC, "txtLatC")
        Me.txtLatC.Name = "txtLatC"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.Lateral_DIM
        resources.ApplyResources(Me.PictureBox3, "PictureBox3")
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.TabStop = False
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'txtLatTh
        '
        resources.ApplyResources(Me.txtLatTh, "txtLatTh")
        Me.txtLatTh.Name = "txtLatTh"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'txtLatWidth
        '
        resources.ApplyResources(Me.txtLatWidth, "txtLatWidth")
        Me.txtLatWidth.Name = "txtLatWidth"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'txtLatHeight
        '
        resources.ApplyResources(Me.txtLatHeight, "txtLatHeight")
        Me.txtLatHeight.Name = "txtLatHeight"
        '
        'ToggleLatLibrary
        '
        resources.ApplyResources(Me.ToggleLatLibrary, "ToggleLatLibrary")
        Me.ToggleLatLibrary.FlatAppearance.BorderSize = 0
        Me.ToggleLatLibrary.Image = My.Resources.Resources.import
        Me.ToggleLatLibrary.Name = "ToggleLatLibrary"
        Me.ToggleLatLibrary.UseVisualStyleBackColor = True
        '
        'GroupLibLateral
        '
        Me.GroupLibLateral.Controls.Add(Me.dropBtnLateralElement)
        Me.GroupLibLateral.Controls.Add(Me.Label22)
        Me.GroupLibLateral.Controls.Add(Me.ToolLateral)
        resources.ApplyResources(Me.GroupLibLateral, "GroupLibLateral")
        Me.GroupLibLateral.Name = "GroupLibLateral"
        Me.GroupLibLateral.TabStop = False
        '
        'dropBtnLateralElement
        '
        Me.dropBtnLateralElement.ImageSize = New System.Drawing.Size(0, 0)
        resources.ApplyResources(Me.dropBtnLateralElement, "dropBtnLateralElement")
        Me.dropBtnLateralElement.Name = "dropBtnLateralElement"
        Me.dropBtnLateralElement.PopupItemKey = "UltraListViewLaterals"
        Me.dropBtnLateralElement.PopupItemProvider = Me.PopupContainerLateral
        Me.dropBtnLateralElement.Tag = "1"
        Me.dropBtnLateralElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.False
        '
        'PopupContainerLateral
        '
        Me.PopupContainerLateral.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerLateral.PopupControl = Me.UltraListViewLaterals
        '
        'UltraListViewLaterals
        '
        Appearance31.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance31.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        Me.UltraListViewLaterals.Appearance = Appearance31
        Me.UltraListViewLaterals.ItemSettings.HideSelection = False
        Me.UltraListViewLaterals.ItemSettings.HotTracking = True
        Appearance32.ForeColor = System.Drawing.Color.Black
        Me.UltraListViewLaterals.ItemSettings.SelectedAppearance = Appearance32
        Me.UltraListViewLaterals.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.Single
        resources.ApplyResources(Me.UltraListViewLaterals, "UltraListViewLaterals")
        Me.UltraListViewLaterals.Name = "UltraListViewLaterals"
        Me.UltraListViewLaterals.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Tiles
        Me.UltraListViewLaterals.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewLaterals.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewLaterals.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewLaterals.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'ToolLateral
        '
        resources.ApplyResources(Me.ToolLateral, "ToolLateral")
        Me.ToolLateral.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolLateral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton2})
        Me.ToolLateral.Name = "ToolLateral"
        Me.ToolLateral.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLateralListDetails, Me.tsLateralListIcons, Me.tsLateralListTiles})
        Me.ToolStripDropDownButton2.Image = My.Resources.Resources.attributes_display
        resources.ApplyResources(Me.ToolStripDropDownButton2, "ToolStripDropDownButton2")
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        '
        'tsLateralListDetails
        '
        Me.tsLateralListDetails.Image = My.Resources.Resources.application_view_detail
        Me.tsLateralListDetails.Name = "tsLateralListDetails"
        resources.ApplyResources(Me.tsLateralListDetails, "tsLateralListDetails")
        '
        'tsLateralListIcons
        '
        Me.tsLateralListIcons.Image = My.Resources.Resources.application_view_icons
        Me.tsLateralListIcons.Name = "tsLateralListIcons"
        resources.ApplyResources(Me.tsLateralListIcons, "tsLateralListIcons")
        '
        'tsLateralListTiles
        '
        Me.tsLateralListTiles.Image = My.Resources.Resources.application_view_tile
        Me.tsLateralListTiles.Name = "tsLateralListTiles"
        resources.ApplyResources(Me.tsLateralListTiles, "tsLateralListTiles")
        '
        'BtnSettings
        '
        Me.BtnSettings.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.BtnSettings, "BtnSettings")
        Me.BtnSettings.Image = My.Resources.Resources.settings
        Me.BtnSettings.Name = "BtnSettings"
        Me.BtnSettings.TabStop = False
        Me.BtnSettings.UseVisualStyleBackColor = True
        '
        'ComboPlacement
        '
        Me.ComboPlacement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPlacement.FormattingEnabled = True
        Me.ComboPlacement.Items.AddRange(New Object() {resources.GetString("ComboPlacement.Items"), resources.GetString("ComboPlacement.Items1"), resources.GetString("ComboPlacement.Items2")})
        resources.ApplyResources(Me.ComboPlacement, "ComboPlacement")
        Me.ComboPlacement.Name = "ComboPlacement"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'ComboPosition
        '
        Me.ComboPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPosition.FormattingEnabled = True
        Me.ComboPosition.Items.AddRange(New Object() {resources.GetString("ComboPosition.Items"), resources.GetString("ComboPosition.Items1")})
        resources.ApplyResources(Me.ComboPosition, "ComboPosition")
        Me.ComboPosition.Name = "ComboPosition"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'ComboMeasure
        '
        Me.ComboMeasure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMeasure.FormattingEnabled = True
        resources.ApplyResources(Me.ComboMeasure, "ComboMeasure")
        Me.ComboMeasure.Name = "ComboMeasure"
        '
        'PopupContainerStep
        '
        Me.PopupContainerStep.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerStep.PopupControl = Me.UltraListViewSteps
        '
        'UltraListViewSteps
        '
        Appearance42.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance42.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        Me.UltraListViewSteps.Appearance = Appearance42
        Me.UltraListViewSteps.ItemSettings.HideSelection = False
        Me.UltraListViewSteps.ItemSettings.HotTracking = True
        Appearance26.ForeColor = System.Drawing.Color.Black
        Me.UltraListViewSteps.ItemSettings.SelectedAppearance = Appearance26
        Me.UltraListViewSteps.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.Single
        resources.ApplyResources(Me.UltraListViewSteps, "UltraListViewSteps")
        Me.UltraListViewSteps.Name = "UltraListViewSteps"
        Me.UltraListViewSteps.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Tiles
        Me.UltraListViewSteps.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewSteps.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewSteps.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewSteps.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label38)
        Me.GroupBox3.Controls.Add(Me.txtStepRealClimb)
        Me.GroupBox3.Controls.Add(Me.txtStepOffset)
        Me.GroupBox3.Controls.Add(Me.Label39)
        Me.GroupBox3.Controls.Add(Me.UltraDropDownInfoStep)
        Me.GroupBox3.Controls.Add(Me.ToggleUserSteps)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.txtSteps)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.PictureBox2)
        Me.GroupBox3.Controls.Add(Me.lblMinClimb)
        Me.GroupBox3.Controls.Add(Me.txtStepThickness)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.txtDepth)
        Me.GroupBox3.Controls.Add(Me.txtStepClimb)
        Me.GroupBox3.Controls.Add(Me.Label8)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'txtStepOffset
        '
        resources.ApplyResources(Me.txtStepOffset, "txtStepOffset")
        Me.txtStepOffset.Name = "txtStepOffset"
        Me.txtStepOffset.TabStop = False
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'UltraDropDownInfoStep
        '
        Appearance52.BackColor = System.Drawing.Color.Transparent
        Appearance52.BackColor2 = System.Drawing.Color.Transparent
        Appearance52.Image = My.Resources.Resources.information
        Me.UltraDropDownInfoStep.Appearance = Appearance52
        Me.UltraDropDownInfoStep.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonSoft
        resources.ApplyResources(Me.UltraDropDownInfoStep, "UltraDropDownInfoStep")
        Me.UltraDropDownInfoStep.Name = "UltraDropDownInfoStep"
        Me.UltraDropDownInfoStep.PopupItemKey = "GroupInfoClimb"
        Me.UltraDropDownInfoStep.PopupItemProvider = Me.PopupContainerInfoClimb
        Me.UltraDropDownInfoStep.ShowOutline = False
        Me.UltraDropDownInfoStep.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.UltraDropDownInfoStep.Tag = "1"
        Me.UltraDropDownInfoStep.UseOsThemes = Infragistics.Win.DefaultableBoolean.False
        '
        'PopupContainerInfoClimb
        '
        Me.PopupContainerInfoClimb.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.None
        Me.PopupContainerInfoClimb.PopupControl = Me.GroupInfoClimb
        '
        'GroupInfoClimb
        '
        Me.GroupInfoClimb.Controls.Add(Me.PictureBox5)
        resources.ApplyResources(Me.GroupInfoClimb, "GroupInfoClimb")
        Me.GroupInfoClimb.Name = "GroupInfoClimb"
        Me.GroupInfoClimb.TabStop = False
        '
        'PictureBox5
        '
        resources.ApplyResources(Me.PictureBox5, "PictureBox5")
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.TabStop = False
        '
        'ToggleUserSteps
        '
        resources.ApplyResources(Me.ToggleUserSteps, "ToggleUserSteps")
        Me.ToggleUserSteps.Name = "ToggleUserSteps"
        Me.ToggleUserSteps.UseVisualStyleBackColor = True
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.step_DIM
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'lblMinClimb
        '
        resources.ApplyResources(Me.lblMinClimb, "lblMinClimb")
        Me.lblMinClimb.Name = "lblMinClimb"
        '
        'txtStepThickness
        '
        resources.ApplyResources(Me.txtStepThickness, "txtStepThickness")
        Me.txtStepThickness.Name = "txtStepThickness"
        Me.txtStepThickness.TabStop = False
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'txtDepth
        '
        resources.ApplyResources(Me.txtDepth, "txtDepth")
        Me.txtDepth.Name = "txtDepth"
        Me.txtDepth.TabStop = False
        '
        'txtStepClimb
        '
        resources.ApplyResources(Me.txtStepClimb, "txtStepClimb")
        Me.txtStepClimb.Name = "txtStepClimb"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'dropBtnStepParams
        '
        Appearance55.BackColor = System.Drawing.Color.Transparent
        Appearance55.BackColor2 = System.Drawing.Color.Transparent
        Appearance55.Image = My.Resources.Resources.step_DIM
        Me.dropBtnStepParams.Appearance = Appearance55
        Me.dropBtnStepParams.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonSoft
        Me.dropBtnStepParams.ImageSize = New System.Drawing.Size(110, 70)
        resources.ApplyResources(Me.dropBtnStepParams, "dropBtnStepParams")
        Me.dropBtnStepParams.Name = "dropBtnStepParams"
        Me.dropBtnStepParams.PopupItemKey = "GroupStepParams"
        Me.dropBtnStepParams.PopupItemProvider = Me.PopupContainerStepParams
        Me.dropBtnStepParams.ShowOutline = False
        Me.dropBtnStepParams.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.DropDownButtonOnly
        Me.dropBtnStepParams.Tag = "1"
        Me.dropBtnStepParams.UseOsThemes = Infragistics.Win.DefaultableBoolean.False
        '
        'PopupContainerStepParams
        '
        Me.PopupContainerStepParams.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.None
        Me.PopupContainerStepParams.PopupControl = Me.GroupStepParams
        '
        'GroupStepParams
        '
        Me.GroupStepParams.Controls.Add(Me.Label37)
        Me.GroupStepParams.Controls.Add(Me.Label36)
        Me.GroupStepParams.Controls.Add(Me.PictureBox4)
        Me.GroupStepParams.Controls.Add(Me.Label32)
        Me.GroupStepParams.Controls.Add(Me.Label33)
        Me.GroupStepParams.Controls.Add(Me.txtStepYOffset)
        Me.GroupStepParams.Controls.Add(Me.Label30)
        Me.GroupStepParams.Controls.Add(Me.Label31)
        Me.GroupStepParams.Controls.Add(Me.txtStepZOffset)
        resources.ApplyResources(Me.GroupStepParams, "GroupStepParams")
        Me.GroupStepParams.Name = "GroupStepParams"
        Me.GroupStepParams.TabStop = False
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        '
        'txtStepRealClimb
        '
        resources.ApplyResources(Me.txtStepRealClimb, "txtStepRealClimb")
        Me.txtStepRealClimb.Name = "txtStepRealClimb"
        Me.txtStepRealClimb.ReadOnly = True
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = My.Resources.Resources.step_Params
        resources.ApplyResources(Me.PictureBox4, "PictureBox4")
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.TabStop = False
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'txtStepYOffset
        '
        resources.ApplyResources(Me.txtStepYOffset, "txtStepYOffset")
        Me.txtStepYOffset.Name = "txtStepYOffset"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'txtStepZOffset
        '
        resources.ApplyResources(Me.txtStepZOffset, "txtStepZOffset")
        Me.txtStepZOffset.Name = "txtStepZOffset"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'dropBtnStepElement
        '
        Me.dropBtnStepElement.ImageSize = New System.Drawing.Size(0, 0)
        resources.ApplyResources(Me.dropBtnStepElement, "dropBtnStepElement")
        Me.dropBtnStepElement.Name = "dropBtnStepElement"
        Me.dropBtnStepElement.PopupItemKey = "UltraListViewSteps"
        Me.dropBtnStepElement.PopupItemProvider = Me.PopupContainerStep
        Me.dropBtnStepElement.Tag = "1"
        Me.dropBtnStepElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.False
        '
        'ToggleLaterals
        '
        resources.ApplyResources(Me.ToggleLaterals, "ToggleLaterals")
        Me.ToggleLaterals.Checked = True
        Me.ToggleLaterals.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToggleLaterals.Name = "ToggleLaterals"
        Me.ToggleLaterals.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.dropBtnStepElement)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.ToolViewStep)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'ToolViewStep
        '
        resources.ApplyResources(Me.ToolViewStep, "ToolViewStep")
        Me.ToolViewStep.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewStep.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownView})
        Me.ToolViewStep.Name = "ToolViewStep"
        Me.ToolViewStep.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownView
        '
        Me.ToolStripDropDownView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsStepListDetails, Me.tsStepListIcons, Me.tsStepListTiles})
        Me.ToolStripDropDownView.Image = My.Resources.Resources.attributes_display
        resources.ApplyResources(Me.ToolStripDropDownView, "ToolStripDropDownView")
        Me.ToolStripDropDownView.Name = "ToolStripDropDownView"
        '
        'tsStepListDetails
        '
        Me.tsStepListDetails.Image = My.Resources.Resources.application_view_detail
        Me.tsStepListDetails.Name = "tsStepListDetails"
        resources.ApplyResources(Me.tsStepListDetails, "tsStepListDetails")
        '
        'tsStepListIcons
        '
        Me.tsStepListIcons.Image = My.Resources.Resources.application_view_icons
        Me.tsStepListIcons.Name = "tsStepListIcons"
        resources.ApplyResources(Me.tsStepListIcons, "tsStepListIcons")
        '
        'tsStepListTiles
        '
        Me.tsStepListTiles.Image = My.Resources.Resources.application_view_tile
        Me.tsStepListTiles.Name = "tsStepListTiles"
        resources.ApplyResources(Me.tsStepListTiles, "tsStepListTiles")
        '
        'btnApply
        '
        Me.btnApply.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Image = My.Resources.Resources.IpMech_03
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabStop = False
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnTriBall
        '
        Me.btnTriBall.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnTriBall, "btnTriBall")
        Me.btnTriBall.Image = My.Resources.Resources.IpMech_02
        Me.btnTriBall.Name = "btnTriBall"
        Me.btnTriBall.TabStop = False
        Me.btnTriBall.UseVisualStyleBackColor = True
        '
        'GroupLanding
        '
        Me.GroupLanding.Controls.Add(Me.Label40)
        Me.GroupLanding.Controls.Add(Me.txtLandingThickness)
        Me.GroupLanding.Controls.Add(Me.Label41)
        Me.GroupLanding.Controls.Add(Me.ToggleLandingNotLastStep)
        Me.GroupLanding.Controls.Add(Me.PicLanding)
        Me.GroupLanding.Controls.Add(Me.ComboLandOffset)
        Me.GroupLanding.Controls.Add(Me.lblOffsetX)
        Me.GroupLanding.Controls.Add(Me.lblOffset)
        Me.GroupLanding.Controls.Add(Me.txtLandOffset)
        Me.GroupLanding.Controls.Add(Me.Label18)
        Me.GroupLanding.Controls.Add(Me.Label19)
        Me.GroupLanding.Controls.Add(Me.txtLandingWidth)
        Me.GroupLanding.Controls.Add(Me.Label20)
        Me.GroupLanding.Controls.Add(Me.txtLandingDepth)
        Me.GroupLanding.Controls.Add(Me.Label21)
        Me.GroupLanding.Controls.Add(Me.ComboLandingType)
        Me.GroupLanding.Controls.Add(Me.Label17)
        Me.GroupLanding.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.GroupLanding, "GroupLanding")
        Me.GroupLanding.Name = "GroupLanding"
        Me.GroupLanding.TabStop = False
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'txtLandingThickness
        '
        resources.ApplyResources(Me.txtLandingThickness, "txtLandingThickness")
        Me.txtLandingThickness.Name = "txtLandingThickness"
        Me.txtLandingThickness.TabStop = False
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        '
        'ToggleLandingNotLastStep
        '
        resources.ApplyResources(Me.ToggleLandingNotLastStep, "ToggleLandingNotLastStep")
        Me.ToggleLandingNotLastStep.Checked = True
        Me.ToggleLandingNotLastStep.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToggleLandingNotLastStep.Name = "ToggleLandingNotLastStep"
        Me.ToggleLandingNotLastStep.UseVisualStyleBackColor = True
        '
        'PicLanding
        '
        resources.ApplyResources(Me.PicLanding, "PicLanding")
        Me.PicLanding.Name = "PicLanding"
        Me.PicLanding.TabStop = False
        '
        'ComboLandOffset
        '
        Me.ComboLandOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboLandOffset.FormattingEnabled = True
        Me.ComboLandOffset.Items.AddRange(New Object() {resources.GetString("ComboLandOffset.Items"), resources.GetString("ComboLandOffset.Items1"), resources.GetString("ComboLandOffset.Items2")})
        resources.ApplyResources(Me.ComboLandOffset, "ComboLandOffset")
        Me.ComboLandOffset.Name = "ComboLandOffset"
        '
        'lblOffsetX
        '
        resources.ApplyResources(Me.lblOffsetX, "lblOffsetX")
        Me.lblOffsetX.Name = "lblOffsetX"
        '
        'lblOffset
        '
        resources.ApplyResources(Me.lblOffset, "lblOffset")
        Me.lblOffset.Name = "lblOffset"
        '
        'txtLandOffset
        '
        resources.ApplyResources(Me.txtLandOffset, "txtLandOffset")
        Me.txtLandOffset.Name = "txtLandOffset"
        Me.txtLandOffset.TabStop = False
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'txtLandingWidth
        '
        resources.ApplyResources(Me.txtLandingWidth, "txtLandingWidth")
        Me.txtLandingWidth.Name = "txtLandingWidth"
        Me.txtLandingWidth.TabStop = False
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'txtLandingDepth
        '
        resources.ApplyResources(Me.txtLandingDepth, "txtLandingDepth")
        Me.txtLandingDepth.Name = "txtLandingDepth"
        Me.txtLandingDepth.TabStop = False
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'ComboLandingType
        '
        Me.ComboLandingType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboLandingType.FormattingEnabled = True
        Me.ComboLandingType.Items.AddRange(New Object() {resources.GetString("ComboLandingType.Items"), resources.GetString("ComboLandingType.Items1"), resources.GetString("ComboLandingType.Items2"), resources.GetString("ComboLandingType.Items3")})
        resources.ApplyResources(Me.ComboLandingType, "ComboLandingType")
        Me.ComboLandingType.Name = "ComboLandingType"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.dropBtnLandingElement)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.ToolViewLanding)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'dropBtnLandingElement
        '
        Me.dropBtnLandingElement.ImageSize = New System.Drawing.Size(0, 0)
        resources.ApplyResources(Me.dropBtnLandingElement, "dropBtnLandingElement")
        Me.dropBtnLandingElement.Name = "dropBtnLandingElement"
        Me.dropBtnLandingElement.PopupItemKey = "UltraListViewLanding"
        Me.dropBtnLandingElement.PopupItemProvider = Me.PopupContainerLanding
        Me.dropBtnLandingElement.Tag = "1"
        Me.dropBtnLandingElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.False
        '
        'PopupContainerLanding
        '
        Me.PopupContainerLanding.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerLanding.PopupControl = Me.UltraListViewLanding
        '
        'UltraListViewLanding
        '
        Appearance56.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Appearance56.ForegroundAlpha = Infragistics.Win.Alpha.Transparent
        Me.UltraListViewLanding.Appearance = Appearance56
        Me.UltraListViewLanding.ItemSettings.HideSelection = False
        Me.UltraListViewLanding.ItemSettings.HotTracking = True
        Appearance27.ForeColor = System.Drawing.Color.Black
        Me.UltraListViewLanding.ItemSettings.SelectedAppearance = Appearance27
        Me.UltraListViewLanding.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.Single
        resources.ApplyResources(Me.UltraListViewLanding, "UltraListViewLanding")
        Me.UltraListViewLanding.Name = "UltraListViewLanding"
        Me.UltraListViewLanding.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Tiles
        Me.UltraListViewLanding.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewLanding.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewLanding.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewLanding.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'ToolViewLanding
        '
        resources.ApplyResources(Me.ToolViewLanding, "ToolViewLanding")
        Me.ToolViewLanding.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewLanding.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton1})
        Me.ToolViewLanding.Name = "ToolViewLanding"
        Me.ToolViewLanding.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLandingListDetails, Me.tsLandingListIcons, Me.tsLandingListTiles})
        Me.ToolStripDropDownButton1.Image = My.Resources.Resources.attributes_display
        resources.ApplyResources(Me.ToolStripDropDownButton1, "ToolStripDropDownButton1")
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        '
        'tsLandingListDetails
        '
        Me.tsLandingListDetails.Image = My.Resources.Resources.application_view_detail
        Me.tsLandingListDetails.Name = "tsLandingListDetails"
        resources.ApplyResources(Me.tsLandingListDetails, "tsLandingListDetails")
        '
        'tsLandingListIcons
        '
        Me.tsLandingListIcons.Image = My.Resources.Resources.application_view_icons
        Me.tsLandingListIcons.Name = "tsLandingListIcons"
        resources.ApplyResources(Me.tsLandingListIcons, "tsLandingListIcons")
        '
        'tsLandingListTiles
        '
        Me.tsLandingListTiles.Image = My.Resources.Resources.application_view_tile
        Me.tsLandingListTiles.Name = "tsLandingListTiles"
        resources.ApplyResources(Me.tsLandingListTiles, "tsLandingListTiles")
        '
        'ToggleLanding
        '
        resources.ApplyResources(Me.ToggleLanding, "ToggleLanding")
        Me.ToggleLanding.Checked = True
        Me.ToggleLanding.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToggleLanding.Name = "ToggleLanding"
        Me.ToggleLanding.UseVisualStyleBackColor = True
        '
        'dlgLibSetting
        '
        Me.dlgLibSetting.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.dlgLibSetting, "dlgLibSetting")
        Me.dlgLibSetting.Image = My.Resources.Resources.folder_wrench
        Me.dlgLibSetting.Name = "dlgLibSetting"
        Me.dlgLibSetting.TabStop = False
        Me.dlgLibSetting.UseVisualStyleBackColor = True
        '
        'dlgSteelStairs
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dlgLibSetting)
        Me.Controls.Add(Me.GroupInfoClimb)
        Me.Controls.Add(Me.GroupStepParams)
        Me.Controls.Add(Me.dropBtnStepParams)
        Me.Controls.Add(Me.GroupLateralDim)
        Me.Controls.Add(Me.UltraListViewLaterals)
        Me.Controls.Add(Me.UltraListViewLanding)
        Me.Controls.Add(Me.ToggleLanding)
        Me.Controls.Add(Me.GroupLanding)
        Me.Controls.Add(Me.btnTriBall)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.UltraListViewSteps)
        Me.Controls.Add(Me.txtRealLength)
        Me.Controls.Add(Me.ToggleLaterals)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupLateral)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteelStairs"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupLateral.ResumeLayout(False)
        Me.GroupLateral.PerformLayout()
        Me.GroupLateralDim.ResumeLayout(False)
        Me.GroupLateralDim.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupLibLateral.ResumeLayout(False)
        Me.GroupLibLateral.PerformLayout()
        CType(Me.UltraListViewLaterals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolLateral.ResumeLayout(False)
        Me.ToolLateral.PerformLayout()
        CType(Me.UltraListViewSteps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupInfoClimb.ResumeLayout(False)
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupStepParams.ResumeLayout(False)
        Me.GroupStepParams.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ToolViewStep.ResumeLayout(False)
        Me.ToolViewStep.PerformLayout()
        Me.GroupLanding.ResumeLayout(False)
        Me.GroupLanding.PerformLayout()
        CType(Me.PicLanding, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.UltraListViewLanding, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewLanding.ResumeLayout(False)
        Me.ToolViewLanding.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
