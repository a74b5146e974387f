<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSteelStairsDir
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSteelStairsDir))
        Me.btnLateralFolder = New System.Windows.Forms.Button()
        Me.txtLateralFolder = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.btnStepsFolder = New System.Windows.Forms.Button()
        Me.txtStepsFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnLandingFolder = New System.Windows.Forms.Button()
        Me.txtLandingFolder = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnRailingFolder = New System.Windows.Forms.Button()
        Me.txtRailingFolder = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnInterRailFolder = New System.Windows.Forms.Button()
        Me.txtInteRailFolder = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnHandrailFolder = New System.Windows.Forms.Button()
        Me.txtHandrailFolder = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnKickStripsFolder = New System.Windows.Forms.Button()
        Me.txtKickStripsFolder = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtAssRailingFolder = New System.Windows.Forms.TextBox()
        Me.btnAssRailingFolder = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnLateralFolder
        '
        resources.ApplyResources(Me.btnLateralFolder, "btnLateralFolder")
        Me.btnLateralFolder.Name = "btnLateralFolder"
        Me.btnLateralFolder.UseVisualStyleBackColor = True
        '
        'txtLateralFolder
        '
        resources.ApplyResources(Me.txtLateralFolder, "txtLateralFolder")
        Me.txtLateralFolder.Name = "txtLateralFolder"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'btnStepsFolder
        '
        resources.ApplyResources(Me.btnStepsFolder, "btnStepsFolder")
        Me.btnStepsFolder.Name = "btnStepsFolder"
        Me.btnStepsFolder.UseVisualStyleBackColor = True
        '
        'txtStepsFolder
        '
        resources.ApplyResources(Me.txtStepsFolder, "txtStepsFolder")
        Me.txtStepsFolder.Name = "txtStepsFolder"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'btnLandingFolder
        '
        resources.ApplyResources(Me.btnLandingFolder, "btnLandingFolder")
        Me.btnLandingFolder.Name = "btnLandingFolder"
        Me.btnLandingFolder.UseVisualStyleBackColor = True
        '
        'txtLandingFolder
        '
        resources.ApplyResources(Me.txtLandingFolder, "txtLandingFolder")
        Me.txtLandingFolder.Name = "txtLandingFolder"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'btnRailingFolder
        '
        resources.ApplyResources(Me.btnRailingFolder, "btnRailingFolder")
        Me.btnRailingFolder.Name = "btnRailingFolder"
        Me.btnRailingFolder.UseVisualStyleBackColor = True
        '
        'txtRailingFolder
        '
        resources.ApplyResources(Me.txtRailingFolder, "txtRailingFolder")
        Me.txtRailingFolder.Name = "txtRailingFolder"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'btnInterRailFolder
        '
        resources.ApplyResources(Me.btnInterRailFolder, "btnInterRailFolder")
        Me.btnInterRailFolder.Name = "btnInterRailFolder"
        Me.btnInterRailFolder.UseVisualStyleBackColor = True
        '
        'txtInteRailFolder
        '
        resources.ApplyResources(Me.txtInteRailFolder, "txtInteRailFolder")
        Me.txtInteRailFolder.Name = "txtInteRailFolder"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'btnHandrailFolder
        '
        resources.ApplyResources(Me.btnHandrailFolder, "btnHandrailFolder")
        Me.btnHandrailFolder.Name = "btnHandrailFolder"
        Me.btnHandrailFolder.UseVisualStyleBackColor = True
        '
        'txtHandrailFolder
        '
        resources.ApplyResources(Me.txtHandrailFolder, "txtHandrailFolder")
        Me.txtHandrailFolder.Name = "txtHandrailFolder"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'btnKickStripsFolder
        '
        resources.ApplyResources(Me.btnKickStripsFolder, "btnKickStripsFolder")
        Me.btnKickStripsFolder.Name = "btnKickStripsFolder"
        Me.btnKickStripsFolder.UseVisualStyleBackColor = True
        '
        'txtKickStripsFolder
        '
        resources.ApplyResources(Me.txtKickStripsFolder, "txtKickStripsFolder")
        Me.txtKickStripsFolder.Name = "txtKickStripsFolder"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtAssRailingFolder
        '
        resources.ApplyResources(Me.txtAssRailingFolder, "txtAssRailingFolder")
        Me.txtAssRailingFolder.Name = "txtAssRailingFolder"
        '
        'btnAssRailingFolder
        '
        resources.ApplyResources(Me.btnAssRailingFolder, "btnAssRailingFolder")
        Me.btnAssRailingFolder.Name = "btnAssRailingFolder"
        Me.btnAssRailingFolder.UseVisualStyleBackColor = True
        '
        'dlgSteelStairsDir
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnKickStripsFolder)
        Me.Controls.Add(Me.txtKickStripsFolder)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnHandrailFolder)
        Me.Controls.Add(Me.txtHandrailFolder)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnInterRailFolder)
        Me.Controls.Add(Me.txtInteRailFolder)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnAssRailingFolder)
        Me.Controls.Add(Me.btnRailingFolder)
        Me.Controls.Add(Me.txtAssRailingFolder)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtRailingFolder)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnLandingFolder)
        Me.Controls.Add(Me.txtLandingFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnStepsFolder)
        Me.Controls.Add(Me.txtStepsFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnLateralFolder)
        Me.Controls.Add(Me.txtLateralFolder)
        Me.Controls.Add(Me.Label27)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgSteelStairsDir"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnLateralFolder As Button
    Friend WithEvents txtLateralFolder As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents btnStepsFolder As Button
    Friend WithEvents txtStepsFolder As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnLandingFolder As Button
    Friend WithEvents txtLandingFolder As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents btnRailingFolder As Button
    Friend WithEvents txtRailingFolder As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents btnInterRailFolder As Button
    Friend WithEvents txtInteRailFolder As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents btnHandrailFolder As Button
    Friend WithEvents txtHandrailFolder As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents btnKickStripsFolder As Button
    Friend WithEvents txtKickStripsFolder As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents btnApply As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents txtAssRailingFolder As TextBox
    Friend WithEvents btnAssRailingFolder As Button
End Class
