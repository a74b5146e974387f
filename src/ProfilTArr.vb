Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B14-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilTArr")> _
Public Class ProfilTArr

    ''' <summary>
    ''' ByVal is implied here, so reassigning objShape inside would not affect the caller.
    ''' </summary>
    Public Sub Update(objShape As Object)
        Utils.removeJTAttach(objShape)
        Dim classe As New IPROSteels(objShape)
        classe.setBOMInformations(objShape)
        Utils.UpdateOldestCompToNew(objShape)
        classe = Nothing
    End Sub

    ''' <summary>
    ''' Same steps and order as Update.
    ''' </summary>
    Public Sub PreUpdate(objShape As Object)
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
        ' Editing follows the BOM write and the upgrade. The click position is replaced by 0, 0.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub

End Class
