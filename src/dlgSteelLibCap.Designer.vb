<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSteelLibCap
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteelLibCap))
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.dlgLibSetting = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.dropBtnLibElement = New Infragistics.Win.Misc.UltraDropDownButton()
        Me.PopupContainerLib = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraListViewLib = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ToolViewLib = New System.Windows.Forms.ToolStrip()
        Me.ToolStripDropDownView = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsLibListDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsLibListIcons = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsLibListTiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtOffsetW1 = New System.Windows.Forms.TextBox()
        Me.txtParam = New System.Windows.Forms.TextBox()
        Me.lblParam = New System.Windows.Forms.Label()
        Me.TabData = New System.Windows.Forms.TabControl()
        Me.TabPageBOM = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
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
        Me.ComboThickness = New System.Windows.Forms.ComboBox()
        Me.lblTh = New System.Windows.Forms.Label()
        Me.ComboType = New System.Windows.Forms.ComboBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.ComboMaterial = New System.Windows.Forms.ComboBox()
        Me.lblMaterial = New System.Windows.Forms.Label()
        Me.txtOffsetL1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtOffsetL2 = New System.Windows.Forms.TextBox()
        Me.txtOffsetW2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboPlacement = New System.Windows.Forms.ComboBox()
        Me.lblPlacement = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ToggleLockOffset = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ToggleLockW = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ToggleLockL = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.GroupBox2.SuspendLayout()
        CType(Me.UltraListViewLib, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewLib.SuspendLayout()
        Me.TabData.SuspendLayout()
        Me.TabPageBOM.SuspendLayout()
        Me.TabPageCustom.SuspendLayout()
        CType(Me.GridCustom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.ToggleLockOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToggleLockW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToggleLockL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'btnApply
        '
        Me.btnApply.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Image = My.Resources.Resources.IpMech_03
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabStop = False
        Me.btnApply.UseVisualStyleBackColor = True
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
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.dropBtnLibElement)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.ToolViewLib)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'dropBtnLibElement
        '
        Me.dropBtnLibElement.ImageSize = New System.Drawing.Size(0, 0)
        resources.ApplyResources(Me.dropBtnLibElement, "dropBtnLibElement")
        Me.dropBtnLibElement.Name = "dropBtnLibElement"
        Me.dropBtnLibElement.PopupItemKey = "UltraListViewLib"
        Me.dropBtnLibElement.PopupItemProvider = Me.PopupContainerLib
        Me.dropBtnLibElement.Tag = "1"
        Me.dropBtnLibElement.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PopupContainerLib
        '
        Me.PopupContainerLib.DropDownResizeHandleStyle = Infragistics.Win.DropDownResizeHandleStyle.DiagonalResize
        Me.PopupContainerLib.PopupControl = Me.UltraListViewLib
        '
        'UltraListViewLib
        '
        Appearance3.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance3.ForegroundAlpha = Infragistics.Win.Alpha.Opaque
        Me.UltraListViewLib.Appearance = Appearance3
        Me.UltraListViewLib.ItemSettings.HideSelection = False
        Me.UltraListViewLib.ItemSettings.HotTracking = True
        Appearance4.ForeColor = System.Drawing.Color.Black
        Me.UltraListViewLib.ItemSettings.SelectedAppearance = Appearance4
        Me.UltraListViewLib.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.[Single]
        resources.ApplyResources(Me.UltraListViewLib, "UltraListViewLib")
        Me.UltraListViewLib.Name = "UltraListViewLib"
        Me.UltraListViewLib.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Thumbnails
        Me.UltraListViewLib.ViewSettingsIcons.ImageSize = New System.Drawing.Size(0, 0)
        Me.UltraListViewLib.ViewSettingsIcons.Spacing = New System.Drawing.Size(1, 1)
        Me.UltraListViewLib.ViewSettingsThumbnails.ImageSize = New System.Drawing.Size(65, 43)
        Me.UltraListViewLib.ViewSettingsThumbnails.Spacing = New System.Drawing.Size(1, 1)
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'ToolViewLib
        '
        resources.ApplyResources(Me.ToolViewLib, "ToolViewLib")
        Me.ToolViewLib.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolViewLib.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownView})
        Me.ToolViewLib.Name = "ToolViewLib"
        Me.ToolViewLib.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'ToolStripDropDownView
        '
        Me.ToolStripDropDownView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLibListDetails, Me.tsLibListIcons, Me.tsLibListTiles})
        Me.ToolStripDropDownView.Image = My.Resources.Resources.attributes_display
        resources.ApplyResources(Me.ToolStripDropDownView, "ToolStripDropDownView")
        Me.ToolStripDropDownView.Name = "ToolStripDropDownView"
        '
        'tsLibListDetails
        '
        Me.tsLibListDetails.Image = My.Resources.Resources.application_view_detail
        Me.tsLibListDetails.Name = "tsLibListDetails"
        resources.ApplyResources(Me.tsLibListDetails, "tsLibListDetails")
        '
        'tsLibListIcons
        '
        Me.tsLibListIcons.Image = My.Resources.Resources.application_view_icons
        Me.tsLibListIcons.Name = "tsLibListIcons"
        resources.ApplyResources(Me.tsLibListIcons, "tsLibListIcons")
        '
        'tsLibListTiles
        '
        Me.tsLibListTiles.Image = My.Resources.Resources.application_view_tile
        Me.tsLibListTiles.Name = "tsLibListTiles"
        resources.ApplyResources(Me.tsLibListTiles, "tsLibListTiles")
        '
        'txtOffsetW1
        '
        resources.ApplyResources(Me.txtOffsetW1, "txtOffsetW1")
        Me.txtOffsetW1.Name = "txtOffsetW1"
        '
        'txtParam
        '
        resources.ApplyResources(Me.txtParam, "txtParam")
        Me.txtParam.Name = "txtParam"
        '
        'lblParam
        '
        resources.ApplyResources(Me.lblParam, "lblParam")
        Me.lblParam.Name = "lblParam"
        '
        'TabData
        '
        Me.TabData.Controls.Add(Me.TabPageBOM)
        Me.TabData.Controls.Add(Me.TabPageCustom)
        resources.ApplyResources(Me.TabData, "TabData")
        Me.TabData.Name = "TabData"
        Me.TabData.SelectedIndex = 0
        '
        'TabPageBOM
        '
        Me.TabPageBOM.BackColor = System.Drawing.Color.Transparent
        Me.TabPageBOM.Controls.Add(Me.Label2)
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
        resources.ApplyResources(Me.TabPageBOM, "TabPageBOM")
        Me.TabPageBOM.Name = "TabPageBOM"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Name = "Label2"
        '
        'txtUserNamePrefix
        '
        resources.ApplyResources(Me.txtUserNamePrefix, "txtUserNamePrefix")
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
        Me.ToggleUserNamePrefix.Name = "ToggleUserNamePrefix"
        Me.ToggleUserNamePrefix.UseVisualStyleBackColor = False
        '
        'txtDescr
        '
        Me.txtDescr.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.txtDescr, "txtDescr")
        Me.txtDescr.Name = "txtDescr"
        '
        'txtBOMPrefix
        '
        resources.ApplyResources(Me.txtBOMPrefix, "txtBOMPrefix")
        Me.txtBOMPrefix.Name = "txtBOMPrefix"
        '
        'txtPN
        '
        Me.txtPN.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.txtPN, "txtPN")
        Me.txtPN.Name = "txtPN"
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Name = "lblDescription"
        '
        'lblPN
        '
        resources.ApplyResources(Me.lblPN, "lblPN")
        Me.lblPN.BackColor = System.Drawing.Color.Transparent
        Me.lblPN.Name = "lblPN"
        '
        'ComboPNMode
        '
        Me.ComboPNMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPNMode.DropDownWidth = 220
        Me.ComboPNMode.FormattingEnabled = True
        resources.ApplyResources(Me.ComboPNMode, "ComboPNMode")
        Me.ComboPNMode.Name = "ComboPNMode"
        '
        'ToggleBOM
        '
        resources.ApplyResources(Me.ToggleBOM, "ToggleBOM")
        Me.ToggleBOM.BackColor = System.Drawing.Color.Transparent
        Me.ToggleBOM.Name = "ToggleBOM"
        Me.ToggleBOM.UseVisualStyleBackColor = False
        '
        'TogglePNPrefix
        '
        resources.ApplyResources(Me.TogglePNPrefix, "TogglePNPrefix")
        Me.TogglePNPrefix.BackColor = System.Drawing.Color.Transparent
        Me.TogglePNPrefix.Name = "TogglePNPrefix"
        Me.TogglePNPrefix.UseVisualStyleBackColor = False
        '
        'TabPageCustom
        '
        Me.TabPageCustom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPageCustom.Controls.Add(Me.ComboCustomTitles)
        Me.TabPageCustom.Controls.Add(Me.ComboCustomValues)
        Me.TabPageCustom.Controls.Add(Me.GridCustom)
        resources.ApplyResources(Me.TabPageCustom, "TabPageCustom")
        Me.TabPageCustom.Name = "TabPageCustom"
        Me.TabPageCustom.UseVisualStyleBackColor = True
        '
        'ComboCustomTitles
        '
        Me.ComboCustomTitles.FormattingEnabled = True
        resources.ApplyResources(Me.ComboCustomTitles, "ComboCustomTitles")
        Me.ComboCustomTitles.Name = "ComboCustomTitles"
        '
        'ComboCustomValues
        '
        Me.ComboCustomValues.FormattingEnabled = True
        resources.ApplyResources(Me.ComboCustomValues, "ComboCustomValues")
        Me.ComboCustomValues.Name = "ComboCustomValues"
        '
        'GridCustom
        '
        Me.GridCustom.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        resources.ApplyResources(Me.GridCustom, "GridCustom")
        Me.GridCustom.Name = "GridCustom"
        '
        'ComboThickness
        '
        Me.ComboThickness.FormattingEnabled = True
        resources.ApplyResources(Me.ComboThickness, "ComboThickness")
        Me.ComboThickness.Name = "ComboThickness"
        '
        'lblTh
        '
        resources.ApplyResources(Me.lblTh, "lblTh")
        Me.lblTh.Name = "lblTh"
        '
        'ComboType
        '
        Me.ComboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboType.FormattingEnabled = True
        Me.ComboType.Items.AddRange(New Object() {resources.GetString("ComboType.Items"), resources.GetString("ComboType.Items1"), resources.GetString("ComboType.Items2")})
        resources.ApplyResources(Me.ComboType, "ComboType")
        Me.ComboType.Name = "ComboType"
        '
        'lblType
        '
        resources.ApplyResources(Me.lblType, "lblType")
        Me.lblType.Name = "lblType"
        '
        'ComboMaterial
        '
        Me.ComboMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboMaterial.FormattingEnabled = True
        resources.ApplyResources(Me.ComboMaterial, "ComboMaterial")
        Me.ComboMaterial.Name = "ComboMaterial"
        '
        'lblMaterial
        '
        resources.ApplyResources(Me.lblMaterial, "lblMaterial")
        Me.lblMaterial.Name = "lblMaterial"
        '
        'txtOffsetL1
        '
        resources.ApplyResources(Me.txtOffsetL1, "txtOffsetL1")
        Me.txtOffsetL1.Name = "txtOffsetL1"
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
        'txtOffsetL2
        '
        resources.ApplyResources(Me.txtOffsetL2, "txtOffsetL2")
        Me.txtOffsetL2.Name = "txtOffsetL2"
        '
        'txtOffsetW2
        '
        resources.ApplyResources(Me.txtOffsetW2, "txtOffsetW2")
        Me.txtOffsetW2.Name = "txtOffsetW2"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'ComboPlacement
        '
        Me.ComboPlacement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPlacement.FormattingEnabled = True
        Me.ComboPlacement.Items.AddRange(New Object() {resources.GetString("ComboPlacement.Items"), resources.GetString("ComboPlacement.Items1")})
        resources.ApplyResources(Me.ComboPlacement, "ComboPlacement")
        Me.ComboPlacement.Name = "ComboPlacement"
        '
        'lblPlacement
        '
        resources.ApplyResources(Me.lblPlacement, "lblPlacement")
        Me.lblPlacement.Name = "lblPlacement"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ToggleLockOffset)
        Me.GroupBox1.Controls.Add(Me.ToggleLockW)
        Me.GroupBox1.Controls.Add(Me.ToggleLockL)
        Me.GroupBox1.Controls.Add(Me.txtOffsetL1)
        Me.GroupBox1.Controls.Add(Me.txtOffsetW1)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtOffsetL2)
        Me.GroupBox1.Controls.Add(Me.txtOffsetW2)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'ToggleLockOffset
        '
        Appearance5.Image = My.Resources.Resources.unlock
        Appearance5.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.ToggleLockOffset.Appearance = Appearance5
        Me.ToggleLockOffset.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatUIToolbarToggleButton
        Me.ToggleLockOffset.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Appearance6.Image = My.Resources.Resources.lock
        Appearance6.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.ToggleLockOffset.CheckedAppearance = Appearance6
        resources.ApplyResources(Me.ToggleLockOffset, "ToggleLockOffset")
        Me.ToggleLockOffset.Name = "ToggleLockOffset"
        Me.ToggleLockOffset.Style = Infragistics.Win.EditCheckStyle.ToggleSwitch
        Me.ToggleLockOffset.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'ToggleLockW
        '
        Appearance10.Image = My.Resources.Resources.unlock
        Appearance10.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.ToggleLockW.Appearance = Appearance10
        Me.ToggleLockW.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatUIToolbarToggleButton
        Me.ToggleLockW.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Appearance7.Image = My.Resources.Resources.lock
        Appearance7.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.ToggleLockW.CheckedAppearance = Appearance7
        resources.ApplyResources(Me.ToggleLockW, "ToggleLockW")
        Me.ToggleLockW.Name = "ToggleLockW"
        Me.ToggleLockW.Style = Infragistics.Win.EditCheckStyle.ToggleSwitch
        Me.ToggleLockW.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'ToggleLockL
        '
        Appearance11.Image = My.Resources.Resources.unlock
        Appearance11.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.ToggleLockL.Appearance = Appearance11
        Me.ToggleLockL.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatUIToolbarToggleButton
        Me.ToggleLockL.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Appearance12.Image = My.Resources.Resources.lock
        Appearance12.ImageHAlign = Infragistics.Win.HAlign.Center
        Me.ToggleLockL.CheckedAppearance = Appearance12
        resources.ApplyResources(Me.ToggleLockL, "ToggleLockL")
        Me.ToggleLockL.Name = "ToggleLockL"
        Me.ToggleLockL.Style = Infragistics.Win.EditCheckStyle.ToggleSwitch
        Me.ToggleLockL.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'dlgSteelLibCap
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ComboPlacement)
        Me.Controls.Add(Me.lblPlacement)
        Me.Controls.Add(Me.txtParam)
        Me.Controls.Add(Me.lblParam)
        Me.Controls.Add(Me.TabData)
        Me.Controls.Add(Me.ComboThickness)
        Me.Controls.Add(Me.lblTh)
        Me.Controls.Add(Me.ComboType)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.ComboMaterial)
        Me.Controls.Add(Me.lblMaterial)
        Me.Controls.Add(Me.UltraListViewLib)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.dlgLibSetting)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteelLibCap"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.UltraListViewLib, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewLib.ResumeLayout(False)
        Me.ToolViewLib.PerformLayout()
        Me.TabData.ResumeLayout(False)
        Me.TabPageBOM.ResumeLayout(False)
        Me.TabPageBOM.PerformLayout()
        Me.TabPageCustom.ResumeLayout(False)
        CType(Me.GridCustom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.ToggleLockOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToggleLockW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToggleLockL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dlgLibSetting As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents dropBtnLibElement As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ToolViewLib As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownView As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsLibListDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsLibListIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsLibListTiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PopupContainerLib As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents UltraListViewLib As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents txtOffsetW1 As System.Windows.Forms.TextBox
    Friend WithEvents txtParam As System.Windows.Forms.TextBox
    Friend WithEvents lblParam As System.Windows.Forms.Label
    Friend WithEvents TabData As System.Windows.Forms.TabControl
    Friend WithEvents TabPageBOM As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUserNamePrefix As System.Windows.Forms.TextBox
    Friend WithEvents ComboPartName As System.Windows.Forms.ComboBox
    Friend WithEvents ToggleUserNamePrefix As System.Windows.Forms.CheckBox
    Friend WithEvents txtDescr As System.Windows.Forms.TextBox
    Friend WithEvents txtBOMPrefix As System.Windows.Forms.TextBox
    Friend WithEvents txtPN As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblPN As System.Windows.Forms.Label
    Friend WithEvents ComboPNMode As System.Windows.Forms.ComboBox
    Friend WithEvents ToggleBOM As System.Windows.Forms.CheckBox
    Friend WithEvents TogglePNPrefix As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageCustom As System.Windows.Forms.TabPage
    Friend WithEvents ComboCustomTitles As System.Windows.Forms.ComboBox
    Friend WithEvents ComboCustomValues As System.Windows.Forms.ComboBox
    Friend WithEvents GridCustom As System.Windows.Forms.DataGridView
    Friend WithEvents ComboThickness As System.Windows.Forms.ComboBox
    Friend WithEvents lblTh As System.Windows.Forms.Label
    Friend WithEvents ComboType As System.Windows.Forms.ComboBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents ComboMaterial As System.Windows.Forms.ComboBox
    Friend WithEvents lblMaterial As System.Windows.Forms.Label
    Friend WithEvents txtOffsetL1 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOffsetL2 As System.Windows.Forms.TextBox
    Friend WithEvents txtOffsetW2 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboPlacement As System.Windows.Forms.ComboBox
    Friend WithEvents lblPlacement As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ToggleLockL As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ToggleLockW As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ToggleLockOffset As Infragistics.Win.UltraWinEditors.UltraCheckEditor
End Class
