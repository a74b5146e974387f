Imports System.Runtime.InteropServices
Imports IronCADCOMInterop

''' <summary>
''' The GUID and ProgId identify this class to COM. Changing them breaks existing registrations of
''' the add-in.
''' </summary>
<Guid("30CA9B0A-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilHE")> _
Public Class ProfilHE

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Update, PreUpdate and DblClick run the same refresh. BOM data is written before old
    ''' components are moved to the newest one.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
        ' remove JTAttach Path from Updated Part
        Utils.removeJTAttach(objShape)

        Dim cSteel As New IPROSteels(objShape)
        cSteel.setBOMInformations(objShape)
        ' Move Oldest Comps to newest component
        Utils.UpdateOldestCompToNew(objShape)

        cSteel = Nothing

    End Sub

    Public Sub PreUpdate(ByVal objShape As Object)
        ' remove JTAttach Path from Updated Part
        Utils.removeJTAttach(objShape)

        Dim cSteel As New IPROSteels(objShape)
        cSteel.setBOMInformations(objShape)
        ' Move Oldest Comps to newest component
        Utils.UpdateOldestCompToNew(objShape)


        cSteel = Nothing
    End Sub

    Public Sub DblClick(ByVal objPart As Object, ByVal x As Long, ByVal Y As Long)
        ' remove JTAttach Path from Updated Part
        Utils.removeJTAttach(objPart)

        Dim cSteel As New IPROSteels(objPart)
        cSteel.setBOMInformations(objPart)
        ' Move Oldest Comps to newest component
        Utils.UpdateOldestCompToNew(objPart)

        ' The x and Y click coordinates are not forwarded. Zeros are passed instead.
        cSteel.DblClick(objPart, 0, 0)

        cSteel = Nothing
    End Sub

End Class
