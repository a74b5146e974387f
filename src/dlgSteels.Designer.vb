Partial Class dlgSteels
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo9 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Apply", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo10 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Apply and Exit", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo11 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Exit", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo12 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Info about this Tool...", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo8 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Calculate Length", Infragistics.Win.ToolTipImage.Info, "TriBall State", Infragistics.Win.DefaultableBoolean.[Default])
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraToolTipInfo7 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Enable/Disable the end cuttings", Infragistics.Win.ToolTipImage.Info, "End Cuttings", Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo5 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Enable/Disable TriBall when the dialog is closed", Infragistics.Win.ToolTipImage.Default, "TriBall", Infragistics.Win.DefaultableBoolean.[True])
        Dim UltraToolTipInfo2 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Cut Tollerance", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Add Trim Cut at the begin of the Steel", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Add Trim Cut at the end of the Steel", Infragistics.Win.ToolTipImage.Default, Nothing, Infragistics.Win.DefaultableBoolean.[Default])
        Dim UltraToolTipInfo1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Switch-on TriBall when a new Steel is placed", Infragistics.Win.ToolTipImage.Default, "TriBall", Infragistics.Win.DefaultableBoolean.[True])
        Dim UltraToolTipInfo6 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Enable/Disable TriBall", Infragistics.Win.ToolTipImage.Default, "BradeTo", Infragistics.Win.DefaultableBoolean.[Default])
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteels))
        Dim UltraToolTipInfo13 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.[Default])
        Me.dropBtnSteel = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopUpContainerSteels = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.GroupSteels = New System.Windows.Forms.GroupBox()
        Me.OptS18 = New System.Windows.Forms.RadioButton()
        Me.OptS17 = New System.Windows.Forms.RadioButton()
        Me.OptS16 = New System.Windows.Forms.RadioButton()
        Me.OptS15 = New System.Windows.Forms.RadioButton()
        Me.OptS14 = New System.Windows.Forms.RadioButton()
        Me.OptS12 = New System.Windows.Forms.RadioButton()
        Me.OptS13 = New System.Windows.Forms.RadioButton()
        Me.OptS11 = New System.Windows.Forms.RadioButton()
        Me.OptS10 = New System.Windows.Forms.RadioButton()
        Me.OptS9 = New System.Windows.Forms.RadioButton()
        Me.OptS8 = New System.Windows.Forms.RadioButton()
        Me.OptS6 = New System.Windows.Forms.RadioButton()
        Me.OptS5 = New System.Windows.Forms.RadioButton()
        Me.OptS4 = New System.Windows.Forms.RadioButton()
        Me.OptS3 = New System.Windows.Forms.RadioButton()
        Me.OptS2 = New System.Windows.Forms.RadioButton()
        Me.OptS1 = New System.Windows.Forms.RadioButton()
        Me.OptS7 = New System.Windows.Forms.RadioButton()
        Me.OptS0 = New System.Windows.Forms.RadioButton()
        Me.ComboNorma = New System.Windows.Forms.ComboBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabelDatFile = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabData = New System.Windows.Forms.TabControl()
        Me.TabPageBOM = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtUserNamePrefix = New System.Windows.Forms.TextBox()
        Me.ComboPartName = New System.Windows.Forms.ComboBox()
        Me.ToggleUserNamePrefix = New System.Windows.Forms.CheckBox()
        Me.txtDescr = New System.Windows.Forms.TextBox()
        Me.txtBOMPrefix = New System.Windows.Forms.TextBox()
        Me.txtPN = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblPN = New System.Windows.Forms.Label()
        Me.ComboPNMode = New System.Windows.Forms.ComboBox()
        Me.ToggleBOM = New System.Windows.Forms.CheckBox()
        Me.TogglePNPrefix = New System.Windows.Forms.CheckBox()
        Me.TabPageCustom = New System.Windows.Forms.TabPage()
        Me.ComboCustomTitles = New System.Windows.Forms.ComboBox()
        Me.ComboCustomValues = New System.Windows.Forms.ComboBox()
        Me.GridCustom = New System.Windows.Forms.DataGridView()
        Me.GroupData = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboRound = New System.Windows.Forms.ComboBox()
        Me.lblThicknessNotFound = New System.Windows.Forms.Label()
        Me.lblCodeNotFound = New System.Windows.Forms.Label()
        Me.btnCalcLen = New System.Windows.Forms.Button()
        Me.txtLength = New System.Windows.Forms.TextBox()
        Me.ComboMaterial = New System.Windows.Forms.ComboBox()
        Me.ComboThickness = New System.Windows.Forms.ComboBox()
        Me.ComboMeasure = New System.Windows.Forms.ComboBox()
        Me.ComboNormative = New System.Windows.Forms.ComboBox()
        Me.lblLen = New System.Windows.Forms.Label()
        Me.lblMaterial = New System.Windows.Forms.Label()
        Me.lblTh = New System.Windows.Forms.Label()
        Me.lblMeasure = New System.Windows.Forms.Label()
        Me.lblNorme = New System.Windows.Forms.Label()
        Me.dropBtnEnds = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopupContainerEnds = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.GroupEnds = New System.Windows.Forms.GroupBox()
        Me.ToggleEnds = New System.Windows.Forms.CheckBox()
        Me.OptPosTop = New System.Windows.Forms.RadioButton()
        Me.OptPosLat = New System.Windows.Forms.RadioButton()
        Me.btnRot2 = New System.Windows.Forms.Button()
        Me.btnRot1 = New System.Windows.Forms.Button()
        Me.lblAngleE = New System.Windows.Forms.Label()
        Me.lblAngleS = New System.Windows.Forms.Label()
        Me.txtAngleEnd = New System.Windows.Forms.TextBox()
        Me.txtAngleStart = New System.Windows.Forms.TextBox()
        Me.ComboOrientEnd = New System.Windows.Forms.ComboBox()
        Me.ToggleEndSection = New System.Windows.Forms.CheckBox()
        Me.ComboOrientStart = New System.Windows.Forms.ComboBox()
        Me.ToggleStartSection = New System.Windows.Forms.CheckBox()
        Me.ToggleCreateJTAttach = New System.Windows.Forms.CheckBox()
        Me.UltraToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.ToggleTriBallOnExit = New System.Windows.Forms.CheckBox()
        Me.txtCutToll = New System.Windows.Forms.TextBox()
        Me.ToggleCutStart = New System.Windows.Forms.CheckBox()
        Me.ToggleCutEnd = New System.Windows.Forms.CheckBox()
        Me.ToggleTriBallOnStart = New System.Windows.Forms.CheckBox()
        Me.btnTriBall = New System.Windows.Forms.Button()
        Me.PanelLicExpired = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblLicExpired = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnTop = New System.Windows.Forms.Button()
        Me.BtnTop1 = New System.Windows.Forms.Button()
        Me.btnTop2 = New System.Windows.Forms.Button()
        Me.lblCutToll = New System.Windows.Forms.Label()
        Me.TogglePlaceAlongWire = New System.Windows.Forms.CheckBox()
        Me.ComboEditMode = New System.Windows.Forms.ComboBox()
        Me.GroupSteels.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.TabData.SuspendLayout()
        Me.TabPageBOM.SuspendLayout()
        Me.TabPageCustom.SuspendLayout()
        CType(Me.GridCustom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupData.SuspendLayout()
        Me.GroupEnds.SuspendLayout()
        Me.PanelLicExpired.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dropBtnSteel
        '
        Appearance5.BackColor = System.Drawing.Color.Transparent
        Appearance5.BackColor2 = System.Drawing.Color.Transparent
        Appearance5.Image = "profilati 01.png"
        Me.dropBtnSteel.Appearance = Appearance5
        Me.dropBtnSteel.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonSoftFlat
        Me.ErrorProvider.SetIconAlignment(Me.dropBtnSteel, CType(resources.GetObject("dropBtnSteel.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dropBtnSteel.ImageSize = New System.Drawing.Size(43, 43)
        resources.ApplyResources(Me.dropBtnSteel, "dropBtnSteel")
        Me.dropBtnSteel.Name = "dropBtnSteel"
        Me.dropBtnSteel.PopupItemKey = "GroupSteels"
        Me.dropBtnSteel.PopupItemProvider = Me.PopUpContainerSteels
        Me.dropBtnSteel.ShowOutline = False
        Me.dropBtnSteel.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.Button
        Me.dropBtnSteel.Tag = "1"
        Me.dropBtnSteel.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PopUpContainerSteels
        '
        Me.PopUpContainerSteels.PopupControl = Me.GroupSteels
        '
        'GroupSteels
        '
        Me.GroupSteels.Controls.Add(Me.OptS18)
        Me.GroupSteels.Controls.Add(Me.OptS17)
        Me.GroupSteels.Controls.Add(Me.OptS16)
        Me.GroupSteels.Controls.Add(Me.OptS15)
        Me.GroupSteels.Controls.Add(Me.OptS14)
        Me.GroupSteels.Controls.Add(Me.OptS12)
        Me.GroupSteels.Controls.Add(Me.OptS13)
        Me.GroupSteels.Controls.Add(Me.OptS11)
        Me.GroupSteels.Controls.Add(Me.OptS10)
        Me.GroupSteels.Controls.Add(Me.OptS9)
        Me.GroupSteels.Controls.Add(Me.OptS8)
        Me.GroupSteels.Controls.Add(Me.OptS6)
        Me.GroupSteels.Controls.Add(Me.OptS5)
        Me.GroupSteels.Controls.Add(Me.OptS4)
        Me.GroupSteels.Controls.Add(Me.OptS3)
        Me.GroupSteels.Controls.Add(Me.OptS2)
        Me.GroupSteels.Controls.Add(Me.OptS1)
        Me.GroupSteels.Controls.Add(Me.OptS7)
        Me.GroupSteels.Controls.Add(Me.OptS0)
        Me.ErrorProvider.SetIconAlignment(Me.GroupSteels, CType(resources.GetObject("GroupSteels.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.GroupSteels, "GroupSteels")
        Me.GroupSteels.Name = "GroupSteels"
        Me.GroupSteels.TabStop = False
        '
        'OptS18
        '
        resources.ApplyResources(Me.OptS18, "OptS18")
        Me.OptS18.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS18, CType(resources.GetObject("OptS18.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS18.Image = My.Resources.Resources.profilati_019
        Me.OptS18.Name = "OptS18"
        Me.OptS18.Tag = "19"
        Me.OptS18.UseVisualStyleBackColor = True
        '
        'OptS17
        '
        resources.ApplyResources(Me.OptS17, "OptS17")
        Me.OptS17.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS17, CType(resources.GetObject("OptS17.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS17.Image = My.Resources.Resources.profilati_018
        Me.OptS17.Name = "OptS17"
        Me.OptS17.Tag = "18"
        Me.OptS17.UseVisualStyleBackColor = True
        '
        'OptS16
        '
        resources.ApplyResources(Me.OptS16, "OptS16")
        Me.OptS16.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS16, CType(resources.GetObject("OptS16.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS16.Image = My.Resources.Resources.profilati_017
        Me.OptS16.Name = "OptS16"
        Me.OptS16.Tag = "17"
        Me.OptS16.UseVisualStyleBackColor = True
        '
        'OptS15
        '
        resources.ApplyResources(Me.OptS15, "OptS15")
        Me.OptS15.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS15, CType(resources.GetObject("OptS15.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS15.Image = My.Resources.Resources.profilati_016
        Me.OptS15.Name = "OptS15"
        Me.OptS15.Tag = "16"
        Me.OptS15.UseVisualStyleBackColor = True
        '
        'OptS14
        '
        resources.ApplyResources(Me.OptS14, "OptS14")
        Me.OptS14.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS14, CType(resources.GetObject("OptS14.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS14.Image = My.Resources.Resources.profilati_015
        Me.OptS14.Name = "OptS14"
        Me.OptS14.Tag = "15"
        Me.OptS14.UseVisualStyleBackColor = True
        '
        'OptS12
        '
        resources.ApplyResources(Me.OptS12, "OptS12")
        Me.OptS12.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS12, CType(resources.GetObject("OptS12.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS12.Image = My.Resources.Resources.profilati_013
        Me.OptS12.Name = "OptS12"
        Me.OptS12.Tag = "13"
        Me.OptS12.UseVisualStyleBackColor = True
        '
        'OptS13
        '
        resources.ApplyResources(Me.OptS13, "OptS13")
        Me.OptS13.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS13, CType(resources.GetObject("OptS13.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS13.Image = My.Resources.Resources.profilati_014
        Me.OptS13.Name = "OptS13"
        Me.OptS13.Tag = "14"
        Me.OptS13.UseVisualStyleBackColor = True
        '
        'OptS11
        '
        resources.ApplyResources(Me.OptS11, "OptS11")
        Me.OptS11.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS11, CType(resources.GetObject("OptS11.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS11.Image = My.Resources.Resources.profilati_012
        Me.OptS11.Name = "OptS11"
        Me.OptS11.Tag = "12"
        Me.OptS11.UseVisualStyleBackColor = True
        '
        'OptS10
        '
        resources.ApplyResources(Me.OptS10, "OptS10")
        Me.OptS10.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS10, CType(resources.GetObject("OptS10.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS10.Image = My.Resources.Resources.profilati_011
        Me.OptS10.Name = "OptS10"
        Me.OptS10.Tag = "11"
        Me.OptS10.UseVisualStyleBackColor = True
        '
        'OptS9
        '
        resources.ApplyResources(Me.OptS9, "OptS9")
        Me.OptS9.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS9, CType(resources.GetObject("OptS9.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS9.Image = My.Resources.Resources.profilati_010
        Me.OptS9.Name = "OptS9"
        Me.OptS9.Tag = "10"
        Me.OptS9.UseVisualStyleBackColor = True
        '
        'OptS8
        '
        resources.ApplyResources(Me.OptS8, "OptS8")
        Me.OptS8.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS8, CType(resources.GetObject("OptS8.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS8.Image = My.Resources.Resources.profilati_009
        Me.OptS8.Name = "OptS8"
        Me.OptS8.Tag = "9"
        Me.OptS8.UseVisualStyleBackColor = True
        '
        'OptS6
        '
        resources.ApplyResources(Me.OptS6, "OptS6")
        Me.OptS6.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS6, CType(resources.GetObject("OptS6.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS6.Image = My.Resources.Resources.profilati_07
        Me.OptS6.Name = "OptS6"
        Me.OptS6.Tag = "7"
        Me.OptS6.UseVisualStyleBackColor = True
        '
        'OptS5
        '
        resources.ApplyResources(Me.OptS5, "OptS5")
        Me.OptS5.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS5, CType(resources.GetObject("OptS5.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS5.Image = My.Resources.Resources.profilati_06
        Me.OptS5.Name = "OptS5"
        Me.OptS5.Tag = "6"
        Me.OptS5.UseVisualStyleBackColor = True
        '
        'OptS4
        '
        resources.ApplyResources(Me.OptS4, "OptS4")
        Me.OptS4.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS4, CType(resources.GetObject("OptS4.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS4.Image = My.Resources.Resources.profilati_05
        Me.OptS4.Name = "OptS4"
        Me.OptS4.Tag = "5"
        Me.OptS4.UseVisualStyleBackColor = True
        '
        'OptS3
        '
        resources.ApplyResources(Me.OptS3, "OptS3")
        Me.OptS3.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS3, CType(resources.GetObject("OptS3.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS3.Image = My.Resources.Resources.profilati_04
        Me.OptS3.Name = "OptS3"
        Me.OptS3.Tag = "4"
        Me.OptS3.UseVisualStyleBackColor = True
        '
        'OptS2
        '
        resources.ApplyResources(Me.OptS2, "OptS2")
        Me.OptS2.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS2, CType(resources.GetObject("OptS2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS2.Image = My.Resources.Resources.profilati_03
        Me.OptS2.Name = "OptS2"
        Me.OptS2.Tag = "3"
        Me.OptS2.UseVisualStyleBackColor = True
        '
        'OptS1
        '
        resources.ApplyResources(Me.OptS1, "OptS1")
        Me.OptS1.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS1, CType(resources.GetObject("OptS1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS1.Image = My.Resources.Resources.profilati_02
        Me.OptS1.Name = "OptS1"
        Me.OptS1.Tag = "2"
        Me.OptS1.UseVisualStyleBackColor = True
        '
        'OptS7
        '
        resources.ApplyResources(Me.OptS7, "OptS7")
        Me.OptS7.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS7, CType(resources.GetObject("OptS7.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS7.Image = My.Resources.Resources.profilati_008
        Me.OptS7.Name = "OptS7"
        Me.OptS7.Tag = "8"
        Me.OptS7.UseVisualStyleBackColor = True
        '
        'OptS0
        '
        resources.ApplyResources(Me.OptS0, "OptS0")
        Me.OptS0.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptS0, CType(resources.GetObject("OptS0.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptS0.Image = My.Resources.Resources.profilati_01
        Me.OptS0.Name = "OptS0"
        Me.OptS0.Tag = "1"
        Me.OptS0.UseVisualStyleBackColor = True
        '
        'ComboNorma
        '
        Me.ComboNorma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboNorma.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboNorma, CType(resources.GetObject("ComboNorma.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboNorma, "ComboNorma")
        Me.ComboNorma.Name = "ComboNorma"
        '
        'btnApply
        '
        Me.btnApply.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.ErrorProvider.SetIconAlignment(Me.btnApply, CType(resources.GetObject("btnApply.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnApply.Image = My.Resources.Resources.IpMech_03
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabStop = False
        resources.ApplyResources(UltraToolTipInfo9, "UltraToolTipInfo9")
        Me.UltraToolTipManager.SetUltraToolTip(Me.btnApply, UltraToolTipInfo9)
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.ErrorProvider.SetIconAlignment(Me.btnOk, CType(resources.GetObject("btnOk.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnOk.Image = My.Resources.Resources.IpMech_04
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabStop = False
        resources.ApplyResources(UltraToolTipInfo10, "UltraToolTipInfo10")
        Me.UltraToolTipManager.SetUltraToolTip(Me.btnOk, UltraToolTipInfo10)
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.ErrorProvider.SetIconAlignment(Me.btnCancel, CType(resources.GetObject("btnCancel.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnCancel.Image = My.Resources.Resources.IpMech_05
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabStop = False
        resources.ApplyResources(UltraToolTipInfo11, "UltraToolTipInfo11")
        Me.UltraToolTipManager.SetUltraToolTip(Me.btnCancel, UltraToolTipInfo11)
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnInfo
        '
        Me.btnInfo.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.ErrorProvider.SetIconAlignment(Me.btnInfo, CType(resources.GetObject("btnInfo.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnInfo.Image = My.Resources.Resources.IpMech_06
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.TabStop = False
        resources.ApplyResources(UltraToolTipInfo12, "UltraToolTipInfo12")
        Me.UltraToolTipManager.SetUltraToolTip(Me.btnInfo, UltraToolTipInfo12)
        Me.btnInfo.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.ErrorProvider.SetIconAlignment(Me.StatusStrip, CType(resources.GetObject("StatusStrip.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusLabelDatFile})
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.ShowItemToolTips = True
        '
        'StatusLabel
        '
        Me.StatusLabel.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.StatusLabel.Image = My.Resources.Resources.EditTable
        resources.ApplyResources(Me.StatusLabel, "StatusLabel")
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Spring = True
        '
        'StatusLabelDatFile
        '
        Me.StatusLabelDatFile.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabelDatFile.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.StatusLabelDatFile.Image = My.Resources.Resources.EditTable
        Me.StatusLabelDatFile.Name = "StatusLabelDatFile"
        resources.ApplyResources(Me.StatusLabelDatFile, "StatusLabelDatFile")
        '
        'TabData
        '
        Me.TabData.Controls.Add(Me.TabPageBOM)
        Me.TabData.Controls.Add(Me.TabPageCustom)
        Me.ErrorProvider.SetIconAlignment(Me.TabData, CType(resources.GetObject("TabData.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.TabData, "TabData")
        Me.TabData.Name = "TabData"
        Me.TabData.SelectedIndex = 0
        '
        'TabPageBOM
        '
        Me.TabPageBOM.BackColor = System.Drawing.Color.Transparent
        Me.TabPageBOM.Controls.Add(Me.Label1)
        Me.TabPageBOM.Controls.Add(Me.txtUserNamePrefix)
        Me.TabPageBOM.Controls.Add(Me.ComboPartName)
        Me.TabPageBOM.Controls.Add(Me.ToggleUserNamePrefix)
        Me.TabPageBOM.Controls.Add(Me.txtDescr)
        Me.TabPageBOM.Controls.Add(Me.txtBOMPrefix)
        Me.TabPageBOM.Controls.Add(Me.txtPN)
        Me.TabPageBOM.Controls.Add(Me.lblDescription)
        Me.TabPageBOM.Controls.Add(Me.lblPN)
        Me.TabPageBOM.Controls.Add(Me.ComboPNMode)
        Me.TabPageBOM.Controls.Add(Me.ToggleBOM)
        Me.TabPageBOM.Controls.Add(Me.TogglePNPrefix)
        ' Mono's ErrorProvider cannot put its icon in a TabControl and throws for a tab page.
        Try
            Me.ErrorProvider.SetIconAlignment(Me.TabPageBOM, CType(resources.GetObject("TabPageBOM.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Catch ex As Exception
        End Try
        resources.ApplyResources(Me.TabPageBOM, "TabPageBOM")
        Me.TabPageBOM.Name = "TabPageBOM"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Name = "Label1"
        '
        'txtUserNamePrefix
        '
        resources.ApplyResources(Me.txtUserNamePrefix, "txtUserNamePrefix")
        Me.ErrorProvider.SetIconAlignment(Me.txtUserNamePrefix, CType(resources.GetObject("txtUserNamePrefix.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.txtUserNamePrefix.Name = "txtUserNamePrefix"
        '
        'ComboPartName
        '
        Me.ComboPartName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPartName.DropDownWidth = 250
        Me.ComboPartName.FormattingEnabled = True
        Me.ComboPartName.Items.AddRange(New Object() {resources.GetString("ComboPartName.Items"), resources.GetString("ComboPartName.Items1"), resources.GetString("ComboPartName.Items2")})
        resources.ApplyResources(Me.ComboPartName, "ComboPartName")
        Me.ComboPartName.Name = "ComboPartName"
        '
        'ToggleUserNamePrefix
        '
        resources.ApplyResources(Me.ToggleUserNamePrefix, "ToggleUserNamePrefix")
        Me.ToggleUserNamePrefix.BackColor = System.Drawing.Color.Transparent
        Me.ErrorProvider.SetIconAlignment(Me.ToggleUserNamePrefix, CType(resources.GetObject("ToggleUserNamePrefix.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleUserNamePrefix.Name = "ToggleUserNamePrefix"
        Me.ToggleUserNamePrefix.UseVisualStyleBackColor = False
        '
        'txtDescr
        '
        Me.txtDescr.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.txtDescr, "txtDescr")
        Me.ErrorProvider.SetIconAlignment(Me.txtDescr, CType(resources.GetObject("txtDescr.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.txtDescr.Name = "txtDescr"
        '
        'txtBOMPrefix
        '
        resources.ApplyResources(Me.txtBOMPrefix, "txtBOMPrefix")
        Me.ErrorProvider.SetIconAlignment(Me.txtBOMPrefix, CType(resources.GetObject("txtBOMPrefix.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.txtBOMPrefix.Name = "txtBOMPrefix"
        '
        'txtPN
        '
        Me.txtPN.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.txtPN, "txtPN")
        Me.ErrorProvider.SetIconAlignment(Me.txtPN, CType(resources.GetObject("txtPN.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.txtPN.Name = "txtPN"
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.ErrorProvider.SetIconAlignment(Me.lblDescription, CType(resources.GetObject("lblDescription.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblDescription.Name = "lblDescription"
        '
        'lblPN
        '
        resources.ApplyResources(Me.lblPN, "lblPN")
        Me.lblPN.BackColor = System.Drawing.Color.Transparent
        Me.ErrorProvider.SetIconAlignment(Me.lblPN, CType(resources.GetObject("lblPN.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblPN.Name = "lblPN"
        '
        'ComboPNMode
        '
        Me.ComboPNMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPNMode.DropDownWidth = 220
        Me.ComboPNMode.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboPNMode, CType(resources.GetObject("ComboPNMode.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboPNMode, "ComboPNMode")
        Me.ComboPNMode.Name = "ComboPNMode"
        '
        'ToggleBOM
        '
        resources.ApplyResources(Me.ToggleBOM, "ToggleBOM")
        Me.ToggleBOM.BackColor = System.Drawing.Color.Transparent
        Me.ErrorProvider.SetIconAlignment(Me.ToggleBOM, CType(resources.GetObject("ToggleBOM.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleBOM.Name = "ToggleBOM"
        Me.ToggleBOM.UseVisualStyleBackColor = False
        '
        'TogglePNPrefix
        '
        resources.ApplyResources(Me.TogglePNPrefix, "TogglePNPrefix")
        Me.TogglePNPrefix.BackColor = System.Drawing.Color.Transparent
        Me.ErrorProvider.SetIconAlignment(Me.TogglePNPrefix, CType(resources.GetObject("TogglePNPrefix.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.TogglePNPrefix.Name = "TogglePNPrefix"
        Me.TogglePNPrefix.UseVisualStyleBackColor = False
        '
        'TabPageCustom
        '
        Me.TabPageCustom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPageCustom.Controls.Add(Me.ComboCustomTitles)
        Me.TabPageCustom.Controls.Add(Me.ComboCustomValues)
        Me.TabPageCustom.Controls.Add(Me.GridCustom)
        ' Mono's ErrorProvider cannot put its icon in a TabControl and throws for a tab page.
        Try
            Me.ErrorProvider.SetIconAlignment(Me.TabPageCustom, CType(resources.GetObject("TabPageCustom.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Catch ex As Exception
        End Try
        resources.ApplyResources(Me.TabPageCustom, "TabPageCustom")
        Me.TabPageCustom.Name = "TabPageCustom"
        Me.TabPageCustom.UseVisualStyleBackColor = True
        '
        'ComboCustomTitles
        '
        Me.ComboCustomTitles.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboCustomTitles, CType(resources.GetObject("ComboCustomTitles.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboCustomTitles, "ComboCustomTitles")
        Me.ComboCustomTitles.Name = "ComboCustomTitles"
        '
        'ComboCustomValues
        '
        Me.ComboCustomValues.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboCustomValues, CType(resources.GetObject("ComboCustomValues.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboCustomValues, "ComboCustomValues")
        Me.ComboCustomValues.Name = "ComboCustomValues"
        '
        'GridCustom
        '
        Me.GridCustom.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ErrorProvider.SetIconAlignment(Me.GridCustom, CType(resources.GetObject("GridCustom.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.GridCustom, "GridCustom")
        Me.GridCustom.Name = "GridCustom"
        '
        'GroupData
        '
        Me.GroupData.Controls.Add(Me.Label3)
        Me.GroupData.Controls.Add(Me.ComboRound)
        Me.GroupData.Controls.Add(Me.lblThicknessNotFound)
        Me.GroupData.Controls.Add(Me.lblCodeNotFound)
        Me.GroupData.Controls.Add(Me.btnCalcLen)
        Me.GroupData.Controls.Add(Me.txtLength)
        Me.GroupData.Controls.Add(Me.ComboMaterial)
        Me.GroupData.Controls.Add(Me.ComboThickness)
        Me.GroupData.Controls.Add(Me.ComboMeasure)
        Me.GroupData.Controls.Add(Me.ComboNormative)
        Me.GroupData.Controls.Add(Me.lblLen)
        Me.GroupData.Controls.Add(Me.lblMaterial)
        Me.GroupData.Controls.Add(Me.lblTh)
        Me.GroupData.Controls.Add(Me.lblMeasure)
        Me.GroupData.Controls.Add(Me.lblNorme)
        Me.ErrorProvider.SetIconAlignment(Me.GroupData, CType(resources.GetObject("GroupData.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.GroupData, "GroupData")
        Me.GroupData.Name = "GroupData"
        Me.GroupData.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.ErrorProvider.SetIconAlignment(Me.Label3, CType(resources.GetObject("Label3.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.Label3.Name = "Label3"
        '
        'ComboRound
        '
        Me.ComboRound.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboRound.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboRound, CType(resources.GetObject("ComboRound.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ComboRound.Items.AddRange(New Object() {resources.GetString("ComboRound.Items"), resources.GetString("ComboRound.Items1"), resources.GetString("ComboRound.Items2"), resources.GetString("ComboRound.Items3"), resources.GetString("ComboRound.Items4"), resources.GetString("ComboRound.Items5"), resources.GetString("ComboRound.Items6"), resources.GetString("ComboRound.Items7")})
        resources.ApplyResources(Me.ComboRound, "ComboRound")
        Me.ComboRound.Name = "ComboRound"
        '
        'lblThicknessNotFound
        '
        Me.lblThicknessNotFound.ForeColor = System.Drawing.Color.Red
        Me.ErrorProvider.SetIconAlignment(Me.lblThicknessNotFound, CType(resources.GetObject("lblThicknessNotFound.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.lblThicknessNotFound, "lblThicknessNotFound")
        Me.lblThicknessNotFound.Name = "lblThicknessNotFound"
        '
        'lblCodeNotFound
        '
        Me.lblCodeNotFound.ForeColor = System.Drawing.Color.Red
        Me.ErrorProvider.SetIconAlignment(Me.lblCodeNotFound, CType(resources.GetObject("lblCodeNotFound.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.lblCodeNotFound, "lblCodeNotFound")
        Me.lblCodeNotFound.Name = "lblCodeNotFound"
        '
        'btnCalcLen
        '
        Me.btnCalcLen.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnCalcLen, "btnCalcLen")
        Me.ErrorProvider.SetIconAlignment(Me.btnCalcLen, CType(resources.GetObject("btnCalcLen.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnCalcLen.Image = My.Resources.Resources.tb04b_wizard
        Me.btnCalcLen.Name = "btnCalcLen"
        UltraToolTipInfo8.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        resources.ApplyResources(UltraToolTipInfo8, "UltraToolTipInfo8")
        Me.UltraToolTipManager.SetUltraToolTip(Me.btnCalcLen, UltraToolTipInfo8)
        Me.btnCalcLen.UseVisualStyleBackColor = True
        '
        'txtLength
        '
        Me.ErrorProvider.SetIconAlignment(Me.txtLength, CType(resources.GetObject("txtLength.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.txtLength, "txtLength")
        Me.txtLength.Name = "txtLength"
        '
        'ComboMaterial
        '
        Me.ComboMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMaterial.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboMaterial, CType(resources.GetObject("ComboMaterial.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboMaterial, "ComboMaterial")
        Me.ComboMaterial.Name = "ComboMaterial"
        '
        'ComboThickness
        '
        Me.ComboThickness.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboThickness.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboThickness, CType(resources.GetObject("ComboThickness.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboThickness, "ComboThickness")
        Me.ComboThickness.Name = "ComboThickness"
        '
        'ComboMeasure
        '
        Me.ComboMeasure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMeasure.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboMeasure, CType(resources.GetObject("ComboMeasure.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboMeasure, "ComboMeasure")
        Me.ComboMeasure.Name = "ComboMeasure"
        '
        'ComboNormative
        '
        Me.ComboNormative.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboNormative.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboNormative, CType(resources.GetObject("ComboNormative.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.ComboNormative, "ComboNormative")
        Me.ComboNormative.Name = "ComboNormative"
        '
        'lblLen
        '
        resources.ApplyResources(Me.lblLen, "lblLen")
        Me.ErrorProvider.SetIconAlignment(Me.lblLen, CType(resources.GetObject("lblLen.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblLen.Name = "lblLen"
        '
        'lblMaterial
        '
        resources.ApplyResources(Me.lblMaterial, "lblMaterial")
        Me.ErrorProvider.SetIconAlignment(Me.lblMaterial, CType(resources.GetObject("lblMaterial.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblMaterial.Name = "lblMaterial"
        '
        'lblTh
        '
        resources.ApplyResources(Me.lblTh, "lblTh")
        Me.ErrorProvider.SetIconAlignment(Me.lblTh, CType(resources.GetObject("lblTh.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblTh.Name = "lblTh"
        '
        'lblMeasure
        '
        resources.ApplyResources(Me.lblMeasure, "lblMeasure")
        Me.ErrorProvider.SetIconAlignment(Me.lblMeasure, CType(resources.GetObject("lblMeasure.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblMeasure.Name = "lblMeasure"
        '
        'lblNorme
        '
        resources.ApplyResources(Me.lblNorme, "lblNorme")
        Me.ErrorProvider.SetIconAlignment(Me.lblNorme, CType(resources.GetObject("lblNorme.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblNorme.Name = "lblNorme"
        '
        'dropBtnEnds
        '
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.BackColor2 = System.Drawing.Color.Transparent
        Appearance1.Image = My.Resources.Resources.taglio
        Me.dropBtnEnds.Appearance = Appearance1
        Me.dropBtnEnds.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonSoftFlat
        Me.ErrorProvider.SetIconAlignment(Me.dropBtnEnds, CType(resources.GetObject("dropBtnEnds.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.dropBtnEnds.ImageSize = New System.Drawing.Size(60, 41)
        resources.ApplyResources(Me.dropBtnEnds, "dropBtnEnds")
        Me.dropBtnEnds.Name = "dropBtnEnds"
        Me.dropBtnEnds.PopupItemKey = "GroupEnds"
        Me.dropBtnEnds.PopupItemProvider = Me.PopupContainerEnds
        Me.dropBtnEnds.ShowOutline = False
        Me.dropBtnEnds.Style = Infragistics.Win.Misc.SplitButtonDisplayStyle.Button
        Me.dropBtnEnds.Tag = "1"
        UltraToolTipInfo7.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        resources.ApplyResources(UltraToolTipInfo7, "UltraToolTipInfo7")
        Me.UltraToolTipManager.SetUltraToolTip(Me.dropBtnEnds, UltraToolTipInfo7)
        Me.dropBtnEnds.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PopupContainerEnds
        '
        Me.PopupContainerEnds.PopupControl = Me.GroupEnds
        '
        'GroupEnds
        '
        Me.GroupEnds.Controls.Add(Me.ToggleEnds)
        Me.GroupEnds.Controls.Add(Me.OptPosTop)
        Me.GroupEnds.Controls.Add(Me.OptPosLat)
        Me.GroupEnds.Controls.Add(Me.btnRot2)
        Me.GroupEnds.Controls.Add(Me.btnRot1)
        Me.GroupEnds.Controls.Add(Me.lblAngleE)
        Me.GroupEnds.Controls.Add(Me.lblAngleS)
        Me.GroupEnds.Controls.Add(Me.txtAngleEnd)
        Me.GroupEnds.Controls.Add(Me.txtAngleStart)
        Me.GroupEnds.Controls.Add(Me.ComboOrientEnd)
        Me.GroupEnds.Controls.Add(Me.ToggleEndSection)
        Me.GroupEnds.Controls.Add(Me.ComboOrientStart)
        Me.GroupEnds.Controls.Add(Me.ToggleStartSection)
        Me.ErrorProvider.SetIconAlignment(Me.GroupEnds, CType(resources.GetObject("GroupEnds.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.GroupEnds, "GroupEnds")
        Me.GroupEnds.Name = "GroupEnds"
        Me.GroupEnds.TabStop = False
        '
        'ToggleEnds
        '
        resources.ApplyResources(Me.ToggleEnds, "ToggleEnds")
        Me.ToggleEnds.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.ToggleEnds, CType(resources.GetObject("ToggleEnds.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleEnds.Image = My.Resources.Resources.stock_refresh
        Me.ToggleEnds.Name = "ToggleEnds"
        Me.ToggleEnds.UseVisualStyleBackColor = True
        '
        'OptPosTop
        '
        resources.ApplyResources(Me.OptPosTop, "OptPosTop")
        Me.OptPosTop.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptPosTop, CType(resources.GetObject("OptPosTop.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptPosTop.Image = My.Resources.Resources.Up32
        Me.OptPosTop.Name = "OptPosTop"
        Me.OptPosTop.Tag = "0"
        Me.OptPosTop.UseVisualStyleBackColor = True
        '
        'OptPosLat
        '
        resources.ApplyResources(Me.OptPosLat, "OptPosLat")
        Me.OptPosLat.Checked = True
        Me.OptPosLat.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.OptPosLat, CType(resources.GetObject("OptPosLat.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.OptPosLat.Image = My.Resources.Resources.Inc32
        Me.OptPosLat.Name = "OptPosLat"
        Me.OptPosLat.TabStop = True
        Me.OptPosLat.Tag = "0"
        Me.OptPosLat.UseVisualStyleBackColor = True
        '
        'btnRot2
        '
        resources.ApplyResources(Me.btnRot2, "btnRot2")
        Me.btnRot2.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.btnRot2, CType(resources.GetObject("btnRot2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnRot2.Name = "btnRot2"
        Me.btnRot2.UseVisualStyleBackColor = True
        '
        'btnRot1
        '
        resources.ApplyResources(Me.btnRot1, "btnRot1")
        Me.btnRot1.FlatAppearance.BorderSize = 0
        Me.ErrorProvider.SetIconAlignment(Me.btnRot1, CType(resources.GetObject("btnRot1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnRot1.Name = "btnRot1"
        Me.btnRot1.UseVisualStyleBackColor = True
        '
        'lblAngleE
        '
        resources.ApplyResources(Me.lblAngleE, "lblAngleE")
        Me.ErrorProvider.SetIconAlignment(Me.lblAngleE, CType(resources.GetObject("lblAngleE.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblAngleE.Name = "lblAngleE"
        '
        'lblAngleS
        '
        resources.ApplyResources(Me.lblAngleS, "lblAngleS")
        Me.ErrorProvider.SetIconAlignment(Me.lblAngleS, CType(resources.GetObject("lblAngleS.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblAngleS.Name = "lblAngleS"
        '
        'txtAngleEnd
        '
        resources.ApplyResources(Me.txtAngleEnd, "txtAngleEnd")
        Me.ErrorProvider.SetIconAlignment(Me.txtAngleEnd, CType(resources.GetObject("txtAngleEnd.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.txtAngleEnd.Name = "txtAngleEnd"
        '
        'txtAngleStart
        '
        resources.ApplyResources(Me.txtAngleStart, "txtAngleStart")
        Me.ErrorProvider.SetIconAlignment(Me.txtAngleStart, CType(resources.GetObject("txtAngleStart.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.txtAngleStart.Name = "txtAngleStart"
        '
        'ComboOrientEnd
        '
        Me.ComboOrientEnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.ComboOrientEnd, "ComboOrientEnd")
        Me.ComboOrientEnd.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboOrientEnd, CType(resources.GetObject("ComboOrientEnd.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ComboOrientEnd.Name = "ComboOrientEnd"
        '
        'ToggleEndSection
        '
        resources.ApplyResources(Me.ToggleEndSection, "ToggleEndSection")
        Me.ErrorProvider.SetIconAlignment(Me.ToggleEndSection, CType(resources.GetObject("ToggleEndSection.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleEndSection.Name = "ToggleEndSection"
        Me.ToggleEndSection.UseVisualStyleBackColor = True
        '
        'ComboOrientStart
        '
        Me.ComboOrientStart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.ComboOrientStart, "ComboOrientStart")
        Me.ComboOrientStart.FormattingEnabled = True
        Me.ErrorProvider.SetIconAlignment(Me.ComboOrientStart, CType(resources.GetObject("ComboOrientStart.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ComboOrientStart.Name = "ComboOrientStart"
        '
        'ToggleStartSection
        '
        resources.ApplyResources(Me.ToggleStartSection, "ToggleStartSection")
        Me.ErrorProvider.SetIconAlignment(Me.ToggleStartSection, CType(resources.GetObject("ToggleStartSection.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleStartSection.Name = "ToggleStartSection"
        Me.ToggleStartSection.UseVisualStyleBackColor = True
        '
        'ToggleCreateJTAttach
        '
        resources.ApplyResources(Me.ToggleCreateJTAttach, "ToggleCreateJTAttach")
        Me.ToggleCreateJTAttach.Checked = True
        Me.ToggleCreateJTAttach.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ErrorProvider.SetIconAlignment(Me.ToggleCreateJTAttach, CType(resources.GetObject("ToggleCreateJTAttach.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleCreateJTAttach.Name = "ToggleCreateJTAttach"
        Me.ToggleCreateJTAttach.UseVisualStyleBackColor = True
        '
        'UltraToolTipManager
        '
        Me.UltraToolTipManager.ContainingControl = Me
        '
        'ToggleTriBallOnExit
        '
        resources.ApplyResources(Me.ToggleTriBallOnExit, "ToggleTriBallOnExit")
        Me.ToggleTriBallOnExit.BackColor = System.Drawing.Color.Transparent
        Me.ErrorProvider.SetIconAlignment(Me.ToggleTriBallOnExit, CType(resources.GetObject("ToggleTriBallOnExit.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleTriBallOnExit.Name = "ToggleTriBallOnExit"
        UltraToolTipInfo5.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        resources.ApplyResources(UltraToolTipInfo5, "UltraToolTipInfo5")
        Me.UltraToolTipManager.SetUltraToolTip(Me.ToggleTriBallOnExit, UltraToolTipInfo5)
        Me.ToggleTriBallOnExit.UseVisualStyleBackColor = False
        '
        'txtCutToll
        '
        Me.ErrorProvider.SetIconAlignment(Me.txtCutToll, CType(resources.GetObject("txtCutToll.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.txtCutToll, "txtCutToll")
        Me.txtCutToll.Name = "txtCutToll"
        Me.txtCutToll.TabStop = False
        resources.ApplyResources(UltraToolTipInfo2, "UltraToolTipInfo2")
        Me.UltraToolTipManager.SetUltraToolTip(Me.txtCutToll, UltraToolTipInfo2)
        '
        'ToggleCutStart
        '
        resources.ApplyResources(Me.ToggleCutStart, "ToggleCutStart")
        Me.ErrorProvider.SetIconAlignment(Me.ToggleCutStart, CType(resources.GetObject("ToggleCutStart.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleCutStart.Image = My.Resources.Resources.CutStart
        Me.ToggleCutStart.Name = "ToggleCutStart"
        Me.ToggleCutStart.TabStop = False
        resources.ApplyResources(UltraToolTipInfo4, "UltraToolTipInfo4")
        Me.UltraToolTipManager.SetUltraToolTip(Me.ToggleCutStart, UltraToolTipInfo4)
        Me.ToggleCutStart.UseVisualStyleBackColor = True
        '
        'ToggleCutEnd
        '
        resources.ApplyResources(Me.ToggleCutEnd, "ToggleCutEnd")
        Me.ErrorProvider.SetIconAlignment(Me.ToggleCutEnd, CType(resources.GetObject("ToggleCutEnd.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleCutEnd.Image = My.Resources.Resources.CutEnd
        Me.ToggleCutEnd.Name = "ToggleCutEnd"
        Me.ToggleCutEnd.TabStop = False
        resources.ApplyResources(UltraToolTipInfo3, "UltraToolTipInfo3")
        Me.UltraToolTipManager.SetUltraToolTip(Me.ToggleCutEnd, UltraToolTipInfo3)
        Me.ToggleCutEnd.UseVisualStyleBackColor = True
        '
        'ToggleTriBallOnStart
        '
        resources.ApplyResources(Me.ToggleTriBallOnStart, "ToggleTriBallOnStart")
        Me.ToggleTriBallOnStart.BackColor = System.Drawing.Color.Transparent
        Me.ErrorProvider.SetIconAlignment(Me.ToggleTriBallOnStart, CType(resources.GetObject("ToggleTriBallOnStart.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ToggleTriBallOnStart.Name = "ToggleTriBallOnStart"
        UltraToolTipInfo1.Enabled = Infragistics.Win.DefaultableBoolean.[True]
        resources.ApplyResources(UltraToolTipInfo1, "UltraToolTipInfo1")
        Me.UltraToolTipManager.SetUltraToolTip(Me.ToggleTriBallOnStart, UltraToolTipInfo1)
        Me.ToggleTriBallOnStart.UseVisualStyleBackColor = False
        '
        'btnTriBall
        '
        Me.btnTriBall.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnTriBall, "btnTriBall")
        Me.ErrorProvider.SetIconAlignment(Me.btnTriBall, CType(resources.GetObject("btnTriBall.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnTriBall.Image = My.Resources.Resources.IpMech_02
        Me.btnTriBall.Name = "btnTriBall"
        Me.btnTriBall.TabStop = False
        resources.ApplyResources(UltraToolTipInfo6, "UltraToolTipInfo6")
        Me.UltraToolTipManager.SetUltraToolTip(Me.btnTriBall, UltraToolTipInfo6)
        Me.btnTriBall.UseVisualStyleBackColor = True
        '
        'PanelLicExpired
        '
        Me.PanelLicExpired.Controls.Add(Me.Label2)
        Me.PanelLicExpired.Controls.Add(Me.lblLicExpired)
        Me.PanelLicExpired.Controls.Add(Me.PictureBox1)
        Me.ErrorProvider.SetIconAlignment(Me.PanelLicExpired, CType(resources.GetObject("PanelLicExpired.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.PanelLicExpired, "PanelLicExpired")
        Me.PanelLicExpired.Name = "PanelLicExpired"
        '
        'Label2
        '
        Me.ErrorProvider.SetIconAlignment(Me.Label2, CType(resources.GetObject("Label2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'lblLicExpired
        '
        Me.ErrorProvider.SetIconAlignment(Me.lblLicExpired, CType(resources.GetObject("lblLicExpired.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        resources.ApplyResources(Me.lblLicExpired, "lblLicExpired")
        Me.lblLicExpired.Name = "lblLicExpired"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.ErrorProvider.SetIconAlignment(Me.PictureBox1, CType(resources.GetObject("PictureBox1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.PictureBox1.Image = My.Resources.Resources.Warning48
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'btnTop
        '
        Me.ErrorProvider.SetIconAlignment(Me.btnTop, CType(resources.GetObject("btnTop.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnTop.Image = My.Resources.Resources.Top
        resources.ApplyResources(Me.btnTop, "btnTop")
        Me.btnTop.Name = "btnTop"
        Me.btnTop.UseVisualStyleBackColor = True
        '
        'BtnTop1
        '
        Me.ErrorProvider.SetIconAlignment(Me.BtnTop1, CType(resources.GetObject("BtnTop1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.BtnTop1.Image = My.Resources.Resources.Top1
        resources.ApplyResources(Me.BtnTop1, "BtnTop1")
        Me.BtnTop1.Name = "BtnTop1"
        Me.BtnTop1.UseVisualStyleBackColor = True
        '
        'btnTop2
        '
        Me.ErrorProvider.SetIconAlignment(Me.btnTop2, CType(resources.GetObject("btnTop2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.btnTop2.Image = My.Resources.Resources.Top2
        resources.ApplyResources(Me.btnTop2, "btnTop2")
        Me.btnTop2.Name = "btnTop2"
        Me.btnTop2.UseVisualStyleBackColor = True
        '
        'lblCutToll
        '
        resources.ApplyResources(Me.lblCutToll, "lblCutToll")
        Me.ErrorProvider.SetIconAlignment(Me.lblCutToll, CType(resources.GetObject("lblCutToll.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.lblCutToll.Name = "lblCutToll"
        '
        'TogglePlaceAlongWire
        '
        resources.ApplyResources(Me.TogglePlaceAlongWire, "TogglePlaceAlongWire")
        Me.ErrorProvider.SetIconAlignment(Me.TogglePlaceAlongWire, CType(resources.GetObject("TogglePlaceAlongWire.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.TogglePlaceAlongWire.Name = "TogglePlaceAlongWire"
        Me.TogglePlaceAlongWire.UseVisualStyleBackColor = True
        '
        'ComboEditMode
        '
        Me.ComboEditMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboEditMode.FormattingEnabled = True
        Me.ComboEditMode.Items.AddRange(New Object() {resources.GetString("ComboEditMode.Items"), resources.GetString("ComboEditMode.Items1"), resources.GetString("ComboEditMode.Items2")})
        resources.ApplyResources(Me.ComboEditMode, "ComboEditMode")
        Me.ComboEditMode.Name = "ComboEditMode"
        '
        'dlgSteels
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TogglePlaceAlongWire)
        Me.Controls.Add(Me.ComboEditMode)
        Me.Controls.Add(Me.ToggleTriBallOnStart)
        Me.Controls.Add(Me.lblCutToll)
        Me.Controls.Add(Me.txtCutToll)
        Me.Controls.Add(Me.ToggleCutEnd)
        Me.Controls.Add(Me.ToggleCutStart)
        Me.Controls.Add(Me.btnTop2)
        Me.Controls.Add(Me.BtnTop1)
        Me.Controls.Add(Me.btnTop)
        Me.Controls.Add(Me.ToggleTriBallOnExit)
        Me.Controls.Add(Me.ToggleCreateJTAttach)
        Me.Controls.Add(Me.btnTriBall)
        Me.Controls.Add(Me.PanelLicExpired)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.GroupEnds)
        Me.Controls.Add(Me.dropBtnEnds)
        Me.Controls.Add(Me.GroupSteels)
        Me.Controls.Add(Me.GroupData)
        Me.Controls.Add(Me.TabData)
        Me.Controls.Add(Me.dropBtnSteel)
        Me.Controls.Add(Me.ComboNorma)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteels"
        Me.ShowInTaskbar = False
        UltraToolTipInfo13.ToolTipImage = Infragistics.Win.ToolTipImage.Info
        Me.UltraToolTipManager.SetUltraToolTip(Me, UltraToolTipInfo13)
        Me.GroupSteels.ResumeLayout(False)
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.TabData.ResumeLayout(False)
        Me.TabPageBOM.ResumeLayout(False)
        Me.TabPageBOM.PerformLayout()
        Me.TabPageCustom.ResumeLayout(False)
        CType(Me.GridCustom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupData.ResumeLayout(False)
        Me.GroupData.PerformLayout()
        Me.GroupEnds.ResumeLayout(False)
        Me.GroupEnds.PerformLayout()
        Me.PanelLicExpired.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
