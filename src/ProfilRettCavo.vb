Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B1A-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilRettCavo")> _
Public Class ProfilRettCavo

        ''' <summary>
        ''' No exception is handled, so a failure in one step skips the rest and reaches the caller.
        ''' Attachments removed by then stay removed.
        ''' </summary>
        Public Sub Update(ByVal objShape As Object)
            Utils.removeJTAttach(objShape)
            Dim classe As New IPROSteels(objShape)
            classe.setBOMInformations(objShape)
            Utils.UpdateOldestCompToNew(objShape)
            classe = Nothing
        End Sub

        ''' <summary>
        ''' Identical to Update.
        ''' </summary>
        Public Sub PreUpdate(ByVal objShape As Object)
            Utils.removeJTAttach(objShape)
            Dim classe As New IPROSteels(objShape)
            classe.setBOMInformations(objShape)
            Utils.UpdateOldestCompToNew(objShape)
            classe = Nothing
        End Sub

        Public Sub DblClick(objPart As Object, x As Long, Y As Long)
            Utils.removeJTAttach(objPart)
            Dim classe As New IPROSteels(objPart)
            classe.setBOMInformations(objPart)
            Utils.UpdateOldestCompToNew(objPart)
            ' Always called with 0, 0, so the click position x, Y is discarded.
            classe.DblClick(objPart, 0, 0)
            classe = Nothing
        End Sub

End Class
