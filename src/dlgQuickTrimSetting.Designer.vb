<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgQuickTrimSetting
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgQuickTrimSetting))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtEndToll = New System.Windows.Forms.TextBox()
        Me.txtStartToll = New System.Windows.Forms.TextBox()
        Me.BtnConfirmTrim = New System.Windows.Forms.Button()
        Me.txtMinLen = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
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
        Me.txtEndToll.TabStop = False
        '
        'txtStartToll
        '
        resources.ApplyResources(Me.txtStartToll, "txtStartToll")
        Me.txtStartToll.Name = "txtStartToll"
        Me.txtStartToll.TabStop = False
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
        'txtMinLen
        '
        resources.ApplyResources(Me.txtMinLen, "txtMinLen")
        Me.txtMinLen.Name = "txtMinLen"
        Me.txtMinLen.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtEndToll)
        Me.GroupBox1.Controls.Add(Me.txtStartToll)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'dlgQuickTrimSetting
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtMinLen)
        Me.Controls.Add(Me.BtnConfirmTrim)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgQuickTrimSetting"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEndToll As System.Windows.Forms.TextBox
    Friend WithEvents txtStartToll As System.Windows.Forms.TextBox
    Friend WithEvents BtnConfirmTrim As System.Windows.Forms.Button
    Friend WithEvents txtMinLen As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
