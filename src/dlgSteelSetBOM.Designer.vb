<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSteelSetBOM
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteelSetBOM))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtUserNamePrefix = New System.Windows.Forms.TextBox()
        Me.ComboPartName = New System.Windows.Forms.ComboBox()
        Me.ToggleUserNamePrefix = New System.Windows.Forms.CheckBox()
        Me.txtBOMPrefix = New System.Windows.Forms.TextBox()
        Me.ComboPNMode = New System.Windows.Forms.ComboBox()
        Me.TogglePNPrefix = New System.Windows.Forms.CheckBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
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
        Me.txtUserNamePrefix.Name = "txtUserNamePrefix"
        '
        'ComboPartName
        '
        resources.ApplyResources(Me.ComboPartName, "ComboPartName")
        Me.ComboPartName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPartName.DropDownWidth = 250
        Me.ComboPartName.FormattingEnabled = True
        Me.ComboPartName.Items.AddRange(New Object() {resources.GetString("ComboPartName.Items"), resources.GetString("ComboPartName.Items1"), resources.GetString("ComboPartName.Items2")})
        Me.ComboPartName.Name = "ComboPartName"
        '
        'ToggleUserNamePrefix
        '
        resources.ApplyResources(Me.ToggleUserNamePrefix, "ToggleUserNamePrefix")
        Me.ToggleUserNamePrefix.BackColor = System.Drawing.Color.Transparent
        Me.ToggleUserNamePrefix.Name = "ToggleUserNamePrefix"
        Me.ToggleUserNamePrefix.UseVisualStyleBackColor = False
        '
        'txtBOMPrefix
        '
        resources.ApplyResources(Me.txtBOMPrefix, "txtBOMPrefix")
        Me.txtBOMPrefix.Name = "txtBOMPrefix"
        '
        'ComboPNMode
        '
        resources.ApplyResources(Me.ComboPNMode, "ComboPNMode")
        Me.ComboPNMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPNMode.DropDownWidth = 220
        Me.ComboPNMode.FormattingEnabled = True
        Me.ComboPNMode.Name = "ComboPNMode"
        '
        'TogglePNPrefix
        '
        resources.ApplyResources(Me.TogglePNPrefix, "TogglePNPrefix")
        Me.TogglePNPrefix.BackColor = System.Drawing.Color.Transparent
        Me.TogglePNPrefix.Name = "TogglePNPrefix"
        Me.TogglePNPrefix.UseVisualStyleBackColor = False
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.FlatAppearance.BorderSize = 0
        Me.btnOk.Image = My.Resources.Resources.IpMech_04
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabStop = False
        Me.btnOk.UseVisualStyleBackColor = True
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
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Name = "Label2"
        '
        'dlgSteelSetBOM
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtUserNamePrefix)
        Me.Controls.Add(Me.ComboPartName)
        Me.Controls.Add(Me.ToggleUserNamePrefix)
        Me.Controls.Add(Me.txtBOMPrefix)
        Me.Controls.Add(Me.ComboPNMode)
        Me.Controls.Add(Me.TogglePNPrefix)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteelSetBOM"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtUserNamePrefix As System.Windows.Forms.TextBox
    Friend WithEvents ComboPartName As System.Windows.Forms.ComboBox
    Friend WithEvents ToggleUserNamePrefix As System.Windows.Forms.CheckBox
    Friend WithEvents txtBOMPrefix As System.Windows.Forms.TextBox
    Friend WithEvents ComboPNMode As System.Windows.Forms.ComboBox
    Friend WithEvents TogglePNPrefix As System.Windows.Forms.CheckBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
