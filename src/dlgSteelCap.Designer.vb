<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSteelCap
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
    'Può essere modificata in Progettazione form.
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteelCap))
        Me.ComboMaterial = New System.Windows.Forms.ComboBox()
        Me.lblMaterial = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.ComboType = New System.Windows.Forms.ComboBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.ComboThickness = New System.Windows.Forms.ComboBox()
        Me.lblTh = New System.Windows.Forms.Label()
        Me.ComboPlacement = New System.Windows.Forms.ComboBox()
        Me.lblPlacement = New System.Windows.Forms.Label()
        Me.btnTriBall = New System.Windows.Forms.Button()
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
        Me.txtParam = New System.Windows.Forms.TextBox()
        Me.lblParam = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToggleTriangular = New System.Windows.Forms.CheckBox()
        Me.ComboShapePos = New System.Windows.Forms.ComboBox()
        Me.txtEnforcementL = New System.Windows.Forms.TextBox()
        Me.lblEnforcement = New System.Windows.Forms.Label()
        Me.ToggleCreateHoles = New System.Windows.Forms.CheckBox()
        Me.GroupHoles = New System.Windows.Forms.GroupBox()
        Me.ToggleHole1 = New System.Windows.Forms.CheckBox()
        Me.ToggleHole2 = New System.Windows.Forms.CheckBox()
        Me.ToggleHole3 = New System.Windows.Forms.CheckBox()
        Me.ToggleHole4 = New System.Windows.Forms.CheckBox()
        Me.PicPreview = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblX = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtY = New System.Windows.Forms.TextBox()
        Me.txtX = New System.Windows.Forms.TextBox()
        Me.txtB = New System.Windows.Forms.TextBox()
        Me.TxtA = New System.Windows.Forms.TextBox()
        Me.TxtDiam = New System.Windows.Forms.TextBox()
        Me.ToggleCreateJTAttach = New System.Windows.Forms.CheckBox()
        Me.PanelCapDim = New System.Windows.Forms.Panel()
        Me.TxtOffsetCap = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCapHeight = New System.Windows.Forms.TextBox()
        Me.txtCapWidth = New System.Windows.Forms.TextBox()
        Me.lblSteelDim = New System.Windows.Forms.Label()
        Me.txtEnforcementH = New System.Windows.Forms.TextBox()
        Me.lblReinforceDim = New System.Windows.Forms.Label()
        Me.TabData.SuspendLayout()
        Me.TabPageBOM.SuspendLayout()
        Me.TabPageCustom.SuspendLayout()
        CType(Me.GridCustom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupHoles.SuspendLayout()
        CType(Me.PicPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCapDim.SuspendLayout()
        Me.SuspendLayout()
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
        'btnInfo
        '
        Me.btnInfo.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Image = My.Resources.Resources.IpMech_06
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.TabStop = False
        Me.btnInfo.UseVisualStyleBackColor = True
        '
        'ComboType
        '
        Me.ComboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboType.FormattingEnabled = True
        Me.ComboType.Items.AddRange(New Object() {resources.GetString("ComboType.Items"), resources.GetString("ComboType.Items1"), resources.GetString("ComboType.Items2"), resources.GetString("ComboType.Items3")})
        resources.ApplyResources(Me.ComboType, "ComboType")
        Me.ComboType.Name = "ComboType"
        '
        'lblType
        '
        resources.ApplyResources(Me.lblType, "lblType")
        Me.lblType.Name = "lblType"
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
        'btnTriBall
        '
        Me.btnTriBall.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnTriBall, "btnTriBall")
        Me.btnTriBall.Image = My.Resources.Resources.IpMech_02
        Me.btnTriBall.Name = "btnTriBall"
        Me.btnTriBall.TabStop = False
        Me.btnTriBall.UseVisualStyleBackColor = True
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
        'txtOffset
        '
        resources.ApplyResources(Me.txtOffset, "txtOffset")
        Me.txtOffset.Name = "txtOffset"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ToggleTriangular
        '
        resources.ApplyResources(Me.ToggleTriangular, "ToggleTriangular")
        Me.ToggleTriangular.Name = "ToggleTriangular"
        Me.ToggleTriangular.UseVisualStyleBackColor = True
        '
        'ComboShapePos
        '
        Me.ComboShapePos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboShapePos.FormattingEnabled = True
        Me.ComboShapePos.Items.AddRange(New Object() {resources.GetString("ComboShapePos.Items"), resources.GetString("ComboShapePos.Items1")})
        resources.ApplyResources(Me.ComboShapePos, "ComboShapePos")
        Me.ComboShapePos.Name = "ComboShapePos"
        '
        'txtEnforcementL
        '
        resources.ApplyResources(Me.txtEnforcementL, "txtEnforcementL")
        Me.txtEnforcementL.Name = "txtEnforcementL"
        '
        'lblEnforcement
        '
        resources.ApplyResources(Me.lblEnforcement, "lblEnforcement")
        Me.lblEnforcement.Name = "lblEnforcement"
        '
        'ToggleCreateHoles
        '
        resources.ApplyResources(Me.ToggleCreateHoles, "ToggleCreateHoles")
        Me.ToggleCreateHoles.BackColor = System.Drawing.Color.Transparent
        Me.ToggleCreateHoles.Name = "ToggleCreateHoles"
        Me.ToggleCreateHoles.UseVisualStyleBackColor = False
        '
        'GroupHoles
        '
        Me.GroupHoles.Controls.Add(Me.ToggleHole1)
        Me.GroupHoles.Controls.Add(Me.ToggleHole2)
        Me.GroupHoles.Controls.Add(Me.ToggleHole3)
        Me.GroupHoles.Controls.Add(Me.ToggleHole4)
        Me.GroupHoles.Controls.Add(Me.PicPreview)
        Me.GroupHoles.Controls.Add(Me.Label7)
        Me.GroupHoles.Controls.Add(Me.lblX)
        Me.GroupHoles.Controls.Add(Me.Label5)
        Me.GroupHoles.Controls.Add(Me.Label4)
        Me.GroupHoles.Controls.Add(Me.Label3)
        Me.GroupHoles.Controls.Add(Me.txtY)
        Me.GroupHoles.Controls.Add(Me.txtX)
        Me.GroupHoles.Controls.Add(Me.txtB)
        Me.GroupHoles.Controls.Add(Me.TxtA)
        Me.GroupHoles.Controls.Add(Me.TxtDiam)
        resources.ApplyResources(Me.GroupHoles, "GroupHoles")
        Me.GroupHoles.Name = "GroupHoles"
        Me.GroupHoles.TabStop = False
        '
        'ToggleHole1
        '
        resources.ApplyResources(Me.ToggleHole1, "ToggleHole1")
        Me.ToggleHole1.BackColor = System.Drawing.Color.Transparent
        Me.ToggleHole1.Name = "ToggleHole1"
        Me.ToggleHole1.UseVisualStyleBackColor = False
        '
        'ToggleHole2
        '
        resources.ApplyResources(Me.ToggleHole2, "ToggleHole2")
        Me.ToggleHole2.BackColor = System.Drawing.Color.Transparent
        Me.ToggleHole2.Name = "ToggleHole2"
        Me.ToggleHole2.UseVisualStyleBackColor = False
        '
        'ToggleHole3
        '
        resources.ApplyResources(Me.ToggleHole3, "ToggleHole3")
        Me.ToggleHole3.BackColor = System.Drawing.Color.Transparent
        Me.ToggleHole3.Name = "ToggleHole3"
        Me.ToggleHole3.UseVisualStyleBackColor = False
        '
        'ToggleHole4
        '
        resources.ApplyResources(Me.ToggleHole4, "ToggleHole4")
        Me.ToggleHole4.BackColor = System.Drawing.Color.Transparent
        Me.ToggleHole4.Name = "ToggleHole4"
        Me.ToggleHole4.UseVisualStyleBackColor = False
        '
        'PicPreview
        '
        Me.PicPreview.Image = My.Resources.Resources.EndCapHoles
        resources.ApplyResources(Me.PicPreview, "PicPreview")
        Me.PicPreview.Name = "PicPreview"
        Me.PicPreview.TabStop = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'lblX
        '
        resources.ApplyResources(Me.lblX, "lblX")
        Me.lblX.Name = "lblX"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtY
        '
        resources.ApplyResources(Me.txtY, "txtY")
        Me.txtY.Name = "txtY"
        '
        'txtX
        '
        resources.ApplyResources(Me.txtX, "txtX")
        Me.txtX.Name = "txtX"
        '
        'txtB
        '
        resources.ApplyResources(Me.txtB, "txtB")
        Me.txtB.Name = "txtB"
        '
        'TxtA
        '
        resources.ApplyResources(Me.TxtA, "TxtA")
        Me.TxtA.Name = "TxtA"
        '
        'TxtDiam
        '
        resources.ApplyResources(Me.TxtDiam, "TxtDiam")
        Me.TxtDiam.Name = "TxtDiam"
        '
        'ToggleCreateJTAttach
        '
        resources.ApplyResources(Me.ToggleCreateJTAttach, "ToggleCreateJTAttach")
        Me.ToggleCreateJTAttach.Checked = True
        Me.ToggleCreateJTAttach.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToggleCreateJTAttach.Name = "ToggleCreateJTAttach"
        Me.ToggleCreateJTAttach.UseVisualStyleBackColor = True
        '
        'PanelCapDim
        '
        Me.PanelCapDim.Controls.Add(Me.TxtOffsetCap)
        Me.PanelCapDim.Controls.Add(Me.Label9)
        Me.PanelCapDim.Controls.Add(Me.Label8)
        Me.PanelCapDim.Controls.Add(Me.txtCapHeight)
        Me.PanelCapDim.Controls.Add(Me.txtCapWidth)
        resources.ApplyResources(Me.PanelCapDim, "PanelCapDim")
        Me.PanelCapDim.Name = "PanelCapDim"
        '
        'TxtOffsetCap
        '
        resources.ApplyResources(Me.TxtOffsetCap, "TxtOffsetCap")
        Me.TxtOffsetCap.Name = "TxtOffsetCap"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtCapHeight
        '
        resources.ApplyResources(Me.txtCapHeight, "txtCapHeight")
        Me.txtCapHeight.Name = "txtCapHeight"
        '
        'txtCapWidth
        '
        resources.ApplyResources(Me.txtCapWidth, "txtCapWidth")
        Me.txtCapWidth.Name = "txtCapWidth"
        '
        'lblSteelDim
        '
        resources.ApplyResources(Me.lblSteelDim, "lblSteelDim")
        Me.lblSteelDim.Name = "lblSteelDim"
        '
        'txtEnforcementH
        '
        resources.ApplyResources(Me.txtEnforcementH, "txtEnforcementH")
        Me.txtEnforcementH.Name = "txtEnforcementH"
        '
        'lblReinforceDim
        '
        resources.ApplyResources(Me.lblReinforceDim, "lblReinforceDim")
        Me.lblReinforceDim.Name = "lblReinforceDim"
        '
        'dlgSteelCap
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblReinforceDim)
        Me.Controls.Add(Me.txtEnforcementH)
        Me.Controls.Add(Me.ComboShapePos)
        Me.Controls.Add(Me.lblSteelDim)
        Me.Controls.Add(Me.PanelCapDim)
        Me.Controls.Add(Me.ToggleCreateJTAttach)
        Me.Controls.Add(Me.ToggleCreateHoles)
        Me.Controls.Add(Me.GroupHoles)
        Me.Controls.Add(Me.lblEnforcement)
        Me.Controls.Add(Me.txtEnforcementL)
        Me.Controls.Add(Me.ToggleTriangular)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtParam)
        Me.Controls.Add(Me.lblParam)
        Me.Controls.Add(Me.TabData)
        Me.Controls.Add(Me.btnTriBall)
        Me.Controls.Add(Me.ComboPlacement)
        Me.Controls.Add(Me.lblPlacement)
        Me.Controls.Add(Me.ComboThickness)
        Me.Controls.Add(Me.lblTh)
        Me.Controls.Add(Me.ComboType)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.ComboMaterial)
        Me.Controls.Add(Me.lblMaterial)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteelCap"
        Me.TabData.ResumeLayout(False)
        Me.TabPageBOM.ResumeLayout(False)
        Me.TabPageBOM.PerformLayout()
        Me.TabPageCustom.ResumeLayout(False)
        CType(Me.GridCustom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupHoles.ResumeLayout(False)
        Me.GroupHoles.PerformLayout()
        CType(Me.PicPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCapDim.ResumeLayout(False)
        Me.PanelCapDim.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboMaterial As System.Windows.Forms.ComboBox
    Friend WithEvents lblMaterial As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents ComboType As System.Windows.Forms.ComboBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents ComboThickness As System.Windows.Forms.ComboBox
    Friend WithEvents lblTh As System.Windows.Forms.Label
    Friend WithEvents ComboPlacement As System.Windows.Forms.ComboBox
    Friend WithEvents lblPlacement As System.Windows.Forms.Label
    Friend WithEvents btnTriBall As System.Windows.Forms.Button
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
    Friend WithEvents txtParam As System.Windows.Forms.TextBox
    Friend WithEvents lblParam As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToggleTriangular As System.Windows.Forms.CheckBox
    Friend WithEvents ComboShapePos As System.Windows.Forms.ComboBox
    Friend WithEvents txtEnforcementL As System.Windows.Forms.TextBox
    Friend WithEvents lblEnforcement As System.Windows.Forms.Label
    Friend WithEvents ToggleCreateHoles As System.Windows.Forms.CheckBox
    Friend WithEvents GroupHoles As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents TxtA As System.Windows.Forms.TextBox
    Friend WithEvents TxtDiam As System.Windows.Forms.TextBox
    Friend WithEvents ToggleHole4 As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleHole3 As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleHole2 As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleHole1 As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleCreateJTAttach As System.Windows.Forms.CheckBox
    Friend WithEvents PicPreview As System.Windows.Forms.PictureBox
    Friend WithEvents PanelCapDim As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtCapHeight As System.Windows.Forms.TextBox
    Friend WithEvents txtCapWidth As System.Windows.Forms.TextBox
    Friend WithEvents TxtOffsetCap As System.Windows.Forms.TextBox
    Friend WithEvents lblSteelDim As System.Windows.Forms.Label
    Friend WithEvents txtEnforcementH As System.Windows.Forms.TextBox
    Friend WithEvents lblReinforceDim As System.Windows.Forms.Label
End Class
