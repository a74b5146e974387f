Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("D3836A70-7E70-4AEB-8083-05623AD795D0"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilTubOpen")> _
Public Class ProfilTubOpen

    ''' <summary>
    ''' The upgrade runs after the BOM write, so the BOM data comes from the shape before upgrading.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
        Utils.removeJTAttach(objShape)
        Dim classe As New IPROSteels(objShape)
        classe.setBOMInformations(objShape)
        Utils.UpdateOldestCompToNew(objShape)
        classe = Nothing
    End Sub

    ''' <summary>
    ''' Same steps as Update.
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
        ' Editing opens last. The click position is dropped and 0, 0 is passed.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub

End Class
