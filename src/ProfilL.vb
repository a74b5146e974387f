Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B10-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilL")> _
Public Class ProfilL

        ''' <summary>
        ''' The same objShape goes to the IPROSteels constructor and to setBOMInformations. This
        ''' happens after its attachments are removed and before it is upgraded.
        ''' </summary>
        Public Sub Update(ByVal objShape As Object)
            Utils.removeJTAttach(objShape)
            Dim classe As New IPROSteels(objShape)
            classe.setBOMInformations(objShape)
            Utils.UpdateOldestCompToNew(objShape)
            classe = Nothing
        End Sub

        ''' <summary>
        ''' Same sequence as Update.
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
        ' x and Y never reach IPROSteels, which always receives 0, 0.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub
End Class
