Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B22-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilTondo")> _
Public Class ProfilTondo

    ''' <summary>
    ''' Removal precedes construction, so IPROSteels is built from the shape without the old
    ''' attachments. BOM data is written before the component upgrade.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
        Utils.removeJTAttach(objShape)
        Dim classe As New IPROSteels(objShape)
        classe.setBOMInformations(objShape)
        Utils.UpdateOldestCompToNew(objShape)
        classe = Nothing
    End Sub

    ''' <summary>
    ''' Duplicates Update.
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
        ' x and Y are ignored, and IPROSteels.DblClick gets 0, 0 every time.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub

End Class
