' Stand-in for the maker's IPROGetICOpenDialogs library: tells whether the add-in still has a dialog open.
Namespace IPROGetICOpenDialogs

    Public Class GetICOpenWindows

        Public Sub New()
        End Sub

        ''' <summary>
        ''' True when no add-in form is open in this process (the id is the host's own process).
        ''' </summary>
        Public Function AreAllDialogsClosed(ByVal iProcessId As Integer) As Boolean
            Return Not Global.IPRODialogMgr.IPRODialogMgr.IsAddInFormOpen()
        End Function

    End Class

End Namespace
