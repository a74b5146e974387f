Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B1C-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilQuadCavo")> _
Public Class ProfilQuadCavo

    ''' <summary>
    ''' Attachments are stripped first, so IPROSteels is built and the BOM is written on the shape
    ''' without them. The component upgrade follows the BOM write.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
        Utils.removeJTAttach(objShape)
        Dim classe As New IPROSteels(objShape)
        classe.setBOMInformations(objShape)
        Utils.UpdateOldestCompToNew(objShape)
        classe = Nothing
    End Sub

    ''' <summary>
    ''' Same as Update.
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
        ' The click coordinates are replaced by 0, 0.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub

End Class
