' Partial Windows Forms dialog class holding the dialog's Win32 imports, designer controls and
' state fields. Two user32 functions and two key-message constants sit beside the controls, which
' are declared WithEvents so that Handles clauses can bind event procedures to them. The private
' fields hold edit and init flags, several Int32 IDs, and references to placement, part, element,
' page and application objects that the class's methods share.
Imports interop.ICApiIronCAD

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class dlgSteels
    Inherits System.Windows.Forms.Form

#Region "API Module"

    ' Declare API Functions
    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Int32) As Int32
    ''' <summary>
    ''' PostMessage queues the message on the target window's thread and returns at once without
    ''' waiting for it to be handled; a nonzero result means the message was queued.
    ''' </summary>
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As String) As Int32

    ''' <summary>
    ''' These are the standard Windows values for key-press and key-release messages, so a posted
    ''' key press is normally followed by a matching release.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101

#End Region

    ''' <summary>
    ''' The Windows Forms designer uses this container to track non-visual components that must be
    ''' disposed with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend makes these controls reachable from elsewhere in the assembly.
    ''' </summary>
    Friend WithEvents ToggleEndSection As System.Windows.Forms.CheckBox
    Friend WithEvents ComboOrientStart As System.Windows.Forms.ComboBox
    Friend WithEvents ToggleStartSection As System.Windows.Forms.CheckBox
    Friend WithEvents btnRot2 As System.Windows.Forms.Button
    Friend WithEvents btnRot1 As System.Windows.Forms.Button
    Friend WithEvents OptPosLat As System.Windows.Forms.RadioButton
    Friend WithEvents OptPosTop As System.Windows.Forms.RadioButton
    Friend WithEvents ToggleCreateJTAttach As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleEnds As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' This is an Infragistics container that shows a control as a popup.
    ''' </summary>
    Friend WithEvents PopupContainerEnds As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents UltraToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents PanelLicExpired As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblLicExpired As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnTriBall As System.Windows.Forms.Button
    Friend WithEvents btnCalcLen As System.Windows.Forms.Button
    Friend WithEvents lblCodeNotFound As System.Windows.Forms.Label
    Friend WithEvents lblThicknessNotFound As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents StatusLabelDatFile As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ComboCustomTitles As System.Windows.Forms.ComboBox
    Friend WithEvents ComboCustomValues As System.Windows.Forms.ComboBox
    Friend WithEvents GridCustom As System.Windows.Forms.DataGridView
    Friend WithEvents ToggleTriBallOnExit As System.Windows.Forms.CheckBox
    Friend WithEvents btnTop2 As System.Windows.Forms.Button
    Friend WithEvents BtnTop1 As System.Windows.Forms.Button
    Friend WithEvents btnTop As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboRound As System.Windows.Forms.ComboBox
    Friend WithEvents ToggleCutEnd As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleCutStart As System.Windows.Forms.CheckBox
    Friend WithEvents txtCutToll As System.Windows.Forms.TextBox
    Friend WithEvents lblCutToll As System.Windows.Forms.Label
    Friend WithEvents txtUserNamePrefix As System.Windows.Forms.TextBox
    Friend WithEvents ToggleUserNamePrefix As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleTriBallOnStart As System.Windows.Forms.CheckBox
    Friend WithEvents ComboEditMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboPartName As System.Windows.Forms.ComboBox
    Friend WithEvents TogglePlaceAlongWire As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Booleans start as False and the Int32 IDs start at 0 until code assigns them.
    ''' </summary>
    Private m_bOnEdit As Boolean
    Private m_bOnInit As Boolean
    Private m_iIDNorma As Int32
    Private m_iIDFamily As Int32
    Private m_iIDComponent As Int32
    Private m_iIDCurrentComponent As Int32
    ''' <summary>
    ''' Reference fields start as Nothing, so code that reads them must first check that they have
    ''' been set.
    ''' </summary>
    Private m_cPlacement As Placement
    ''' <summary>
    ''' These fields are typed as Object, so calls through them are resolved late-bound at run time.
    ''' </summary>
    Private m_objShapePart As Object
    Private m_cIZElement As IZElement
    Private m_bLicenseExpired As Boolean
    Private m_cCompToEdit As IPROSteels
    Private m_objPage As Object
    Private m_cIZBaseApp As IZBaseApp

End Class
