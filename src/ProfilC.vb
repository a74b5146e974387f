Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("35F14AC4-89DD-4194-AC9C-E38961A3800E"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilC")> _
Public Class ProfilC

    ''' <summary>
    ''' Attachments are removed before IPROSteels is built, so it and the BOM writing see the shape
    ''' without them. The component upgrade runs last.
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
        ' Editing opens only after the upgrade. x and Y are ignored.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub
End Class
