' A dialog lets the user edit the offset of an IPROCut operation, then apply it or cancel. The
' caller must assign IPROCutSteel before showing the form, because load, activation and closing
' all use m_cCutSteel without a null check. On load, the form restores its saved position, keeps
' it within the host frame, shows the computed offset and turns the triball on. The offset is
' pushed into the cut on validation, Tab or Enter. Every close resets the interactor, removes the
' preview and returns focus to the host window.
Imports System.Windows.Forms
Imports IPROFasteners

Public Class dlgCutSteel
    Private m_cCutSteel As IPROCut

    Public Sub New()

        Utils.setActiveLanguage()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub

    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" (ByVal hWnd As Integer) As Integer
    Private Declare Function apiPostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101

    Public WriteOnly Property IPROCutSteel As IPROCut
        Set(ByVal value As IPROCut)
            m_cCutSteel = value
        End Set
    End Property
    ''' <summary>
    ''' The dialog is recentred on the host frame when its left edge lies outside the frame's
    ''' horizontal span, or its top lies outside the vertical span. For example, a frame from 0 to
    ''' 1000 and a width of 300 give Left = 500 - 150 = 350. Any exception leaves the position
    ''' unchanged.
    ''' </summary>
    Private Sub SetDialogPosition()
        Try
            Dim iZFrame As interop.ICApiIronCAD.IZFrame = m_cCutSteel.ICBaseApp.Frame
            Dim left As Integer
            Dim bottom As Integer
            Dim right As Integer
            Dim top As Integer
            iZFrame.GetWindowRect(left, top, right, bottom)
            Dim l As Integer = Me.Left
            Dim t As Integer = Me.Top
            If l < left Or l > right Then
                ' The / operator yields a Double, which is rounded when it is stored in the
                ' Integer.
                l = (left + right) / 2 - Me.Width / 2
            End If
            If t > bottom Or t < top Then
                t = (bottom + top) / 2 - Me.Height / 2
            End If
            Me.Left = l
            Me.Top = t
        Catch ex As Exception

        End Try
    End Sub
    Private Sub dlgCutSteel_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            Call HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception
        End Try
        ' This restores the position saved in FormClosed, with the current value as the default on
        ' first use. It must run before SetDialogPosition so the restored values get checked
        ' against the frame.
        Me.Top = Val(GetSetting("IronPROXT-IPROCutSteel", "Dialog", "Top", Me.Top))
        Me.Left = Val(GetSetting("IronPROXT-IPROCutSteel", "Dialog", "Left", Me.Left))
        SetDialogPosition()
        ' The offset is rounded to the cut's precision, and commas become periods so that Val can
        ' read the text back later.
        txtOffset.Text = Math.Round(m_cCutSteel.CalcOffset(), m_cCutSteel.Precision).ToString.Replace(",", ".")
        ActivateTriBall()
    End Sub
    Private Sub dlgCutSteel_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SaveSetting("IronPROXT-IPROCutSteel", "Dialog", "Top", Me.Top)
        SaveSetting("IronPROXT-IPROCutSteel", "Dialog", "Left", Me.Left)
        ' This runs for both OK and Cancel, since both leave through Close.
        m_cCutSteel.ResetInteractor()
        m_cCutSteel.RemovePreview()
        Try
            Dim hWnd As Integer = m_cCutSteel.ICBaseApp.Frame.HWND
            apiSetFocus(hWnd)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each reactivation refreshes the offset text. It reselects the preview element unless that
    ''' element is already first in the selection.
    ''' </summary>
    Private Sub dlgCutSteel_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        Try
            Dim bDoColorize As Boolean = False
            Dim oZSceneDoc As interop.ICApiIronCAD.IZSceneDoc = m_cCutSteel.ICBaseApp.ActiveDoc
            txtOffset.Text = Math.Round(m_cCutSteel.CalcOffset(), m_cCutSteel.Precision).ToString.Replace(",", ".")

            Dim oSelectionMgr As interop.ICApiIronCAD.IZSelectionMgr = oZSceneDoc.SelectionMgr
            Dim ElementsInSelection As Object = oSelectionMgr.GetSelectedElements
            If ElementsInSelection.length > 0 Then
                Dim oSelElement As interop.ICApiIronCAD.IZElement = ElementsInSelection(0)
                If oSelElement.Id = m_cCutSteel.PreviewElement.Id Then
                    Exit Sub
                End If
            End If
            oSelectionMgr.RemoveAllFromSelection()
            oSelectionMgr.AddElementToSelection(m_cCutSteel.PreviewElement, True)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnTriBall_Click(sender As System.Object, e As System.EventArgs) Handles btnTriBall.Click
        ToggleTriBall()
    End Sub
    Private Sub txtOffset_Validated(sender As System.Object, e As System.EventArgs) Handles txtOffset.Validated
        ' Val stops at the first character it cannot parse and returns 0 for empty text, so
        ' unreadable input sets a zero offset.
        Dim dVal As Double = Val(txtOffset.Text.Replace(",", "."))
        m_cCutSteel.SetOffset(dVal)
    End Sub
    Private Sub txtOffset_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtOffset.KeyPress
        ' Tab or Enter commits the value at once and moves focus to the triball button. Leaving
        ' the box then also raises Validated, which sets the same value again.
        If e.KeyChar = vbTab Or e.KeyChar = vbCr Then
            Dim dVal As Double = Val(txtOffset.Text.Replace(",", "."))
            m_cCutSteel.SetOffset(dVal)
            btnTriBall.Focus()
        End If
    End Sub
    Private Sub ToggleTriBall()
        ' With API version 21 or higher, the document toggles the triball itself. Older hosts get
        ' focus moved to the frame window and a posted key-down message instead.
        If Val(m_cCutSteel.ICBaseApp.ApiVersion) >= 21 Then
            Dim oZSceneDoc As interop.ICApiIronCAD.IZSceneDoc = m_cCutSteel.ICBaseApp.ActiveDoc
            If oZSceneDoc.IsTriballActive Then
                oZSceneDoc.ActivateTriball(False, Nothing)
            Else
                oZSceneDoc.ActivateTriball(True, Nothing)
            End If
        Else
            Dim hWnd As Integer = m_cCutSteel.ICBaseApp.Frame.HWND
            apiSetFocus(hWnd)
            apiPostMessage(hWnd, WM_KEYDOWN, 121, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Unlike ToggleTriBall, this only ever requests activation on newer API versions.
    ''' </summary>
    Private Sub ActivateTriBall()
        If Val(m_cCutSteel.ICBaseApp.ApiVersion) >= 21 Then
            Dim oZSceneDoc As interop.ICApiIronCAD.IZSceneDoc = m_cCutSteel.ICBaseApp.ActiveDoc
            oZSceneDoc.ActivateTriball(True, Nothing)
            oZSceneDoc.ActivateTriball(True, Nothing)
        Else
            Dim hWnd As Integer = m_cCutSteel.ICBaseApp.Frame.HWND
            apiSetFocus(hWnd)
            apiPostMessage(hWnd, WM_KEYDOWN, 121, Nothing)
        End If
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' The cut is applied before Close, so the FormClosed cleanup removes the preview only
        ' after ApplyCut has run.
        m_cCutSteel.ApplyCut()
        Me.Close()
    End Sub
End Class
