Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B1E-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilPiatto")> _
Public Class ProfilPiatto

    ''' <summary>
    ''' Without ByVal the argument is still passed by value, as in the handlers that spell it out.
    ''' </summary>
    Public Sub Update(objShape As Object)
        Utils.removeJTAttach(objShape)
        Dim classe As New IPROSteels(objShape)
        classe.setBOMInformations(objShape)
        Utils.UpdateOldestCompToNew(objShape)
        classe = Nothing
    End Sub

    ''' <summary>
    ''' Identical to Update.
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
        ' Editing opens only after the BOM data and the upgrade are done. x and Y are ignored.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub
End Class
