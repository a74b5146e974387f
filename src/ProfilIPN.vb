Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("30CA9B0C-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilIPN")> _
Public Class ProfilIPN

        ''' <summary>
        ''' No step catches exceptions. A failure skips every later step and propagates to the
        ''' caller.
        ''' </summary>
        Public Sub Update(ByVal objShape As Object)
            Utils.removeJTAttach(objShape)
            Dim classe As New IPROSteels(objShape)
            classe.setBOMInformations(objShape)
            Utils.UpdateOldestCompToNew(objShape)
            classe = Nothing
        End Sub

        ''' <summary>
        ''' Runs exactly the Update steps.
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
        ' This is called last, after the BOM write and the upgrade. The click position is dropped
        ' and 0, 0 is passed.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub
End Class
