' Declares the state flags, Win32 key-message constants and user32 imports for a railings dialog
' form, and releases its component container when the form is disposed.
Imports IPRO.FasteningsAPI
Imports System.Drawing
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinListView
Imports IPRO.IPROLibrary
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dlgRailings
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form

#Region "variabili membro"
    Private m_bOnInit As Boolean
    Private m_cIPRORailings As IPRORailings
    Private m_bOnEdit As Boolean
    Private m_bApplyPressed As Boolean

#End Region

#Region "costanti"
    ''' <summary>
    ''' These are the standard Win32 message identifiers for a key press and a key release, used as
    ''' the wMsg argument of PostMessage.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100 'Premuto
    Private Const WM_KEYUP As Integer = &H101 'Rilasciato
#End Region

#Region "API"
    ''' <summary>
    ''' Calls the Win32 SetFocus entry point directly, giving keyboard focus to the window whose
    ''' handle is passed.
    ''' </summary>
    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
    'carattere da inviare
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
#End Region

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on explicit disposal, not during finalization, and only
            ' if a container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form still tears down even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
