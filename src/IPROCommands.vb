''' <summary>
''' The commands' start. IronCAD's toolbar creates this class by its ProgId and calls one method per
''' command with the application, the page, the page's selection of shapes (1-based), the right mouse
''' button and the Shift key. Each method hands the command class the application's IZBaseApp and the
''' page, then calls its Start... method.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ProgId("Profilati.IPROCommands")>
Public Class IPROCommands

#Region "Commands"
    ''' <summary>
    ''' Trim between one or two reference steels (IPROTrim.StartTrimSteelsCMD).
    ''' </summary>
    Public Sub TrimSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        Dim cTrim As New IPROTrim
        cTrim.IZBaseApp = GetIZBaseApp(objApplication)
        cTrim.ICPage = objPage
        cTrim.StartTrimSteelsCMD(objSelection, bRightButtonDown)
    End Sub

    ''' <summary>
    ''' Cut the steels where they cross a reference and trim the pieces to it (IPROTrim.StartCutAndTrimSteelsCMD).
    ''' </summary>
    Public Sub CutAndTrimSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        Dim cTrim As New IPROTrim
        cTrim.IZBaseApp = GetIZBaseApp(objApplication)
        cTrim.ICPage = objPage
        cTrim.StartCutAndTrimSteelsCMD(objSelection, bRightButtonDown)
    End Sub

    ''' <summary>
    ''' Extend steels to a face, or join two steels (IPROExtend.StartExtendSteelsCMD).
    ''' </summary>
    Public Sub ExtendSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        Dim cExtend As New IPROExtend
        cExtend.IZBaseApp = GetIZBaseApp(objApplication)
        cExtend.ICPage = objPage
        cExtend.StartExtendSteelsCMD(objSelection, bRightButtonDown)
    End Sub

    ''' <summary>
    ''' New trim: Shift quick-trims, the right button trims directly, otherwise the wizard (IPRONewTrimExtend.StartNewTrimSteels).
    ''' </summary>
    Public Sub NewTrimSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        NewTrimExtend(objApplication, objPage).StartNewTrimSteels(objSelection, bRightButtonDown, bShiftPressed)
    End Sub

    ''' <summary>
    ''' New extend: the right button mitres two steels, otherwise the wizard (IPRONewTrimExtend.StartNewExtendSteels).
    ''' </summary>
    Public Sub NewExtendSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        NewTrimExtend(objApplication, objPage).StartNewExtendSteels(objSelection, bRightButtonDown)
    End Sub

    ''' <summary>
    ''' Mitre of three steels (IPRONewTrimExtend.StartMiterExtendSteels).
    ''' </summary>
    Public Sub MiterExtendSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        NewTrimExtend(objApplication, objPage).StartMiterExtendSteels(objSelection, bRightButtonDown)
    End Sub

    ''' <summary>
    ''' Quick trim of the selected steels; the right button opens the settings first (IPRONewTrimExtend.StartQuickTrimOnSelection).
    ''' </summary>
    Public Sub QuickTrimSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        NewTrimExtend(objApplication, objPage).StartQuickTrimOnSelection(objSelection, bRightButtonDown)
    End Sub

    ''' <summary>
    ''' Quick trim of the first selected steel (IPRONewTrimExtend.StartQuickTrimOnElement).
    ''' </summary>
    Public Sub QuickTrimElement(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        If objSelection.count > 0 Then NewTrimExtend(objApplication, objPage).StartQuickTrimOnElement(objSelection.Item(1), bRightButtonDown)
    End Sub

    ''' <summary>
    ''' Attach the selected steels whose connectors lie within the distance asked by dlgTollAttach
    ''' (IPROAttachmentsMgr.SetAttachmentExpressions).
    ''' </summary>
    Public Sub AttachSteels(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        Dim dlg As New dlgTollAttach
        If dlg.ShowDialog(New Win32HWNDWrapper(CInt(objPage.application.hwnd))) <> DialogResult.OK Then Exit Sub
        Dim objTShapes(objSelection.count - 1) As Object
        For i As Integer = 1 To objSelection.count
            objTShapes(i - 1) = Utils.XFormShapeToTreeShape(objPage.shape.childshapes, objSelection.Item(i))
        Next
        Dim cAttachMgr As New IPROAttachmentsMgr
        cAttachMgr.SetAttachmentExpressions(objTShapes, Val(dlg.txtMinDistValue.Text.Replace(",", ".")))
    End Sub

    ''' <summary>
    ''' Remove the attachment expressions of each selected steel and of the neighbours that point at
    ''' it (IPROAttachmentsMgr.RemoveAttachmentExpressions).
    ''' </summary>
    Public Sub RemoveAttachments(ByVal objApplication As Object, ByVal objPage As Object, ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        Dim cAttachMgr As New IPROAttachmentsMgr
        For i As Integer = 1 To objSelection.count
            cAttachMgr.RemoveAttachmentExpressions(objSelection.Item(i))
        Next
    End Sub

    ''' <summary>
    ''' The new trim and extend commands' class, with the application's IZBaseApp and the page set.
    ''' </summary>
    Private Function NewTrimExtend(ByVal objApplication As Object, ByVal objPage As Object) As IPRONewTrimExtend
        Dim cNewTrimExtend As New IPRONewTrimExtend
        cNewTrimExtend.IZBaseApp = GetIZBaseApp(objApplication)
        cNewTrimExtend.ICPage = objPage
        Return cNewTrimExtend
    End Function
#End Region

    ''' <summary>
    ''' The application's IZBaseApp: ZIronCADApp, or ZInovateApp where that one is missing.
    ''' </summary>
    Private Function GetIZBaseApp(ByVal objApplication As Object) As interop.ICApiIronCAD.IZBaseApp
        Dim cIZBaseApp As interop.ICApiIronCAD.IZBaseApp = Nothing
        Try
            cIZBaseApp = objApplication.ZIronCADApp
        Catch ex As Exception
        End Try
        If cIZBaseApp Is Nothing Then cIZBaseApp = objApplication.ZInovateApp
        Return cIZBaseApp
    End Function

End Class
