' Starts trim, extend and miter commands on steel members picked in the IronCAD scene. Each Start
' method checks the selected shapes with isAnIronPROSteel. It then either acts at once (quick
' trim, two-member trim or extend, three-member miter) or stores the shapes in the instance
' arrays, highlights them and opens dlgSteelsNewTrimExtend with this object attached so the dialog
' can finish the command. IZBaseApp and ICPage must be set before any Start method runs, because
' the selection manager and the dialog's parent window are reached through them.
Imports interop
Imports ICAOCommon


Partial Public Class IPRONewTrimExtend
    ''' <summary>
    ''' Gives access to the active document and its selection manager, and is handed to the quick
    ''' trim settings dialog.
    ''' </summary>
    Dim m_cIZBaseApp        As ICApiIronCAD.IZBaseApp

    Dim m_objPage           As Object
    ''' <summary>
    ''' Steels to trim or extend. They are filled from the page's tree-shape selection before
    ''' TrimSteels runs or the dialog opens. ReDim Preserve to index 0 shrinks the array to one
    ''' slot, which is then overwritten.
    ''' </summary>
    Dim m_objTShapeSteels() As Object
    ''' <summary>
    ''' Reference members the steels are trimmed or extended against. In the two-member paths, slot
    ''' 0 is the page's second selected shape.
    ''' </summary>
    Dim m_objTShapeRef()    As Object
    Dim m_objFaces()        As IPRONewTrimExtend.Face
    ''' <summary>
    ''' Set to a new GUID at the start of each miter, extend and trim command.
    ''' </summary>
    Dim m_strTaksID         As String

    Public Property IZBaseApp() As ICApiIronCAD.IZBaseApp
        Get
            Return m_cIZBaseApp
        End Get
        Set(ByVal Value As ICApiIronCAD.IZBaseApp)
            m_cIZBaseApp = Value
        End Set
    End Property

    Public Property ICPage() As Object
        Get
            Return m_objPage
        End Get
        Set(ByVal Value As Object)
            m_objPage = Value
        End Set
    End Property

    ''' <summary>
    ''' A left click quick-trims every steel in the selection at once. A right click first shows the
    ''' quick trim settings dialog and trims only if the user confirms with OK. Non-steel items are
    ''' skipped. The selection collection is indexed from 1.
    ''' </summary>
    Public Sub StartQuickTrimOnSelection(ByVal objSelection As Object, ByVal bRightButton As Boolean)

        If objSelection.count > 0 Then
            If bRightButton = False Then

                For i As Integer = 1 To objSelection.count
                    Dim objItem As Object = objSelection.Item(i)
                    If isAnIronPROSteel(objItem.instanceshape) = True Then
                        QuickTrimSteel(objItem)
                    End If
                Next

            Else


                Using dlgQuickTrimSetting As New dlgQuickTrimSetting
                ' The host window handle is held as an Integer and converted to IntPtr, so the
                ' modal dialog is owned by the application window.
                Dim lngHwnd As Integer = m_objPage.application.hwnd
                Dim hParentWindow As New Win32HWNDWrapper(CType(lngHwnd, IntPtr))

                dlgQuickTrimSetting.IZBaseApp = m_cIZBaseApp
                If dlgQuickTrimSetting.ShowDialog(hParentWindow) = Windows.Forms.DialogResult.OK Then
                    For i As Integer = 1 To objSelection.count
                        Dim objItem As Object = objSelection.Item(i)
                        If isAnIronPROSteel(objItem.instanceshape) = True Then
                            QuickTrimSteel(objItem)
                        End If
                    Next
                End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like StartQuickTrimOnSelection for a single element. A non-steel element is ignored
    ''' whichever button was used.
    ''' </summary>
    Public Sub StartQuickTrimOnElement(ByVal objTShapeSteel As Object, ByVal bRightButton As Boolean)

        If isAnIronPROSteel(objTShapeSteel.instanceshape) = True Then
            If bRightButton = False Then
                QuickTrimSteel(objTShapeSteel)
            Else
                Using dlgQuickTrimSetting As New dlgQuickTrimSetting
                Dim lngHwnd As Integer = m_objPage.application.hwnd
                Dim hParentWindow As New Win32HWNDWrapper(CType(lngHwnd, IntPtr))

                dlgQuickTrimSetting.IZBaseApp = m_cIZBaseApp
                If dlgQuickTrimSetting.ShowDialog(hParentWindow) = Windows.Forms.DialogResult.OK Then
                    QuickTrimSteel(objTShapeSteel)
                End If
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' A miter needs exactly three selected steels. Any other count, or any non-steel among the
    ''' three, reaches the information message instead.
    ''' </summary>
    Public Sub StartMiterExtendSteels(ByVal objSelection As Object, ByVal bRightButtonDown As Boolean)

        m_strTaksID = System.Guid.NewGuid.ToString()

        If objSelection.count = 3 Then

            Dim objItem1 As Object = objSelection.Item(1)
            Dim objItem2 As Object = objSelection.Item(2)
            Dim objItem3 As Object = objSelection.Item(3)

            If isAnIronPROSteel(objItem1.instanceshape) = True Then
                If isAnIronPROSteel(objItem2.instanceshape) = True Then
                    If isAnIronPROSteel(objItem3.instanceshape) = True Then

                        ' Removes existing end cuts on item 1 and on items 2 and 3 at the ends
                        ' facing their meeting points. This happens before any extension, so the
                        ' new geometry does not keep old cuts.
                        RemoveCutShapes(objItem1, objItem2)
                        RemoveCutShapes(objItem1, objItem3)

                        ' Extends every pair of the three members, with the flag False, so all
                        ' three members are joined.
                        ExtendSteels(objItem1, objItem2, False)
                        ExtendSteels(objItem1, objItem3, False)
                        ExtendSteels(objItem2, objItem3, False)
                        Exit Sub

                    End If
                End If
            End If
        End If

        MessageBox.Show(My.Resources.Resources.SN_SELECTION3MITER, "IronPROXT", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Uses the final end points of both members to intersect their axes. If CalcIntersection
    ''' returns Nothing, the method exits and neither member changes.
    ''' </summary>
    Private Sub RemoveCutShapes(ByVal objTShapeSteel1 As Object, ByVal objTShapeSteel2 As Object)

        Dim Shape1 As Object = objTShapeSteel1.instanceshape
        Dim Shape2 As Object = objTShapeSteel2.instanceshape

        Dim v4d1Start As ICVector4d = New ICVector4d
        Dim v4d1End As ICVector4d = New ICVector4d

        GetFinalPoints(Shape1, v4d1Start, v4d1End)

        Dim v4d2Start As ICVector4d = New ICVector4d
        Dim v4d2End As ICVector4d = New ICVector4d

        GetFinalPoints(Shape2, v4d2Start, v4d2End)

        Dim v4dTarget As ICVector4d = CalcIntersection(v4d2Start, v4d2End, v4d1Start, v4d1End)

        If v4dTarget Is Nothing Then
            Exit Sub
        End If

        Dim objNormalPlaneFromPick As ICVector4d = CalcNormal(v4d2Start, v4d2End, v4d1Start, v4d1End, v4dTarget)
        Dim objBisectorPlane As ICVector4d = CalcBisector(v4d2Start, v4d2End, v4d1Start, v4d1End, v4dTarget)

        ' GetEndToElaborate picks, for each member, which end relative to the intersection point
        ' has its cut removed.
        Dim nEnd1 As Integer = GetEndToElaborate(v4dTarget, v4d1Start, v4d1End)
        Dim nEnd2 As Integer = GetEndToElaborate(v4dTarget, v4d2Start, v4d2End)

        RemoveEndCut(Shape1, nEnd1)
        RemoveEndCut(Shape2, nEnd2)

    End Sub

    ''' <summary>
    ''' A right click on exactly two steels extends the first to the second at once, with the flag
    ''' True. Any other case removes non-steels from the document selection and then opens the
    ''' dialog.
    ''' </summary>
    Public Sub StartNewExtendSteels(ByVal objSelection As Object, ByVal bRightButtonDown As Boolean)

        m_strTaksID = System.Guid.NewGuid.ToString()

        If bRightButtonDown = True Then
            If objSelection.count = 2 Then

                Dim objItem1 As Object = objSelection.Item(1)
                Dim objItem2 As Object = objSelection.Item(2)

                If isAnIronPROSteel(objItem1.instanceshape) = True Then
                    If isAnIronPROSteel(objItem2.instanceshape) = True Then
                        ExtendSteels(objItem1, objItem2, True)
                        Exit Sub
                    End If
                End If
            End If
        End If

        Dim cDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim cSelMgr As ICApiIronCAD.IZSelectionMgr = cDoc.SelectionMgr

        Dim objItem As Object

        If objSelection.count > 0 Then
            For i As Integer = 1 To objSelection.count
                objItem = objSelection.Item(i)
                If isAnIronPROSteel(objItem.instanceshape) = False Then

                    ' The tree shape is converted to an IZElement because the selection manager
                    ' deselects elements, not shapes.
                    Dim cElement As ICApiIronCAD.IZElement = XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objItem)
                    cSelMgr.RemoveElementFromSelection(cElement)

                End If
            Next
        End If
        Dim dlgSteelsNewTrimExtend As New dlgSteelsNewTrimExtend
        Dim lngHwnd As Integer = m_objPage.application.hwnd
        Dim hParentWindow As New Win32HWNDWrapper(CType(lngHwnd, IntPtr))

        Dim vSel As Object = cSelMgr.GetSelectedElements

        If vSel IsNot Nothing Then
            ' The count comes from the selection manager, but the shapes are read from the page's
            ' tree-shape selection, so both views of the selection must agree. Two elements open
            ' tab 5, one opens tab 4, any other count opens tab 3. If vSel is Nothing, the tab
            ' keeps the dialog's default.
            If vSel.length = 2 Then

                dlgSteelsNewTrimExtend.TabSelected = 5

                ReDim Preserve m_objTShapeSteels(0)
                ReDim Preserve m_objTShapeRef(0)

                ' The page's first selected shape becomes the steel and the second becomes the
                ' reference, so selection order decides which member moves.
                m_objTShapeSteels(0) = m_objPage.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triTreeShape).item(1)
                m_objTShapeRef(0) = m_objPage.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triTreeShape).item(2)
                HighlightSteelsRef()
                HighlightSteelsToTrim()
            ElseIf vSel.length = 1 Then
                ReDim Preserve m_objTShapeSteels(0)
                m_objTShapeSteels(0) = m_objPage.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triTreeShape).item(1)
                HighlightSteelsToTrim()
                ' The selection is cleared here only in the one-element case. The two-element
                ' branch leaves it in place.
                ClearSelection()
                dlgSteelsNewTrimExtend.TabSelected = 4
            Else
                dlgSteelsNewTrimExtend.TabSelected = 3
            End If
        End If

        dlgSteelsNewTrimExtend.IPROTrimExtend = Me
        ' The dialog is shown non-modal, so this method returns at once and the dialog continues
        ' the command through IPROTrimExtend.
        dlgSteelsNewTrimExtend.Show(hParentWindow)

    End Sub

    ''' <summary>
    ''' Shift quick-trims every selected steel and returns, whichever button was used. A right click
    ''' on two steels trims the first against the second with TrimSteels and no dialog. A right
    ''' click on one steel quick-trims it. Any other case opens the dialog.
    ''' </summary>
    Public Sub StartNewTrimSteels(ByVal objSelection As Object, ByVal bRightButtonDown As Boolean, ByVal bShiftPressed As Boolean)
        m_strTaksID = System.Guid.NewGuid.ToString()

        If bShiftPressed Then
            If objSelection.count > 0 Then

                For i As Integer = 1 To objSelection.count
                    Dim objSelItem As Object = objSelection.Item(i)
                    If isAnIronPROSteel(objSelItem.instanceshape) = True Then
                        QuickTrimSteel(objSelItem)
                    End If
                Next
            End If
            Exit Sub
        End If

        If bRightButtonDown = True Then
            If objSelection.count = 2 Then

                Dim objItem1 As Object = objSelection.Item(1)
                Dim objItem2 As Object = objSelection.Item(2)

                If isAnIronPROSteel(objItem1.instanceshape) = True Then
                    If isAnIronPROSteel(objItem2.instanceshape) = True Then

                        ReDim Preserve m_objTShapeSteels(0)
                        ReDim Preserve m_objTShapeRef(0)

                        m_objTShapeSteels(0) = m_objPage.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triTreeShape).item(1)
                        m_objTShapeRef(0) = m_objPage.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triTreeShape).item(2)

                        TrimSteels()
                        Exit Sub
                    End If
                End If
            ElseIf objSelection.count = 1 Then
                Dim objItem1 As Object = objSelection.Item(1)
                If isAnIronPROSteel(objItem1.instanceshape) = True Then
                    QuickTrimSteel(objItem1)
                    Exit Sub
                End If


            End If
        End If

        Dim cDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim cSelMgr As ICApiIronCAD.IZSelectionMgr = cDoc.SelectionMgr

        Dim objItem As Object

        ' Non-steels are removed only when more than one item is selected. A single non-steel
        ' stays selected and decides the tab below, unlike StartNewExtendSteels, which filters any
        ' non-empty selection.
        If objSelection.count > 1 Then
            For i As Integer = 1 To objSelection.count
                objItem = objSelection.Item(i)
                If isAnIronPROSteel(objItem.instanceshape) = False Then

                    Dim cElement As ICApiIronCAD.IZElement = XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objItem)
                    cSelMgr.RemoveElementFromSelection(cElement)

                End If
            Next
        End If


        Dim dlgSteelsNewTrimExtend As New dlgSteelsNewTrimExtend
        Dim lngHwnd As Integer = m_objPage.application.hwnd
        Dim hParentWindow As New Win32HWNDWrapper(CType(lngHwnd, IntPtr))

        Dim vSel As Object = cSelMgr.GetSelectedElements

        If vSel IsNot Nothing Then
            If vSel.length > 0 Then
                dlgSteelsNewTrimExtend.TabSelected = 1

                ' The array is sized from the selection manager's count and filled in page order,
                ' so slot i-1 holds the page's i-th tree shape. For example, three selected steels
                ' fill slots 0 to 2 and open tab 1.
                ReDim Preserve m_objTShapeSteels(vSel.length - 1)

                For i As Integer = 1 To m_objPage.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triTreeShape).count
                    Dim objItem1 As Object = m_objPage.SelectedItems(IronCADCOMInterop.EyeSelectedItemsTypes.triTreeShape).item(i)
                    m_objTShapeSteels(i - 1) = objItem1
                Next

                HighlightSteelsToTrim()
                ClearSelection()
            Else
                ' An empty selection opens tab 0. If vSel is Nothing, the default tab is kept.
                dlgSteelsNewTrimExtend.TabSelected = 0
            End If
        End If

        dlgSteelsNewTrimExtend.IPROTrimExtend = Me
        dlgSteelsNewTrimExtend.Show(hParentWindow)
    End Sub

End Class
