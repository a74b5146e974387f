Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid and ProgId are the COM identity the host uses to create this handler, so changing
''' either breaks existing registrations. The four profile classes run the same steps, so a
''' change to one usually belongs in all four.
''' </summary>
<Guid("AE6937AA-F8E1-46AB-805B-B0C996A26F40"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilU")> Public Class ProfilU

       Public Sub Update(ByVal objShape As Object)
           ' Old attachments are removed before the IPROSteels wrapper is built, so the wrapper and
           ' the BOM fill work on the shape without them.
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)

           ' This only drops the local reference and disposes nothing.
           oSteel = Nothing
       End Sub

       ''' <summary>
       ''' Same steps as Update, so the shape gets the same treatment whichever event fires first.
       ''' </summary>
       Public Sub PreUpdate(ByVal objShape As Object)
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)

           oSteel = Nothing
       End Sub

       Public Sub DblClick(ByVal objPart As Object, ByVal x As Long, ByVal Y As Long)
           Utils.removeJTAttach(objPart)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objPart)
           'set BOM infos
           oSteel.setBOMInformations(objPart)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objPart)
           ' The click coordinates are not passed on, so the wrapper always receives 0, 0. It
           ' runs only after the BOM fill and the upgrade, so it acts on the updated shape.
           oSteel.DblClick(objPart, 0, 0)
           oSteel = Nothing
       End Sub

   End Class

   ''' <summary>
   ''' The same COM identity rule as ProfilU applies here.
   ''' </summary>
   <Guid("251B406D-05EE-4960-A268-763C42FD397B"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilUPE")> Public Class ProfilUPE

       Public Sub Update(ByVal objShape As Object)
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)
           oSteel = Nothing
       End Sub

       Public Sub PreUpdate(ByVal objShape As Object)
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)
           oSteel = Nothing
       End Sub

       Public Sub DblClick(ByVal objPart As Object, ByVal x As Long, ByVal Y As Long)
           Utils.removeJTAttach(objPart)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objPart)
           'set BOM infos
           oSteel.setBOMInformations(objPart)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objPart)
           oSteel.DblClick(objPart, 0, 0)
           oSteel = Nothing
       End Sub

   End Class

   ''' <summary>
   ''' The same COM identity rule as ProfilU applies here.
   ''' </summary>
   <Guid("30CA9B0E-C04C-11D4-8586-00E08110F9CF"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilUPN")> Public Class ProfilUPN


       Public Sub Update(ByVal objShape As Object)
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)
           oSteel = Nothing
       End Sub


       Public Sub PreUpdate(ByVal objShape As Object)
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)
           oSteel = Nothing
       End Sub

       'manage double-click

       Public Sub DblClick(ByVal objPart As Object, ByVal x As Long, ByVal Y As Long)
           Utils.removeJTAttach(objPart)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objPart)
           'set BOM infos
           oSteel.setBOMInformations(objPart)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objPart)
           oSteel.DblClick(objPart, 0, 0)
           oSteel = Nothing
       End Sub


   End Class


   ''' <summary>
   ''' The same COM identity rule as ProfilU applies here.
   ''' </summary>
   <Guid("0B294E59-D6DC-4BB0-8CAC-44CD85563F0A"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.ProfilZ")> Public Class ProfilZ

       Public Sub Update(ByVal objShape As Object)
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)

           oSteel = Nothing
       End Sub

       Public Sub PreUpdate(ByVal objShape As Object)
           Utils.removeJTAttach(objShape)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objShape)
           'set BOM infos
           oSteel.setBOMInformations(objShape)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objShape)
           oSteel = Nothing
       End Sub

       Public Sub DblClick(ByVal objPart As Object, ByVal x As Long, ByVal Y As Long)
           Utils.removeJTAttach(objPart)
           Dim oSteel As IPROSteels
           oSteel = New IPROSteels(objPart)
           'set BOM infos
           oSteel.setBOMInformations(objPart)
           'Moving symbol aspects to latest symbol version
           Utils.UpdateOldestCompToNew(objPart)
           oSteel.DblClick(objPart, 0, 0)
           oSteel = Nothing
       End Sub

   End Class

