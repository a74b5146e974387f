<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSteelsNewTrimExtend
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteelsNewTrimExtend))
        Me.btnSelTrim = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.PicturePreview = New System.Windows.Forms.PictureBox()
        Me.PanelToll = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtEndToll = New System.Windows.Forms.TextBox()
        Me.txtStartToll = New System.Windows.Forms.TextBox()
        Me.TabSelection = New System.Windows.Forms.TabControl()
        Me.Trim0 = New System.Windows.Forms.TabPage()
        Me.Trim1 = New System.Windows.Forms.TabPage()
        Me.ToggleOnlyFaces = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnSelRefTrim = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Trim2 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.BtnConfirmTrim = New System.Windows.Forms.Button()
        Me.Extend0 = New System.Windows.Forms.TabPage()
        Me.BtnNextToExtend = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.Extend1 = New System.Windows.Forms.TabPage()
        Me.BtnNextExtType = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.Extend2 = New System.Windows.Forms.TabPage()
        Me.CheckCutReference = New System.Windows.Forms.RadioButton()
        Me.CheckCutSelected = New System.Windows.Forms.RadioButton()
        Me.CheckCutBoth = New System.Windows.Forms.RadioButton()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.btnConfirmExtend = New System.Windows.Forms.Button()
        Me.Extend3 = New System.Windows.Forms.TabPage()
        Me.BtnConfirmExtendToFace = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.PicturePreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelToll.SuspendLayout()
        Me.TabSelection.SuspendLayout()
        Me.Trim0.SuspendLayout()
        Me.Trim1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Trim2.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Extend0.SuspendLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Extend1.SuspendLayout()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Extend2.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Extend3.SuspendLayout()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSelTrim
        '
        resources.ApplyResources(Me.btnSelTrim, "btnSelTrim")
        Me.btnSelTrim.FlatAppearance.BorderSize = 0
        Me.btnSelTrim.Image = My.Resources.Resources.IpMechNext
        Me.btnSelTrim.Name = "btnSelTrim"
        Me.btnSelTrim.TabStop = False
        Me.btnSelTrim.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'PicturePreview
        '
        resources.ApplyResources(Me.PicturePreview, "PicturePreview")
        Me.PicturePreview.Image = My.Resources.Resources.CutSteels0
        Me.PicturePreview.Name = "PicturePreview"
        Me.PicturePreview.TabStop = False
        '
        'PanelToll
        '
        resources.ApplyResources(Me.PanelToll, "PanelToll")
        Me.PanelToll.Controls.Add(Me.Label3)
        Me.PanelToll.Controls.Add(Me.Label2)
        Me.PanelToll.Controls.Add(Me.Label4)
        Me.PanelToll.Controls.Add(Me.txtEndToll)
        Me.PanelToll.Controls.Add(Me.txtStartToll)
        Me.PanelToll.Name = "PanelToll"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtEndToll
        '
        resources.ApplyResources(Me.txtEndToll, "txtEndToll")
        Me.txtEndToll.Name = "txtEndToll"
        '
        'txtStartToll
        '
        resources.ApplyResources(Me.txtStartToll, "txtStartToll")
        Me.txtStartToll.Name = "txtStartToll"
        '
        'TabSelection
        '
        resources.ApplyResources(Me.TabSelection, "TabSelection")
        Me.TabSelection.Controls.Add(Me.Trim0)
        Me.TabSelection.Controls.Add(Me.Trim1)
        Me.TabSelection.Controls.Add(Me.Trim2)
        Me.TabSelection.Controls.Add(Me.Extend0)
        Me.TabSelection.Controls.Add(Me.Extend1)
        Me.TabSelection.Controls.Add(Me.Extend2)
        Me.TabSelection.Controls.Add(Me.Extend3)
        Me.TabSelection.Name = "TabSelection"
        Me.TabSelection.SelectedIndex = 0
        '
        'Trim0
        '
        resources.ApplyResources(Me.Trim0, "Trim0")
        Me.Trim0.BackColor = System.Drawing.SystemColors.Control
        Me.Trim0.Controls.Add(Me.btnSelTrim)
        Me.Trim0.Controls.Add(Me.lblInfo)
        Me.Trim0.Controls.Add(Me.PicturePreview)
        Me.Trim0.Name = "Trim0"
        '
        'Trim1
        '
        resources.ApplyResources(Me.Trim1, "Trim1")
        Me.Trim1.BackColor = System.Drawing.SystemColors.Control
        Me.Trim1.Controls.Add(Me.ToggleOnlyFaces)
        Me.Trim1.Controls.Add(Me.Label1)
        Me.Trim1.Controls.Add(Me.BtnSelRefTrim)
        Me.Trim1.Controls.Add(Me.PictureBox1)
        Me.Trim1.Name = "Trim1"
        '
        'ToggleOnlyFaces
        '
        resources.ApplyResources(Me.ToggleOnlyFaces, "ToggleOnlyFaces")
        Me.ToggleOnlyFaces.Name = "ToggleOnlyFaces"
        Me.ToggleOnlyFaces.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'BtnSelRefTrim
        '
        resources.ApplyResources(Me.BtnSelRefTrim, "BtnSelRefTrim")
        Me.BtnSelRefTrim.FlatAppearance.BorderSize = 0
        Me.BtnSelRefTrim.Image = My.Resources.Resources.IpMechNext
        Me.BtnSelRefTrim.Name = "BtnSelRefTrim"
        Me.BtnSelRefTrim.TabStop = False
        Me.BtnSelRefTrim.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Image = My.Resources.Resources.CutSteels2_2
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Trim2
        '
        resources.ApplyResources(Me.Trim2, "Trim2")
        Me.Trim2.BackColor = System.Drawing.SystemColors.Control
        Me.Trim2.Controls.Add(Me.Label5)
        Me.Trim2.Controls.Add(Me.PictureBox5)
        Me.Trim2.Controls.Add(Me.BtnConfirmTrim)
        Me.Trim2.Name = "Trim2"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'PictureBox5
        '
        resources.ApplyResources(Me.PictureBox5, "PictureBox5")
        Me.PictureBox5.Image = My.Resources.Resources.CutSteels3_2
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.TabStop = False
        '
        'BtnConfirmTrim
        '
        resources.ApplyResources(Me.BtnConfirmTrim, "BtnConfirmTrim")
        Me.BtnConfirmTrim.FlatAppearance.BorderSize = 0
        Me.BtnConfirmTrim.Image = My.Resources.Resources.IpMech_04
        Me.BtnConfirmTrim.Name = "BtnConfirmTrim"
        Me.BtnConfirmTrim.TabStop = False
        Me.BtnConfirmTrim.UseVisualStyleBackColor = True
        '
        'Extend0
        '
        resources.ApplyResources(Me.Extend0, "Extend0")
        Me.Extend0.BackColor = System.Drawing.SystemColors.Control
        Me.Extend0.Controls.Add(Me.BtnNextToExtend)
        Me.Extend0.Controls.Add(Me.Label6)
        Me.Extend0.Controls.Add(Me.PictureBox6)
        Me.Extend0.Name = "Extend0"
        '
        'BtnNextToExtend
        '
        resources.ApplyResources(Me.BtnNextToExtend, "BtnNextToExtend")
        Me.BtnNextToExtend.FlatAppearance.BorderSize = 0
        Me.BtnNextToExtend.Image = My.Resources.Resources.IpMechNext
        Me.BtnNextToExtend.Name = "BtnNextToExtend"
        Me.BtnNextToExtend.TabStop = False
        Me.BtnNextToExtend.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'PictureBox6
        '
        resources.ApplyResources(Me.PictureBox6, "PictureBox6")
        Me.PictureBox6.Image = My.Resources.Resources.ExtendSteels1
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.TabStop = False
        '
        'Extend1
        '
        resources.ApplyResources(Me.Extend1, "Extend1")
        Me.Extend1.BackColor = System.Drawing.SystemColors.Control
        Me.Extend1.Controls.Add(Me.BtnNextExtType)
        Me.Extend1.Controls.Add(Me.Label7)
        Me.Extend1.Controls.Add(Me.PictureBox7)
        Me.Extend1.Name = "Extend1"
        '
        'BtnNextExtType
        '
        resources.ApplyResources(Me.BtnNextExtType, "BtnNextExtType")
        Me.BtnNextExtType.FlatAppearance.BorderSize = 0
        Me.BtnNextExtType.Image = My.Resources.Resources.IpMechNext
        Me.BtnNextExtType.Name = "BtnNextExtType"
        Me.BtnNextExtType.TabStop = False
        Me.BtnNextExtType.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'PictureBox7
        '
        resources.ApplyResources(Me.PictureBox7, "PictureBox7")
        Me.PictureBox7.Image = My.Resources.Resources.ExtendSteels2
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.TabStop = False
        '
        'Extend2
        '
        resources.ApplyResources(Me.Extend2, "Extend2")
        Me.Extend2.BackColor = System.Drawing.SystemColors.Control
        Me.Extend2.Controls.Add(Me.CheckCutReference)
        Me.Extend2.Controls.Add(Me.CheckCutSelected)
        Me.Extend2.Controls.Add(Me.CheckCutBoth)
        Me.Extend2.Controls.Add(Me.PictureBox4)
        Me.Extend2.Controls.Add(Me.PictureBox3)
        Me.Extend2.Controls.Add(Me.PictureBox2)
        Me.Extend2.Controls.Add(Me.btnConfirmExtend)
        Me.Extend2.Name = "Extend2"
        '
        'CheckCutReference
        '
        resources.ApplyResources(Me.CheckCutReference, "CheckCutReference")
        Me.CheckCutReference.Name = "CheckCutReference"
        Me.CheckCutReference.UseVisualStyleBackColor = True
        '
        'CheckCutSelected
        '
        resources.ApplyResources(Me.CheckCutSelected, "CheckCutSelected")
        Me.CheckCutSelected.Name = "CheckCutSelected"
        Me.CheckCutSelected.UseVisualStyleBackColor = True
        '
        'CheckCutBoth
        '
        resources.ApplyResources(Me.CheckCutBoth, "CheckCutBoth")
        Me.CheckCutBoth.Checked = True
        Me.CheckCutBoth.Name = "CheckCutBoth"
        Me.CheckCutBoth.TabStop = True
        Me.CheckCutBoth.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        resources.ApplyResources(Me.PictureBox4, "PictureBox4")
        Me.PictureBox4.Image = My.Resources.Resources.ExtendNew2
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        resources.ApplyResources(Me.PictureBox3, "PictureBox3")
        Me.PictureBox3.Image = My.Resources.Resources.ExtendNew1
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Image = My.Resources.Resources.ExtendNew0
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'btnConfirmExtend
        '
        resources.ApplyResources(Me.btnConfirmExtend, "btnConfirmExtend")
        Me.btnConfirmExtend.FlatAppearance.BorderSize = 0
        Me.btnConfirmExtend.Image = My.Resources.Resources.IpMech_04
        Me.btnConfirmExtend.Name = "btnConfirmExtend"
        Me.btnConfirmExtend.TabStop = False
        Me.btnConfirmExtend.UseVisualStyleBackColor = True
        '
        'Extend3
        '
        resources.ApplyResources(Me.Extend3, "Extend3")
        Me.Extend3.BackColor = System.Drawing.SystemColors.Control
        Me.Extend3.Controls.Add(Me.BtnConfirmExtendToFace)
        Me.Extend3.Controls.Add(Me.Label8)
        Me.Extend3.Controls.Add(Me.PictureBox8)
        Me.Extend3.Name = "Extend3"
        '
        'BtnConfirmExtendToFace
        '
        resources.ApplyResources(Me.BtnConfirmExtendToFace, "BtnConfirmExtendToFace")
        Me.BtnConfirmExtendToFace.FlatAppearance.BorderSize = 0
        Me.BtnConfirmExtendToFace.Image = My.Resources.Resources.IpMech_04
        Me.BtnConfirmExtendToFace.Name = "BtnConfirmExtendToFace"
        Me.BtnConfirmExtendToFace.TabStop = False
        Me.BtnConfirmExtendToFace.UseVisualStyleBackColor = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'PictureBox8
        '
        resources.ApplyResources(Me.PictureBox8, "PictureBox8")
        Me.PictureBox8.Image = My.Resources.Resources.ExtendSteelPlane
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.TabStop = False
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.FlatAppearance.BorderSize = 0
        Me.btnCancel.Image = My.Resources.Resources.IpMech_05
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabStop = False
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'dlgSteelsNewTrimExtend
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.PanelToll)
        Me.Controls.Add(Me.TabSelection)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteelsNewTrimExtend"
        CType(Me.PicturePreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelToll.ResumeLayout(False)
        Me.PanelToll.PerformLayout()
        Me.TabSelection.ResumeLayout(False)
        Me.Trim0.ResumeLayout(False)
        Me.Trim0.PerformLayout()
        Me.Trim1.ResumeLayout(False)
        Me.Trim1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Trim2.ResumeLayout(False)
        Me.Trim2.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Extend0.ResumeLayout(False)
        Me.Extend0.PerformLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Extend1.ResumeLayout(False)
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Extend2.ResumeLayout(False)
        Me.Extend2.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Extend3.ResumeLayout(False)
        Me.Extend3.PerformLayout()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PicturePreview As PictureBox
    Friend WithEvents lblInfo As Label
    Friend WithEvents btnSelTrim As Button
    Friend WithEvents PanelToll As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtEndToll As TextBox
    Friend WithEvents txtStartToll As TextBox
    Friend WithEvents TabSelection As TabControl
    Friend WithEvents Trim0 As TabPage
    Friend WithEvents Trim1 As TabPage
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents BtnSelRefTrim As Button
    Friend WithEvents ToggleOnlyFaces As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Extend2 As TabPage
    Friend WithEvents btnConfirmExtend As Button
    Friend WithEvents CheckCutReference As RadioButton
    Friend WithEvents CheckCutSelected As RadioButton
    Friend WithEvents CheckCutBoth As RadioButton
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents Trim2 As TabPage
    Friend WithEvents Label5 As Label
    Friend WithEvents PictureBox5 As PictureBox
    Friend WithEvents BtnConfirmTrim As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents Extend0 As TabPage
    Friend WithEvents Extend1 As TabPage
    Friend WithEvents Label6 As Label
    Friend WithEvents PictureBox6 As PictureBox
    Friend WithEvents PictureBox7 As PictureBox
    Friend WithEvents Label7 As Label
    Friend WithEvents BtnNextToExtend As Button
    Friend WithEvents BtnNextExtType As Button
    Friend WithEvents Extend3 As TabPage
    Friend WithEvents BtnConfirmExtendToFace As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents PictureBox8 As PictureBox
End Class
