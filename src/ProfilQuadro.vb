Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B20-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilQuadro")> _
Public Class ProfilQuadro

    ''' <summary>
    ''' Setting classe to Nothing only clears this local reference. The handler holds no state
    ''' between calls.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
        Utils.removeJTAttach(objShape)
        Dim classe As New IPROSteels(objShape)
        classe.setBOMInformations(objShape)
        Utils.UpdateOldestCompToNew(objShape)
        classe = Nothing
    End Sub

    ''' <summary>
    ''' Repeats Update step for step.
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
        ' Editing is the final step, after attachments, BOM and upgrade. x and Y go unused.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub

End Class
