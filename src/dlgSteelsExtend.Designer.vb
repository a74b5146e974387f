<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSteelsExtend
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteelsExtend))
        Me.PicturePreview = New System.Windows.Forms.PictureBox()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.lblJType = New System.Windows.Forms.Label()
        Me.ComboJoin = New System.Windows.Forms.ComboBox()
        CType(Me.PicturePreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PicturePreview
        '
        Me.PicturePreview.Image = My.Resources.ExtendSteels1
        resources.ApplyResources(Me.PicturePreview, "PicturePreview")
        Me.PicturePreview.Name = "PicturePreview"
        Me.PicturePreview.TabStop = False
        '
        'btnNext
        '
        Me.btnNext.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnNext, "btnNext")
        Me.btnNext.Image = My.Resources.IpMechNext
        Me.btnNext.Name = "btnNext"
        Me.btnNext.TabStop = False
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'btnCancel
        '
        Me.btnCancel.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Image = My.Resources.IpMech_05
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabStop = False
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Image = My.Resources.IpMech_04
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabStop = False
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'lblJType
        '
        resources.ApplyResources(Me.lblJType, "lblJType")
        Me.lblJType.Name = "lblJType"
        '
        'ComboJoin
        '
        Me.ComboJoin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboJoin.FormattingEnabled = True
        Me.ComboJoin.Items.AddRange(New Object() {resources.GetString("ComboJoin.Items"), resources.GetString("ComboJoin.Items1"), resources.GetString("ComboJoin.Items2")})
        resources.ApplyResources(Me.ComboJoin, "ComboJoin")
        Me.ComboJoin.Name = "ComboJoin"
        '
        'dlgSteelsExtend
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ComboJoin)
        Me.Controls.Add(Me.lblJType)
        Me.Controls.Add(Me.PicturePreview)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteelsExtend"
        CType(Me.PicturePreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PicturePreview As System.Windows.Forms.PictureBox
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblJType As System.Windows.Forms.Label
    Friend WithEvents ComboJoin As System.Windows.Forms.ComboBox
End Class
