' Stand-in for IronCAD's main frame window: its handle is the application's hwnd (add-in dialogs are owned by it);
' a text box takes commands, another shows the answers.
Imports System.Drawing

Namespace IronCADHost

    Public Class MainForm
        Inherits Form

        Friend WithEvents txtOutput As TextBox
        Friend WithEvents txtCommand As TextBox

        ''' <summary>Raised when the user enters a command.</summary>
        Public Event CommandEntered(ByVal strLine As String)

        Public Sub New()
            Text = "IronCAD stand-in"
            ClientSize = New Size(900, 600)
            txtOutput = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                          .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9)}
            txtCommand = New TextBox With {.Dock = DockStyle.Bottom}
            Controls.Add(txtOutput)
            Controls.Add(txtCommand)
        End Sub

        ''' <summary>Writes a line to the window and to standard output.</summary>
        Public Sub WriteLine(ByVal strText As String)
            Console.WriteLine(strText)
            If IsDisposed Then Return
            txtOutput.AppendText(strText.Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf) & vbCrLf)
        End Sub

        Private Sub txtCommand_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtCommand.KeyDown
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                Dim strLine As String = txtCommand.Text
                txtCommand.Clear()
                RaiseEvent CommandEntered(strLine)
            End If
        End Sub

    End Class

End Namespace
