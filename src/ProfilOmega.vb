Imports System.Runtime.InteropServices

' This GUID provides the COM identity for this class.
' If you change it, existing clients will no longer be able to access the class.
<Guid("352396FC-378D-44E1-BDB9-BBD093496C1D"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilOmega")> _
Public Class ProfilOmega

        ''' <summary>
        ''' An exception in any later step leaves the attachments already removed, and nothing is
        ''' rolled back.
        ''' </summary>
        Public Sub Update(ByVal objShape As Object)
            Utils.removeJTAttach(objShape)
            Dim classe As New IPROSteels(objShape)
            classe.setBOMInformations(objShape)
            Utils.UpdateOldestCompToNew(objShape)
            classe = Nothing
        End Sub

        ''' <summary>
        ''' Same steps as Update, in the same order.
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
        ' The position arguments are dropped and 0, 0 is passed instead.
        classe.DblClick(objPart, 0, 0)
        classe = Nothing
    End Sub

End Class
