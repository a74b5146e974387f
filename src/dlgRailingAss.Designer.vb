<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgRailingAss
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgRailingAss))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.dlgLibSetting = New System.Windows.Forms.Button()
        Me.btnTriBall = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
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
        Me.ToggleMirror = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtLength = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TimerCloseUp = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox3.SuspendLayout()
        Me.GroupRailingAss.SuspendLayout()
        CType(Me.GridParams, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraListViewRailingAss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolViewRailingAss.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'dlgLibSetting
        '
        resources.ApplyResources(Me.dlgLibSetting, "dlgLibSetting")
        Me.dlgLibSetting.FlatAppearance.BorderSize = 0
        Me.dlgLibSetting.Image = My.Resources.Resources.folder_wrench
        Me.dlgLibSetting.Name = "dlgLibSetting"
        Me.dlgLibSetting.TabStop = False
        Me.dlgLibSetting.UseVisualStyleBackColor = True
        '
        'btnTriBall
        '
        resources.ApplyResources(Me.btnTriBall, "btnTriBall")
        Me.btnTriBall.FlatAppearance.BorderSize = 0
        Me.btnTriBall.Image = My.Resources.Resources.IpMech_02
        Me.btnTriBall.Name = "btnTriBall"
        Me.btnTriBall.TabStop = False
        Me.btnTriBall.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.FlatAppearance.BorderSize = 0
        Me.btnApply.Image = My.Resources.Resources.IpMech_03
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabStop = False
        Me.btnApply.UseVisualStyleBackColor = True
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
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.GroupRailingAss)
        Me.GroupBox3.Controls.Add(Me.ToggleMirror)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.txtLength)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.txtHeight)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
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
        Me.dropBtnRailingAss.Style = CType(1, Infragistics.Win.Misc.SplitButtonDisplayStyle)
        Me.dropBtnRailingAss.Tag = "1"
        Me.dropBtnRailingAss.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'PopupContainerRailingAss
        '
        Me.PopupContainerRailingAss.DropDownResizeHandleStyle = CType(3, Infragistics.Win.DropDownResizeHandleStyle)
        Me.PopupContainerRailingAss.PopupControl = Me.UltraListViewRailingAss
        '
        'UltraListViewRailingAss
        '
        resources.ApplyResources(Me.UltraListViewRailingAss, "UltraListViewRailingAss")
        Appearance1.BackColorAlpha = Infragistics.Win.Alpha.Opaque
        Appearance1.ForegroundAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        resources.ApplyResources(Appearance1, "Appearance1")
        Me.UltraListViewRailingAss.Appearance = Appearance1
        Me.UltraListViewRailingAss.ItemSettings.HideSelection = False
        Me.UltraListViewRailingAss.ItemSettings.HotTracking = True
        Appearance2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Appearance2, "Appearance2")
        Me.UltraListViewRailingAss.ItemSettings.SelectedAppearance = Appearance2
        Me.UltraListViewRailingAss.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.Single
        Me.UltraListViewRailingAss.Name = "UltraListViewRailingAss"
        Me.UltraListViewRailingAss.View = CType(4, Infragistics.Win.UltraWinListView.UltraListViewStyle)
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
        Me.ToolStripDropDownButton3.Image = My.Resources.Resources.attributes_display
        Me.ToolStripDropDownButton3.Name = "ToolStripDropDownButton3"
        '
        'tsRailingAssListDetails
        '
        resources.ApplyResources(Me.tsRailingAssListDetails, "tsRailingAssListDetails")
        Me.tsRailingAssListDetails.Image = My.Resources.Resources.application_view_detail
        Me.tsRailingAssListDetails.Name = "tsRailingAssListDetails"
        '
        'tsRailingAssListIcons
        '
        resources.ApplyResources(Me.tsRailingAssListIcons, "tsRailingAssListIcons")
        Me.tsRailingAssListIcons.Image = My.Resources.Resources.application_view_icons
        Me.tsRailingAssListIcons.Name = "tsRailingAssListIcons"
        '
        'tsRailingAssListTiles
        '
        resources.ApplyResources(Me.tsRailingAssListTiles, "tsRailingAssListTiles")
        Me.tsRailingAssListTiles.Image = My.Resources.Resources.application_view_tile
        Me.tsRailingAssListTiles.Name = "tsRailingAssListTiles"
        '
        'ToggleMirror
        '
        resources.ApplyResources(Me.ToggleMirror, "ToggleMirror")
        Me.ToggleMirror.Name = "ToggleMirror"
        Me.ToggleMirror.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'txtLength
        '
        resources.ApplyResources(Me.txtLength, "txtLength")
        Me.txtLength.Name = "txtLength"
        Me.txtLength.TabStop = False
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
        'txtHeight
        '
        resources.ApplyResources(Me.txtHeight, "txtHeight")
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'StatusStrip
        '
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        Me.StatusStrip.Name = "StatusStrip"
        '
        'StatusLabel
        '
        resources.ApplyResources(Me.StatusLabel, "StatusLabel")
        Me.StatusLabel.Name = "StatusLabel"
        '
        'dlgRailingAss
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.UltraListViewRailingAss)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.dlgLibSetting)
        Me.Controls.Add(Me.btnTriBall)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgRailingAss"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupRailingAss.ResumeLayout(False)
        Me.GroupRailingAss.PerformLayout()
        CType(Me.GridParams, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraListViewRailingAss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolViewRailingAss.ResumeLayout(False)
        Me.ToolViewRailingAss.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dlgLibSetting As System.Windows.Forms.Button
    Friend WithEvents btnTriBall As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ToggleMirror As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtLength As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupRailingAss As System.Windows.Forms.GroupBox
    Friend WithEvents GridParams As System.Windows.Forms.DataGridView
    Friend WithEvents dropBtnRailingAss As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ToolViewRailingAss As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownButton3 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsRailingAssListDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsRailingAssListIcons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsRailingAssListTiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UltraListViewRailingAss As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents PopupContainerRailingAss As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimerCloseUp As System.Windows.Forms.Timer
End Class
