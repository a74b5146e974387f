' Stand-in for the maker's IPRODialogMgr library: keeps the add-in's open dialogs by host application and name.
Namespace IPRODialogMgr

    ''' <summary>
    ''' The add-in's modeless dialogs, stored per application object and dialog name. Shared by
    ''' every instance.
    ''' </summary>
    Public Class IPRODialogMgr

        Private Class DialogEntry
            Public App As Object
            Public Name As String
            Public Dialog As Form
        End Class

        Private Shared m_colDialogs As New List(Of DialogEntry)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The stored dialog, or Nothing when none is stored or it has been closed.
        ''' </summary>
        Public Function GetIPRODialog(ByVal objApp As Object, ByVal strName As String) As Object
            Dim cEntry As DialogEntry = Find(objApp, strName)
            If cEntry Is Nothing Then Return Nothing
            If cEntry.Dialog Is Nothing OrElse cEntry.Dialog.IsDisposed Then
                m_colDialogs.Remove(cEntry)
                Return Nothing
            End If
            Return cEntry.Dialog
        End Function

        Public Sub StoreIPRODialog(ByVal objApp As Object, ByVal frmDialog As Form, ByVal strName As String)
            RemoveIPRODialog(objApp, strName)
            m_colDialogs.Add(New DialogEntry With {.App = objApp, .Name = strName, .Dialog = frmDialog})
        End Sub

        Public Sub RemoveIPRODialog(ByVal objApp As Object, ByVal strName As String)
            Dim cEntry As DialogEntry = Find(objApp, strName)
            If cEntry IsNot Nothing Then m_colDialogs.Remove(cEntry)
        End Sub

        ''' <summary>
        ''' True when no add-in form is open.
        ''' </summary>
        Public Function AreAllDialogsClosed(ByVal objApp As Object) As Boolean
            Return Not IsAddInFormOpen()
        End Function

        Private Function Find(ByVal objApp As Object, ByVal strName As String) As DialogEntry
            For Each cEntry As DialogEntry In m_colDialogs
                If cEntry.App Is objApp AndAlso String.Equals(cEntry.Name, strName, StringComparison.OrdinalIgnoreCase) Then Return cEntry
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' An add-in form is an open, visible form whose code uses these libraries (its assembly
        ''' references MakerLibs); the host's own windows do not.
        ''' </summary>
        Friend Shared Function IsAddInFormOpen() As Boolean
            Dim strMe As String = GetType(IPRODialogMgr).Assembly.GetName().Name
            For Each frm As Form In Application.OpenForms
                If frm.IsDisposed OrElse Not frm.Visible Then Continue For
                For Each objRef As System.Reflection.AssemblyName In frm.GetType().Assembly.GetReferencedAssemblies()
                    If String.Equals(objRef.Name, strMe, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            Next
            Return False
        End Function

    End Class

End Namespace
