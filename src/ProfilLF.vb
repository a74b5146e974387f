Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("F4DE93E1-D381-4542-B295-ABD1679DBB06"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilLF")> _
Public Class ProfilLF

        ''' <summary>
        ''' The upgrade to the newer component runs only after BOM data has been written from the
        ''' shape as it is.
        ''' </summary>
        Public Sub Update(ByVal objShape As Object)
            Utils.removeJTAttach(objShape)
            Dim classe As New IPROSteels(objShape)
            classe.setBOMInformations(objShape)
            Utils.UpdateOldestCompToNew(objShape)
            classe = Nothing
        End Sub

        ''' <summary>
        ''' Duplicates Update line for line.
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
        ' This runs after the upgrade step. x and Y are not forwarded; only 0, 0 is passed.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub
End Class
