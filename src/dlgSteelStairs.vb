' Declares part of a Windows Forms dialog class, made up of its designer-created controls, two
' user32 entry points for setting focus and posting window messages, four Boolean state flags and
' the key-down and key-up message codes.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Math
Imports System.Threading

Imports Microsoft.VisualBasic
Imports IMPDialogMgr

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dlgSteelStairs
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' These controls are declared WithEvents, so handlers in the partial class can attach to their
    ''' events through Handles clauses.
    ''' </summary>
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents ToggleUserSteps As System.Windows.Forms.CheckBox
    Friend WithEvents UltraDropDownInfoStep As Infragistics.Win.Misc.UltraDropDownButton
    Friend WithEvents PopupContainerInfoClimb As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents GroupInfoClimb As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents dlgLibSetting As System.Windows.Forms.Button
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents txtLatC As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents txtStepOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents ToggleLandingNotLastStep As System.Windows.Forms.CheckBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtLandingThickness As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can update these controls
    ''' directly.
    ''' </summary>
    Friend WithEvents TimerCloseUp As System.Windows.Forms.Timer

    ''' <summary>
    ''' SetFocus returns the handle of the window that had focus before, or zero on failure.
    ''' </summary>
    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" _
      (ByVal hWnd As Integer) As Integer

    ''' <summary>
    ''' PostMessage queues the message and returns without waiting for it to be handled, and a
    ''' nonzero result means it was queued.
    ''' </summary>
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" _
    (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, _
    ByVal lParam As String) As Integer

    ''' <summary>
    ''' Boolean fields start as False until code sets them.
    ''' </summary>
    Private m_bOnInit As Boolean
    Private m_bOnEdit As Boolean
    Private m_bApplyPressed As Boolean
    Private m_bUpdateNeed As Boolean

    ' History:
    ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/winui/winui/windowsuserinterface/windowing/keyboardinput/keyboardinputreference/keyboardinputmessages/wm_keyup.asp
    Const WM_KEYDOWN As Integer = &H100
    ''' <summary>
    ''' WM_KEYUP is one more than WM_KEYDOWN, following the Win32 keyboard message numbering.
    ''' </summary>
    Const WM_KEYUP As Integer = &H101
End Class
