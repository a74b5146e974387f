' Two steel-editing commands run on a CAD scene. Cut-and-trim splits each selected steel where a
' reference steel's axis crosses it and extends the pieces back to the reference. Trim resizes
' each steel to span between two reference faces and adds end cuts. StartCutAndTrimSteelsCMD and
' StartTrimSteelsCMD fill the reference and steel fields from a selection, or open a dialog that
' gets this instance; ApplyCutAndTrimCmd and ApplyTrimCmd then compute global axis points with
' GetFinalPoints and process the list in order. The m_cStartSteel/m_cEndSteel/m_cDirSteel fields
' are scratch state overwritten per steel and per cut piece, so the helpers reading them depend on
' that order. IZBaseApp and ICPage must be set first: ray tests, unit conversion, shape lookup and
' the dialog's owner window all use them.
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic
Public Class IPROTrim


    ''' <summary>
    ''' First reference steel. Cut-and-trim takes it from selection item 1; trim takes it from item
    ''' 1 and uses it alone when m_objPartSteelRef2 is Nothing.
    ''' </summary>
    Private m_objPartSteelRef1 As Object
    ''' <summary>
    ''' Second reference steel. StartTrimSteelsCMD sets it only when the selection has more than two
    ''' items, so in the two-item path it keeps its earlier value, Nothing on a new instance. When
    ''' it is Nothing, ApplyTrimCmd extends steels to the first reference instead of trimming
    ''' between two.
    ''' </summary>
    Private m_objPartSteelRef2 As Object
    ''' <summary>
    ''' Steels to process, filled from index 0 by the Start methods with ReDim Preserve. The Apply
    ''' methods and HighlightSteelsToTrim index it without a Nothing check, so it must be filled
    ''' before they run.
    ''' </summary>
    Private m_objSteelsTotrim() As Object
    ''' <summary>
    ''' Global start, end and unit direction of the first reference's axis, written by the Apply
    ''' methods and read by CalcIntersection inside ElaborateCutAndTrim and setSteelPosition.
    ''' </summary>
    Private m_cStartRef1 As ICAOCommon.ICVector4d
    Private m_cEndRef1 As ICAOCommon.ICVector4d
    Private m_cDirRef1 As ICAOCommon.ICVector4d
    ''' <summary>
    ''' Same axis data for the second reference; these stay as freshly created vectors with no
    ''' position set when there is no second reference.
    ''' </summary>
    Private m_cStartRef2 As ICAOCommon.ICVector4d
    Private m_cEndRef2 As ICAOCommon.ICVector4d
    Private m_cDirRef2 As ICAOCommon.ICVector4d
    ''' <summary>
    ''' Axis of the steel being worked on. The Apply loops reset it for each steel, and
    ''' ElaborateCutAndTrim rewrites it for each cut piece just before calling code that reads it.
    ''' </summary>
    Private m_cStartSteel As ICAOCommon.ICVector4d
    Private m_cEndSteel As ICAOCommon.ICVector4d
    Private m_cDirSteel As ICAOCommon.ICVector4d
    ''' <summary>
    ''' Two slots indexed by end (0 start side, 1 end side), sized by both Apply methods;
    ''' ApplyTrimOld stores the reference steel in the trimmed end's slot when the wing-cut check
    ''' returns True.
    ''' </summary>
    Private m_objRefTrimSteel() As Object
    ''' <summary>
    ''' Application object; it is cast to IZMathUtility to build ray points and vectors, and its
    ''' ActiveDoc to IZSceneDocUtility to run ray tests.
    ''' </summary>
    Private m_cIZBase As interop.ICApiIronCAD.IZBaseApp
    ''' <summary>
    ''' Page used for unit conversion and for turning IZElements back into shapes; its application's
    ''' hwnd becomes the owner of both dialogs.
    ''' </summary>
    Private m_objPage As Object


    Public Property IZBaseApp() As interop.ICApiIronCAD.IZBaseApp
        Get
            Return m_cIZBase
        End Get
        Set(ByVal value As interop.ICApiIronCAD.IZBaseApp)
            m_cIZBase = value
        End Set
    End Property
    Public Property ICPage() As Object
        Get
            Return m_objPage

        End Get
        Set(ByVal value As Object)
            m_objPage = value
        End Set
    End Property
    Public Property SteelRef1() As Object
        Get
            Return m_objPartSteelRef1
        End Get
        Set(ByVal value As Object)
            m_objPartSteelRef1 = value
        End Set
    End Property

    Public Property SteelRef2() As Object
        Get
            Return m_objPartSteelRef2
        End Get
        Set(ByVal value As Object)
            m_objPartSteelRef2 = value
        End Set
    End Property
    ''' <summary>
    ''' Get and Set hand over the array reference itself, so element changes made by a caller change
    ''' the command's list.
    ''' </summary>
    Public Property SteelsToTrim() As Object()
        Get
            Return m_objSteelsTotrim
        End Get
        Set(ByVal value As Object())
            m_objSteelsTotrim = value
        End Set
    End Property
    


#Region "inizializzazione comando Cut And Trim"
    ''' <summary>
    ''' With the right button and at least two items, item 1 is the reference and every later
    ''' IronPRO steel is a member. If any members were collected, the cut and trim runs at once. Otherwise,
    ''' or after any exception, the dialog opens.
    ''' </summary>
    Public Sub StartCutAndTrimSteelsCMD(ByVal objSelection As Object, ByVal bRightButtonDown As Boolean)

        Try

            If bRightButtonDown Then
                ' Selection items are 1-based; with more than one item, item 1 is tried as the
                ' reference and items 2 onward as steels.
                If objSelection.count > 1 Then
                    m_objPartSteelRef1 = objSelection.Item(1)
                    If Utils.isAnIronPROSteel(m_objPartSteelRef1) Then

                        'ferro da tagliare
                        Dim Pippo As Integer = 0
                        ' Pippo counts kept members, so items that are not IronPRO steels are
                        ' skipped without leaving gaps in the array.
                        For i As Integer = 2 To objSelection.count

                            If Utils.isAnIronPROSteel(objSelection.Item(i)) Then
                                ' Each kept item grows the array by one. For a selection of a
                                ' reference, a steel and a non-steel, the array ends with length 1
                                ' holding item 2.
                                ReDim Preserve m_objSteelsTotrim(Pippo)
                                m_objSteelsTotrim(Pippo) = objSelection.Item(i)
                                Pippo += 1
                            End If
                        Next

                    End If

                    ' The check reads the field, not the loop count, so a list already held by
                    ' this instance from an earlier call also leads to ApplyCutAndTrimCmd.
                    If m_objSteelsTotrim IsNot Nothing Then
                        If m_objSteelsTotrim.Length > 0 Then
                            ApplyCutAndTrimCmd()
                            Return

                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try


        Dim Dialog As New dlgSteelsCutAndTrim
        ' This line is outside the Try, so a missing page or application raises to the caller
        ' instead of being swallowed.
        Dim hWnd As Integer = m_objPage.application.hwnd

        ' Form.Show takes an IWin32Window owner; the wrapper presents the host's native window
        ' handle as one, so the modeless dialog is owned by the host window.
        Dim win As New Win32HWNDWrapper(New IntPtr(hWnd))
        ' The dialog gets this instance, so whatever it selects lands in the same fields the Apply
        ' methods read.
        Dialog.IPROTrim = Me
        Dialog.Show(win)

    End Sub
    ''' <summary>
    ''' Runs cut-and-trim on every listed steel: builds the reference axes, optionally removes
    ''' attachment expressions, then tries to split each steel at the first reference and, when the
    ''' reference does not cross the steel, extends the steel to it instead. Needs
    ''' m_objPartSteelRef1 and m_objSteelsTotrim set.
    ''' </summary>
    Public Sub ApplyCutAndTrimCmd()
        Dim i, j As Integer

        ' GetFinalPoints calls SetPosition on the vectors it receives before replacing them, so
        ' each must exist first; new objects per run also keep an earlier run's results separate.
        m_cStartRef1 = New ICAOCommon.ICVector4d
        m_cEndRef1 = New ICAOCommon.ICVector4d
        m_cDirRef1 = New ICAOCommon.ICVector4d

        m_cStartRef2 = New ICAOCommon.ICVector4d
        m_cEndRef2 = New ICAOCommon.ICVector4d
        m_cDirRef2 = New ICAOCommon.ICVector4d

        ' Makes sure the two end slots exist; Preserve keeps any steels stored by an earlier run.
        ReDim Preserve m_objRefTrimSteel(1)
        GetFinalPoints(m_objPartSteelRef1, m_cStartRef1, m_cEndRef1)
        ' Arguments pair each axis as start then end (X1, X2, Y1, Y2, Z1, Z2), giving the
        ' direction along the steel's axis, which Normalize scales to unit length.
        m_cDirRef1.SetPositionFromPoints(m_cStartRef1.X, m_cEndRef1.X, m_cStartRef1.Y, m_cEndRef1.Y, m_cStartRef1.Z, m_cEndRef1.Z)
        m_cDirRef1.Normalize()

        ' The second reference is optional here; without it, cut steels are not checked for
        ' interference or cut a second time.
        If m_objPartSteelRef2 IsNot Nothing Then
            GetFinalPoints(m_objPartSteelRef2, m_cStartRef2, m_cEndRef2)
            m_cDirRef2.SetPositionFromPoints(m_cStartRef2.X, m_cEndRef2.X, m_cStartRef2.Y, m_cEndRef2.Y, m_cStartRef2.Z, m_cEndRef2.Z)
            m_cDirRef2.Normalize()

        End If
        Dim bDetachSteel As Boolean

        ' Reads the stored option with the Visual Basic registry API. The default "1" turns
        ' detaching on when nothing is stored, and Val gives 0 for non-numeric text, turning it
        ' off.
        bDetachSteel = CBool(Val(GetSetting("IronPROXT-Steels", "Dialog", "DetachSteel", CStr(1))))
        If bDetachSteel Then
            Dim mgr As IPROAttachmentsMgr
            mgr = New IPROAttachmentsMgr
            ' Attachment expressions are removed from every steel in one pass before the first
            ' steel is cut or extended.
            For j = 0 To (m_objSteelsTotrim.Length - 1)
                Dim objST As Object

                objST = m_objSteelsTotrim(j)

                mgr.RemoveAttachmentExpressions(objST)
            Next
        End If

        Dim objPartAppoggio2 As interop.ICApiIronCAD.IZElement
        objPartAppoggio2 = Nothing
        If m_objPartSteelRef2 IsNot Nothing Then
            ' The second reference is converted to an IZElement once here and reused for the
            ' interference test on every steel.
            objPartAppoggio2 = Utils.XformShapeToIZElement(m_objPartSteelRef2)
        End If

        For i = 0 To (m_objSteelsTotrim.Length - 1)

            Dim objST As Object

            objST = m_objSteelsTotrim(i)

            ' Fresh scratch vectors for each steel, because ElaborateCutAndTrim and the extend
            ' path read them for this steel only.
            m_cStartSteel = New ICAOCommon.ICVector4d
            m_cEndSteel = New ICAOCommon.ICVector4d
            m_cDirSteel = New ICAOCommon.ICVector4d
            GetFinalPoints(objST, m_cStartSteel, m_cEndSteel)
            m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
            m_cDirSteel.Normalize()
            ' The result is CalcIntersection's on-segment flag: True only when the first
            ' reference's axis crosses strictly inside this steel's span; the cut happens only
            ' then.
            Dim bRes2 As Boolean = ElaborateCutAndTrim(objST, objPartAppoggio2)

            ' When the reference misses the steel's interior or lies parallel to it, the steel is
            ' extended toward the first reference with the length tolerance on instead of being
            ' cut.
            If Not bRes2 Then
                Dim bres As Boolean
                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objST, m_objPartSteelRef1)

            End If

        Next

    End Sub
    ''' <summary>
    ''' Splits one steel where the first reference's axis crosses it, extends both pieces to that
    ''' reference, and, when a second reference element is given, picks the piece touching it and
    ''' splits that piece again at the second reference. The return value is CalcIntersection's
    ''' on-segment flag; no cut is made when it is False. It relies on the reference and steel axis
    ''' fields being current for this steel.
    ''' </summary>
    Private Function ElaborateCutAndTrim(ByVal objSteelToTrim As Object, ByVal cIZSteelRef2 As interop.ICApiIronCAD.IZElement) As Boolean
        Dim bResult As Boolean
        Dim cIntPoint As ICAOCommon.ICVector4d
        ' For parallel axes CalcIntersection returns Nothing without touching the flag, so bResult
        ' keeps its default False and nothing is cut.
        cIntPoint = CalcIntersection(m_cStartRef1, m_cEndRef1, m_cStartSteel, m_cEndSteel, bResult)
        If bResult Then

            Dim ObjShapeTree As Object

            ' A highlight colour set earlier is restored before the cut, so the pieces are made
            ' from the steel in its own colour.
            ResetPartColor(objSteelToTrim)

            ' IPROCut works on the tree shape, found by locating the steel among the active page's
            ' child shapes.
            ObjShapeTree = Utils.XFormShapeToTreeShape(objSteelToTrim.application.activepage.shape.childshapes, objSteelToTrim)
            Dim cut As New IPROCut
            ' After the cut, cut.NewElements holds the resulting pieces; indices 0 and 1 are read
            ' below.
            cut.CutSteelElement(ObjShapeTree, cIntPoint)

            Dim objSteelPart1 As Object = Nothing
            ' Each piece is handled in its own Try, so an error on the first piece still lets the
            ' second be processed.
            Try
                Dim objSteels As Object
                objSteels = Utils.XformIZElementToTShape(m_objPage, cut.NewElements(0))
                objSteelPart1 = objSteels.instanceshape
                ' The scratch axis is set to this piece's ends before extending, because the
                ' pieces differ in length and position from the original steel.
                GetFinalPoints(objSteelPart1, m_cStartSteel, m_cEndSteel)
                m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
                m_cDirSteel.Normalize()

                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                Dim bres As Boolean
                ' The piece is extended toward the first reference with the length tolerance on,
                ' so its cut end is brought against the reference.
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objSteelPart1, m_objPartSteelRef1)

            Catch ex As Exception

            End Try

            Dim objSteelPart2 As Object = Nothing
            Try
                Dim objSteels As Object
                objSteels = Utils.XformIZElementToTShape(m_objPage, cut.NewElements(1))
                objSteelPart2 = objSteels.instanceshape
                GetFinalPoints(objSteelPart2, m_cStartSteel, m_cEndSteel)
                m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
                m_cDirSteel.Normalize()

                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                Dim bres As Boolean
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objSteelPart2, m_objPartSteelRef1)
            Catch ex As Exception

            End Try
            If cIZSteelRef2 IsNot Nothing Then
                Try
                    ' Interference is checked from the second reference as an IZPart against the
                    ' first piece.
                    Dim cElement As interop.ICApiIronCAD.IZPart = CType(cIZSteelRef2, interop.ICApiIronCAD.IZPart)
                    Dim isInterference As Boolean
                    Dim arrInterferenceElements As interop.ICApiIronCAD.IZArray = Nothing
                    cElement.CheckInterference(CType(cut.NewElements(0), interop.ICApiIronCAD.IZElement), isInterference, arrInterferenceElements)
                    ' The choice rests on whether an interference array came back, not on
                    ' isInterference: an array means the first piece meets the second reference,
                    ' otherwise the second piece is cut again.
                    If arrInterferenceElements IsNot Nothing Then
                        ' The axis is read again because the extension changed the piece and the
                        ' scratch fields still hold the other piece's axis.
                        GetFinalPoints(objSteelPart1, m_cStartSteel, m_cEndSteel)
                        m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
                        m_cDirSteel.Normalize()
                        ' If the first piece failed above, objSteelPart1 is Nothing,
                        ' GetFinalPoints throws, and the surrounding Try ends the second-reference
                        ' step.
                        ElaborateCutAndTrimOnRef2(objSteelPart1)
                    Else
                        GetFinalPoints(objSteelPart2, m_cStartSteel, m_cEndSteel)
                        m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
                        m_cDirSteel.Normalize()
                        ElaborateCutAndTrimOnRef2(objSteelPart2)
                    End If

                Catch ex As Exception

                End Try
            End If
        End If

        ' Only the on-segment flag is returned; failures inside the cut and extend steps are
        ' swallowed and do not change it.
        Return bResult

    End Function
    ''' <summary>
    ''' Second-level cut: splits a piece where the second reference's axis crosses it and extends
    ''' both new pieces toward the second reference. It is not applied again to its own output. The
    ''' caller must have set the scratch steel axis to this piece.
    ''' </summary>
    Private Function ElaborateCutAndTrimOnRef2(ByVal objSteelToTrim As Object) As Boolean
        Dim bResult As Boolean

        Dim cIntPoint As ICAOCommon.ICVector4d
        ' Uses the second reference axis computed in ApplyCutAndTrimCmd; the on-segment flag
        ' decides whether the piece is cut.
        cIntPoint = CalcIntersection(m_cStartRef2, m_cEndRef2, m_cStartSteel, m_cEndSteel, bResult)
        If bResult Then

            Dim ObjShapeTree As Object

            ResetPartColor(objSteelToTrim)

            ObjShapeTree = Utils.XFormShapeToTreeShape(objSteelToTrim.application.activepage.shape.childshapes, objSteelToTrim)

            Dim cut As New IPROCut
            cut.CutSteelElement(ObjShapeTree, cIntPoint)

            Dim objSteelPart1 As Object
            Try
                Dim objSteels As Object
                objSteels = Utils.XformIZElementToTShape(m_objPage, cut.NewElements(0))
                objSteelPart1 = objSteels.instanceshape
                GetFinalPoints(objSteelPart1, m_cStartSteel, m_cEndSteel)
                m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
                m_cDirSteel.Normalize()

                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                Dim bres As Boolean
                ' Pieces from this cut are extended toward the second reference, not the first.
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objSteelPart1, m_objPartSteelRef2)
            Catch ex As Exception

            End Try

            Dim objSteelPart2 As Object
            Try
                Dim objSteels As Object
                objSteels = Utils.XformIZElementToTShape(m_objPage, cut.NewElements(1))
                objSteelPart2 = objSteels.instanceshape
                GetFinalPoints(objSteelPart2, m_cStartSteel, m_cEndSteel)
                m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
                m_cDirSteel.Normalize()

                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                Dim bres As Boolean
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objSteelPart2, m_objPartSteelRef2)
            Catch ex As Exception

            End Try

        End If

        Return bResult

    End Function

#End Region
#Region "inizializzazione comando Trim"
    ''' <summary>
    ''' Starts the trim command. With the right button and more than two items, items 1 and 2 must
    ''' both be steels and become references, and the later steels are trimmed between them. With
    ''' exactly two items, item 1 is the only reference and item 2 the only steel. Otherwise, or
    ''' after any exception, the trim dialog opens.
    ''' </summary>
    Public Sub StartTrimSteelsCMD(ByVal objSelection As Object, ByVal bRightButtonDown As Boolean)

        Try

            If bRightButtonDown Then
                If objSelection.count > 2 Then
                    m_objPartSteelRef1 = objSelection.Item(1)
                    If Utils.isAnIronPROSteel(m_objPartSteelRef1) Then
                        ' The second reference is set only in this branch.
                        m_objPartSteelRef2 = objSelection.Item(2)
                        If Utils.isAnIronPROSteel(m_objPartSteelRef2) Then

                            If objSelection.count > 2 Then

                                Dim Pippo As Integer = 0
                                ' Members start at item 3, after the two references; non-steel
                                ' items are skipped as in the cut-and-trim start.
                                For i As Integer = 3 To objSelection.count

                                    If Utils.isAnIronPROSteel(objSelection.Item(i)) Then
                                        ReDim Preserve m_objSteelsTotrim(Pippo)
                                        m_objSteelsTotrim(Pippo) = objSelection.Item(i)
                                        Pippo += 1
                                    End If
                                Next

                            End If

                            If m_objSteelsTotrim IsNot Nothing Then
                                If m_objSteelsTotrim.Length > 0 Then
                                    ApplyTrimCmd()
                                    Return

                                End If
                            End If

                        End If

                    End If
                Else
                    ' This Else covers selections of two or fewer, so the count test selects
                    ' exactly two items.
                    If objSelection.count > 1 Then
                        m_objPartSteelRef1 = objSelection.Item(1)
                        If Utils.isAnIronPROSteel(m_objPartSteelRef1) Then
                            ' Item 2 must be a steel too; otherwise nothing is run and the dialog
                            ' opens.
                            If Utils.isAnIronPROSteel(objSelection.Item(2)) Then
                                ' A one-slot array: any longer list kept from an earlier call is
                                ' cut down to the single new steel.
                                ReDim Preserve m_objSteelsTotrim(0)
                                m_objSteelsTotrim(0) = objSelection.Item(2)
                                ApplyTrimCmd()
                                Return
                            End If
                        End If
                    End If
                End If

            End If
        Catch ex As Exception

        End Try


        Dim Dialog As New dlgSteelsTrim
        ' As in the cut-and-trim start, the page is needed here and errors are not caught.
        Dim hWnd As Integer = m_objPage.application.hwnd

        Dim win As New Win32HWNDWrapper(New IntPtr(hWnd))
        Dialog.IPROTrim = Me
        Dialog.Show(win)


    End Sub
    ''' <summary>
    ''' Runs the trim on every listed steel. With a second reference, each steel goes through
    ''' TrimSteelPart; without one, each is extended to the first reference. Setup of axes and the
    ''' detach option matches ApplyCutAndTrimCmd.
    ''' </summary>
    Public Sub ApplyTrimCmd()

        m_cStartRef1 = New ICAOCommon.ICVector4d
        m_cEndRef1 = New ICAOCommon.ICVector4d

        m_cStartRef2 = New ICAOCommon.ICVector4d
        m_cEndRef2 = New ICAOCommon.ICVector4d

        m_cDirRef1 = New ICAOCommon.ICVector4d
        m_cDirRef2 = New ICAOCommon.ICVector4d
        ' Keeps the two end slots that ApplyTrimOld writes into.
        ReDim Preserve m_objRefTrimSteel(1)

        GetFinalPoints(m_objPartSteelRef1, m_cStartRef1, m_cEndRef1)
        m_cDirRef1.SetPositionFromPoints(m_cStartRef1.X, m_cEndRef1.X, m_cStartRef1.Y, m_cEndRef1.Y, m_cStartRef1.Z, m_cEndRef1.Z)
        m_cDirRef1.Normalize()

        If m_objPartSteelRef2 IsNot Nothing Then
            GetFinalPoints(m_objPartSteelRef2, m_cStartRef2, m_cEndRef2)
            m_cDirRef2.SetPositionFromPoints(m_cStartRef2.X, m_cEndRef2.X, m_cStartRef2.Y, m_cEndRef2.Y, m_cStartRef2.Z, m_cEndRef2.Z)
            m_cDirRef2.Normalize()
        End If


        Dim bDetachSteel As Boolean
        ' Same registry option as cut-and-trim; the default "1" means detaching is on when nothing
        ' is stored.
        bDetachSteel = CBool(Val(GetSetting("IronPROXT-Steels", "Dialog", "DetachSteel", CStr(1))))
        If bDetachSteel Then
            Dim mgr As IPROAttachmentsMgr
            mgr = New IPROAttachmentsMgr
            For j As Integer = 0 To (m_objSteelsTotrim.Length - 1)
                Dim objST As Object

                objST = m_objSteelsTotrim(j)

                mgr.RemoveAttachmentExpressions(objST)
            Next
        End If

        For i As Integer = 0 To (m_objSteelsTotrim.Length - 1)
            Dim objST As Object

            objST = m_objSteelsTotrim(i)

            m_cStartSteel = New ICAOCommon.ICVector4d
            m_cEndSteel = New ICAOCommon.ICVector4d
            m_cDirSteel = New ICAOCommon.ICVector4d
            GetFinalPoints(objST, m_cStartSteel, m_cEndSteel)
            m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
            m_cDirSteel.Normalize()

            ' m_objPartSteelRef2 is Nothing after a two-item selection on a new instance, so that
            ' path extends the single steel.
            If m_objPartSteelRef2 Is Nothing Then
                Dim bres As Boolean
                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objST, m_objPartSteelRef1)
            Else
                TrimSteelPart(objST)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Trims one steel between both references using real faces: GetIntersectionFace ray-tests
    ''' along the steel's axis against each reference to get a hit point and face normal. With both
    ''' hits, the steel is resized to span both face planes and gets an end cut on each; with one
    ''' hit it is extended to that reference; with none it is left as is. Any exception ends the
    ''' work on this steel silently.
    ''' </summary>
    Private Sub TrimSteelPart(ByVal objSteelToTrim As Object)
        Try

            Dim cntRef1, cdirRef1, cntRef2, cdirRef2 As ICAOCommon.ICVector4d
            cntRef1 = New ICAOCommon.ICVector4d
            cdirRef1 = New ICAOCommon.ICVector4d
            cntRef2 = New ICAOCommon.ICVector4d
            cdirRef2 = New ICAOCommon.ICVector4d

            Dim bisIntFace1 As Boolean
            ' GetIntersectionFace writes the hit point and normal into these vectors through
            ' SetPosition, so the caller sees the values although they are passed ByVal.
            bisIntFace1 = GetIntersectionFace(objSteelToTrim, m_objPartSteelRef1, cntRef1, cdirRef1)
            Dim bisIntFace2 As Boolean
            bisIntFace2 = GetIntersectionFace(objSteelToTrim, m_objPartSteelRef2, cntRef2, cdirRef2)


            If bisIntFace1 And bisIntFace2 Then


                Dim objSteel As Object
                objSteel = GetIShapeSteel(objSteelToTrim)


                Dim dHeight As Double
                Dim dWidth As Double
                Dim dLenght As Double
                ' GetSizeBox fills its outputs as length, width, height, so dHeight receives the
                ' size box length and dLenght its height; only dWidth is used below.
                GetSizeBox(objSteel, dHeight, dWidth, dLenght)

                ' Tapers at both ends are cleared (orientation 0, angle 0) so the new end cuts
                ' start from square ends.
                setStartTaperReshape(objSteelToTrim, 0, 0)
                setEndTaperReshape(objSteelToTrim, 0, 0)



                Dim cUtils As ICAOCommon.UnitUtils

                cUtils = New ICAOCommon.UnitUtils

                ' Hit points come back in the ray-test unit, since GetIntersectionFace converted
                ' its ray origin from mm to m, so they are converted back to mm to match
                ' GetFinalPoints. Normals carry no unit and are left as they are.
                cntRef1.X = cUtils.ConvertUnits(m_objPage, cntRef1.X, ICAOCommon.UnitUtils.ICUnit.m, ICAOCommon.UnitUtils.ICUnit.mm)
                cntRef1.Y = cUtils.ConvertUnits(m_objPage, cntRef1.Y, ICAOCommon.UnitUtils.ICUnit.m, ICAOCommon.UnitUtils.ICUnit.mm)
                cntRef1.Z = cUtils.ConvertUnits(m_objPage, cntRef1.Z, ICAOCommon.UnitUtils.ICUnit.m, ICAOCommon.UnitUtils.ICUnit.mm)


                cntRef2.X = cUtils.ConvertUnits(m_objPage, cntRef2.X, ICAOCommon.UnitUtils.ICUnit.m, ICAOCommon.UnitUtils.ICUnit.mm)
                cntRef2.Y = cUtils.ConvertUnits(m_objPage, cntRef2.Y, ICAOCommon.UnitUtils.ICUnit.m, ICAOCommon.UnitUtils.ICUnit.mm)
                cntRef2.Z = cUtils.ConvertUnits(m_objPage, cntRef2.Z, ICAOCommon.UnitUtils.ICUnit.m, ICAOCommon.UnitUtils.ICUnit.mm)


                Dim cStartSteel As New ICAOCommon.ICVector4d
                Dim cEndSteel As New ICAOCommon.ICVector4d
                Dim cDir As New ICAOCommon.ICVector4d

                Dim iMirrored As Integer

                iMirrored = CInt(Utils.isShapeMirrored(objSteelToTrim))

                GetFinalPoints(objSteelToTrim, cStartSteel, cEndSteel)
                cDir.SetPositionFromPoints(cStartSteel.X, cEndSteel.X, cStartSteel.Y, cEndSteel.Y, cStartSteel.Z, cEndSteel.Z)
                cDir.Normalize()

                Dim cp1, cp2 As ICAOCommon.ICVector4d
                ' A ray from the steel's start along its axis is met with the plane through the
                ' hit point that has the face normal; Nothing means the axis is almost parallel to
                ' that face.
                cp1 = FindRayPlaneIntersection(cStartSteel, cDir, cntRef1, cdirRef1)

                If cp1 IsNot Nothing Then
                    cp2 = FindRayPlaneIntersection(cStartSteel, cDir, cntRef2, cdirRef2)


                    If cp2 IsNot Nothing Then

                        ' Existing EndTaperCut shapes for both ends are deleted before new ones
                        ' are added, so repeated trims do not stack cuts.
                        RemoveEndCut(objSteelToTrim, 0)
                        RemoveEndCut(objSteelToTrim, 1)
                        ' dWidth is passed as extra length: SetSteelLength adds it at both ends
                        ' and offsets the solid by it. Planes 1000 apart with width 100 give a
                        ' height of 1200, before tolerances; the subtractive end cuts placed on
                        ' the planes take off the overshoot.
                        SetSteelLength(objSteelToTrim, cStartSteel, cEndSteel, cp1, cp2, dWidth)

                        Dim cO1, cAx1 As ICAOCommon.ICVector4d

                        cO1 = New ICAOCommon.ICVector4d
                        cAx1 = New ICAOCommon.ICVector4d
                        ' Origin and +Z are the cut shape's local frame; the rotation below turns
                        ' local Z onto the face normal at cp1.
                        cO1.SetPosition(0, 0, 0)
                        cAx1.SetPosition(0, 0, 1)


                        Dim cMatrix1 As ICAOCommon.ICMatrix4d
                        cMatrix1 = New ICAOCommon.ICMatrix4d

                        cMatrix1.SetRotationFromPtAndVecToPtAndVec(cO1, cAx1, cp1, cdirRef1)
                        cMatrix1.SetTranslation(cp1.X, cp1.Y, cp1.Z, False)


                        Dim mtxGlobToParent1 As ICAOCommon.ICMatrix4d
                        mtxGlobToParent1 = New ICAOCommon.ICMatrix4d

                        Dim objICShape As New ICAOCommon.ICShape
                        objICShape.Shape = objSteelToTrim
                        ' The steel's size box to parent transform is inverted so the global
                        ' placement of the cut can be expressed in the steel's local frame, where
                        ' the cut is added to its history.
                        mtxGlobToParent1 = objICShape.SizeboxToParentTransform
                        mtxGlobToParent1.Invert()

                        Dim mt1 As New ICAOCommon.ICMatrix4d
                        mt1.Copy(cMatrix1)

                        Dim cAx As Double
                        Dim cAy As Double
                        Dim cAz As Double
                        Dim dAngle As Double

                        Dim cTx As Double
                        Dim cTy As Double
                        Dim cTz As Double
                        mt1.GetTranslation(cTx, cTy, cTz)

                        ' After this product mt1 holds the cut frame in the steel's frame; its
                        ' axis, angle and translation are what SetShapePosition and
                        ' SetShapeRotation expect.
                        mt1.MultiplySelfByMatrix(mtxGlobToParent1)
                        mt1.GetAxisAndAngle(cAx, cAy, cAz, dAngle)
                        mt1.GetTranslation(cTx, cTy, cTz)

                        Dim bIsWindSteel As Boolean = Utils.isIPROWindSteel(objSteelToTrim)
                        Dim bIsWindRef As Boolean = Utils.isIPROWindSteel(m_objPartSteelRef1)
                        ' The plain end cut is used unless both the steel and this reference are
                        ' wind steels; only that pair takes the wind-steel branch.
                        If Not bIsWindSteel Or Not bIsWindRef Then
                            Dim iTypeCut As Integer
                            ' End index 0 means cp1 is nearer the steel's start and 1 nearer its
                            ' end; the index is stored on the cut so GetEndCut can find it again.
                            iTypeCut = GetEndToElaborate(cp1, cStartSteel, cEndSteel)

                            Dim objFinalcut As Object
                            ' True turns the profile 180 degrees about X, reversing the side of
                            ' the plane the cut extrudes into.
                            objFinalcut = AddFinalCut(objSteelToTrim, True, iTypeCut)
                            Utils.SetShapePosition(objFinalcut, cTx, cTy, cTz)
                            Utils.SetShapeRotation(objFinalcut, cAx, cAy, cAz, dAngle)
                        Else

                            Dim iDist As Integer
                            ' The wind-steel overshoot is a fixed 4 cm, converted to mm and
                            ' truncated to an Integer, so 40 in a millimetre document.
                            iDist = CInt(cUtils.ConvertUnits(m_objPage, 4, ICAOCommon.UnitUtils.ICUnit.cm, ICAOCommon.UnitUtils.ICUnit.mm))

                            ' The length is set again with the fixed overshoot in place of the
                            ' width used above.
                            SetSteelLength(objSteelToTrim, cStartSteel, cEndSteel, cp1, cp2, iDist)

                            Dim iType1 As Integer

                            iType1 = GetEndToElaborate(cp1, cStartSteel, cEndSteel)


                            Dim objWindSteel As Object

                            objWindSteel = GetIShapeSteel(m_objPartSteelRef1)
                            ' The earlier wind-steel end cut for this end is removed first, then
                            ' the reference's extrude is inserted as a subtractive cut.
                            Call New IPROSteels(objSteelToTrim).RemoveEndCut(iType1)
                            AddFinalCutToWindSteel(objSteelToTrim, objWindSteel, iType1)

                        End If

                        ' The same steps are repeated for the second end at cp2 with the second
                        ' reference's face normal.
                        cO1.SetPosition(0, 0, 0)
                        cAx1.SetPosition(0, 0, 1)


                        cMatrix1.SetRotationFromPtAndVecToPtAndVec(cO1, cAx1, cp2, cdirRef2)
                        cMatrix1.SetTranslation(cp2.X, cp2.Y, cp2.Z, False)

                        ' The transform is read again because the first end's steps may have moved
                        ' or resized the steel.
                        objICShape.Shape = objSteelToTrim
                        mtxGlobToParent1 = objICShape.SizeboxToParentTransform
                        mtxGlobToParent1.Invert()

                        mt1.Copy(cMatrix1)

                        mt1.GetTranslation(cTx, cTy, cTz)

                        mt1.MultiplySelfByMatrix(mtxGlobToParent1)
                        mt1.GetAxisAndAngle(cAx, cAy, cAz, dAngle)
                        mt1.GetTranslation(cTx, cTy, cTz)

                        bIsWindSteel = Utils.isIPROWindSteel(objSteelToTrim)
                        bIsWindRef = Utils.isIPROWindSteel(m_objPartSteelRef2)
                        If Not bIsWindSteel Or Not bIsWindRef Then

                            Dim iTypeCut As Integer
                            iTypeCut = GetEndToElaborate(cp2, cStartSteel, cEndSteel)

                            Dim objFinalcut As Object
                            objFinalcut = AddFinalCut(objSteelToTrim, True, iTypeCut)
                            Utils.SetShapePosition(objFinalcut, cTx, cTy, cTz)
                            Utils.SetShapeRotation(objFinalcut, cAx, cAy, cAz, dAngle)
                        Else

                            Dim iDist As Integer
                            iDist = CInt(cUtils.ConvertUnits(m_objPage, 4, ICAOCommon.UnitUtils.ICUnit.cm, ICAOCommon.UnitUtils.ICUnit.mm))

                            ' Both plane points go in again, so the wind-steel branch here resets
                            ' the full length with the fixed overshoot.
                            SetSteelLength(objSteelToTrim, cStartSteel, cEndSteel, cp1, cp2, iDist)

                            Dim iType1 As Integer

                            iType1 = GetEndToElaborate(cp2, cStartSteel, cEndSteel)

                            Dim objWindSteel As Object

                            objWindSteel = GetIShapeSteel(m_objPartSteelRef2)
                            Call New IPROSteels(objSteelToTrim).RemoveEndCut(iType1)
                            AddFinalCutToWindSteel(objSteelToTrim, objWindSteel, iType1)

                        End If

                        ' Steel data is refreshed once, after both end cuts exist.
                        UpdateSteelInformations(objSteelToTrim)

                    End If
                End If
                ' The update runs whenever both faces were found, even when one of the plane
                ' intersections came back Nothing.
                objSteelToTrim.update()
            ElseIf bisIntFace1 And Not bisIntFace2 Then
                Dim bres As Boolean 'assumo solo l'intersezione sull'esterno
                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objSteelToTrim, m_objPartSteelRef1)

            ElseIf Not bisIntFace1 And bisIntFace2 Then
                Dim bres As Boolean 'assumo solo l'intersezione sull'esterno
                Dim IPROEsteso As IPROExtend
                IPROEsteso = New IPROExtend
                IPROEsteso.IZBaseApp = m_cIZBase
                IPROEsteso.ICPage = m_objPage
                IPROEsteso.UseLengthTolerance = True
                bres = IPROEsteso.ExtendSteelRespectSteelCMD(objSteelToTrim, m_objPartSteelRef2)

            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Sets a steel's length to the distance between two points plus dDist at each end, after
    ''' moving each point by the StartToll or EndToll registry tolerance, then places the steel so
    ''' its solid starts dDist before the start-side point.
    ''' </summary>
    Private Sub SetSteelLength(ByVal objSteelPart As Object, ByVal cStartSteel As ICAOCommon.ICVector4d, ByVal cEndSteel As ICAOCommon.ICVector4d, ByVal cIntPoint1 As ICAOCommon.ICVector4d, ByVal cIntPoint2 As ICAOCommon.ICVector4d, ByVal dDist As Double)
        Dim objSteel As Object
        objSteel = GetIShapeSteel(objSteelPart)
        If objSteel IsNot Nothing Then
            Dim cDir As New ICAOCommon.ICVector4d
            cDir.SetPositionFromPoints(cStartSteel.X, cEndSteel.X, cStartSteel.Y, cEndSteel.Y, cStartSteel.Z, cEndSteel.Z)
            cDir.Normalize()

            Dim iToll1, iToll2 As Double

            ' Tolerances are read as numbers; a missing or non-numeric setting gives 0, which
            ' leaves the points in place.
            iToll1 = Val(GetSetting("IronPROXT-Steels", "Dialog", "StartToll", CStr(0)))
            iToll2 = Val(GetSetting("IronPROXT-Steels", "Dialog", "EndToll", CStr(0)))


            Dim iEnd1 As Integer

            ' A point nearer the start moves StartToll along the start-to-end direction; one
            ' nearer the end moves EndToll back, so positive tolerances shorten the span. With
            ' start z 0, end z 1000, a point at z 5 and StartToll 2, the point goes to z 7.
            iEnd1 = GetEndToElaborate(cIntPoint1, cStartSteel, cEndSteel)

            If iEnd1 = 0 Then
                cIntPoint1.MoveAlongVector(cDir, iToll1)
            Else
                cIntPoint1.MoveAlongVector(cDir, -iToll2)
            End If

            Dim iEnd2 As Integer

            iEnd2 = GetEndToElaborate(cIntPoint2, cStartSteel, cEndSteel)

            If iEnd2 = 0 Then
                cIntPoint2.MoveAlongVector(cDir, iToll1)
            Else
                cIntPoint2.MoveAlongVector(cDir, -iToll2)
            End If


            Dim dDistFP1FP2 As Double
            dDistFP1FP2 = Utils.CalcPointDistance(cIntPoint1, cIntPoint2)

            ' Extra length is added once for each end: a 1000 span with dDist 100 gives 1200.
            dDistFP1FP2 += dDist * 2

            Dim objSP2USP As Object
            objSP2USP = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

            ' The size box height is the steel's length along its axis; GetFinalPoints also
            ' measures the axis along local Z.
            objSP2USP.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value = dDistFP1FP2

            '------------>Correzione offset BOX

            Dim iEndToRemoveOnStart As Integer

            ' The end is worked out again after the tolerance move; it can differ from iEnd1 only
            ' if the move carried the point past the midpoint.
            iEndToRemoveOnStart = GetEndToElaborate(cIntPoint1, cStartSteel, cEndSteel)

            ' The anchor goes on cIntPoint1 when it is the start-side point, otherwise on
            ' cIntPoint2, which is then taken to be the start-side point.
            If iEndToRemoveOnStart = 0 Then

                Dim cPosAnchor As ICAOCommon.ICVector4d

                ' The global point is turned into the parent's frame, because shape positions are
                ' set relative to the parent.
                cPosAnchor = convertPointToParent(objSteelPart, cIntPoint1)
                Dim objShapePos As Object
                objShapePos = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
                ' The extrude's Z is set to -dDist, so with dDist 100 the solid runs from 100
                ' before the anchor point to the far end plus 100.
                objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = -dDist
                Utils.SetShapePosition(objSteelPart, cPosAnchor.X, cPosAnchor.Y, cPosAnchor.Z)
                ' Anchor reset to the origin so the shape position set above is the anchor point
                ' itself.
                Utils.SetShapeAnchorPosition(objSteelPart, 0, 0, 0)
            Else

                Dim cPosAnchor As ICAOCommon.ICVector4d

                cPosAnchor = convertPointToParent(objSteelPart, cIntPoint2)

                Dim objShapePos As Object
                objShapePos = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
                objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = -dDist
                Utils.SetShapePosition(objSteelPart, cPosAnchor.X, cPosAnchor.Y, cPosAnchor.Z)
                Utils.SetShapeAnchorPosition(objSteelPart, 0, 0, 0)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Adds a subtractive extrude inside the steel's history: an ellipse profile of size dDist in a
    ''' dDist by dDist by 2·dDist size box, tagged as an EndTaperCut for end iType. The caller
    ''' positions and rotates the returned shape.
    ''' </summary>
    Private Function AddFinalCut(ByVal objSteels As Object, ByVal bReversed As Boolean, ByVal iType As Integer) As Object

        Dim dDist As Double = 300 'uguale a quella della finestra

        Dim obj, objShape, objExtruded As Object
        obj = objSteels.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        objExtruded = obj.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add

        Utils.InitializeSizebox(objExtruded, dDist, dDist, dDist * 2)

        Utils.SetShapeAnchorPosition(objExtruded, 0, 0, 0)
        objShape = objExtruded.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        Dim objProfile As Object
        objProfile = objShape.Profile

        Utils.SetShapePosition(objProfile, 0, 0, 0)
        If bReversed Then
            ' Rotating the profile 180 degrees about X flips its normal from +Z to -Z, so the
            ' extrusion runs the other way.
            Utils.SetShapeRotation(objProfile, 1, 0, 0, 180)
        End If

        Dim objPath As Object
        objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add


        objPath.SetStartPoint(0, 0)
        objPath.AddEllipse(0, 0, dDist)


        Dim obj1 As Object
        obj1 = objExtruded.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)

        ' Edit handles are switched off on the cut.
        obj1.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triActivatedEditHandles).Value = IronCADCOMInterop.EyeActivatedEditHandles.triNoEditHandles
        ' Subtract makes the extrude remove material from the steel instead of adding it.
        obj1.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType).value = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract


        objExtruded.update()

        ' The size box is reset after the update so it fits the built geometry.
        objExtruded.ResetSizeBox()

        Dim objvariable As Object


        objvariable = objExtruded.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Add()
        ' The tags are how GetEndCut finds this cut: name slot 1 "EndTaperCut" and number slot 2
        ' the end index. Wind-steel cuts use "EndCut" instead and do not match.
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "EndTaperCut"
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value = 0
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value = iType
        objExtruded.name = "EndCut"

        Return objExtruded


    End Function
    ''' <summary>
    ''' Deletes the first EndTaperCut shape tagged with iCutType, if there is one; one call deletes
    ''' at most one such shape.
    ''' </summary>
    Public Sub RemoveEndCut(ByVal objSteels As Object, ByVal iCutType As Integer)

        Dim objSceneUtil As ICAOCommon.SceneUtils = New ICAOCommon.SceneUtils

        Dim objShape As Object = GetEndCut(objSteels, iCutType)
        If objShape IsNot Nothing Then

            objSceneUtil.DeleteShape(objShape)

        End If


        objSceneUtil = Nothing

    End Sub

    ''' <summary>
    ''' Scans the steel's history shapes from 1, checks only the first variable component of each,
    ''' and returns the first whose name slot 1 is "EndTaperCut" and number slot 2 equals iCutType,
    ''' or Nothing.
    ''' </summary>
    Private Function GetEndCut(ByVal objSteels As Object, ByVal iCutType As Integer) As Object
        Dim objRes As Object = Nothing
        Dim objExtruded As Object = Nothing

        Dim nShapes As Integer
        nShapes = objSteels.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count

        For i As Integer = 1 To nShapes
            objExtruded = objSteels.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
            If objExtruded.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count > 0 Then
                Dim objVariable As Object
                objVariable = objExtruded.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)
                ' VB's And evaluates both comparisons; the shape must carry both tags to match.
                If objVariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "EndTaperCut" And objVariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value = iCutType Then
                    objRes = objExtruded
                    Exit For
                End If
            End If
        Next

        GetEndCut = objRes
    End Function

    ''' <summary>
    ''' Intersects the ray posRay + t·vecRay with the plane n·x = D through posPlane. With plane
    ''' point (0,0,500) and normal (0,0,1), ray origin (0,0,0) and direction (0,0,1): D = 500, t =
    ''' 500, result (0,0,500). t may be negative, giving a point behind the origin; the ByRef inputs
    ''' are not changed.
    ''' </summary>
    Private Function FindRayPlaneIntersection(ByRef posRay As ICAOCommon.ICVector4d, ByRef vecRay As ICAOCommon.ICVector4d, ByRef posPlane As ICAOCommon.ICVector4d, ByRef vecPlane As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d
        Dim posInt As ICAOCommon.ICVector4d = Nothing

        Dim VdotN As Double = vecPlane.Dot(vecRay)

        ' A dot product of 0.00001 or less means the ray is almost parallel to the plane, and
        ' Nothing is returned.
        If (Math.Abs(VdotN) > 0.00001) Then

            posInt = New ICAOCommon.ICVector4d

            Dim D As Double = vecPlane.X * posPlane.X + vecPlane.Y * posPlane.Y + vecPlane.Z * posPlane.Z

            ' dRes = D − n·p, so t = (D − n·p)/(n·v).
            Dim dRes As Double = -(vecPlane.Dot(posRay) - D)

            Dim t As Double = dRes / VdotN

            posInt.SetPosition(posRay.X + vecRay.X * t, posRay.Y + vecRay.Y * t, posRay.Z + vecRay.Z * t)

        End If

        FindRayPlaneIntersection = posInt
    End Function

    ''' <summary>
    ''' Finds where a ray along the steel's axis meets the reference steel. The axis crossing sets
    ''' which end the ray starts from; the ray test runs from that end, hits on the reference
    ''' element are kept, and the one closest to the origin is written as point and normal into
    ''' cCentre and cDir. Returns True only when such a hit is found.
    ''' </summary>
    Private Function GetIntersectionFace(ByVal objSteel As Object, ByVal objRefSteel As Object, ByVal cCentre As ICAOCommon.ICVector4d, ByVal cDir As ICAOCommon.ICVector4d) As Boolean
        Dim bResult As Boolean
        bResult = False

        Try

            Dim cSteelStartPoint As New ICAOCommon.ICVector4d
            Dim cSteelEndPoint As New ICAOCommon.ICVector4d

            GetFinalPoints(objSteel, cSteelStartPoint, cSteelEndPoint)


            Dim cRefStartPoint As New ICAOCommon.ICVector4d
            Dim cRefSteelEndPoint As New ICAOCommon.ICVector4d

            GetFinalPoints(objRefSteel, cRefStartPoint, cRefSteelEndPoint)

            Dim tmpvar As Boolean
            tmpvar = False

            ' Only the Nothing check is used; the on-segment flag is ignored, so a crossing
            ' outside the steel's span still lets the ray test run.
            Dim cStartIntersect As ICAOCommon.ICVector4d = CalcIntersection(cRefStartPoint, cRefSteelEndPoint, cSteelStartPoint, cSteelEndPoint, tmpvar)


            If cStartIntersect Is Nothing Then
                'Esci..non trovata intersezione
                bResult = False
                ' Exit Try skips to the end of the Try block, so the function returns False.
                Exit Try

            End If


            Dim cdir1 As New ICAOCommon.ICVector4d

            Dim ddstart As Double

            Dim ddend As Double
            cdir1.SetPositionFromPoints(cSteelStartPoint.X, cSteelEndPoint.X, cSteelStartPoint.Y, cSteelEndPoint.Y, cSteelStartPoint.Z, cSteelEndPoint.Z)
            cdir1.Normalize()

            ddstart = Utils.CalcPointDistance(cStartIntersect, cSteelStartPoint)

            ddend = Utils.CalcPointDistance(cStartIntersect, cSteelEndPoint)



            ' When the start is nearer the intersection, the ray origin becomes the end point and
            ' the ray turns round to run end-to-start, toward the intersection.
            If ddstart < ddend Then
                cSteelStartPoint = cSteelEndPoint
                cdir1.SetPosition(-cdir1.X, -cdir1.Y, -cdir1.Z)
            End If


            'estrapolo il blocco steel
            Dim objRayTestContext As interop.ICApiIronCAD.ZRayTestContext
            objRayTestContext = New interop.ICApiIronCAD.ZRayTestContext


            Dim objRayTestResult As interop.ICApiIronCAD.IZRayTestResult
            objRayTestResult = Nothing

            Dim objRayTestRes As interop.ICApiIronCAD.IZRayTestEntityResult

            Dim objSceneDocUtility As interop.ICApiIronCAD.IZSceneDocUtility
            objSceneDocUtility = m_cIZBase.ActiveDoc

            Dim nCount As Long

            Dim adPosition(2) As Double
            Dim cMathUtility As interop.ICApiIronCAD.IZMathUtility

            ' The application object is used as a math utility to build the ray's point and
            ' vector.
            cMathUtility = m_cIZBase

            ' The direction is unitless, so it goes to the ray test without unit conversion.
            adPosition(0) = cdir1.X
            adPosition(1) = cdir1.Y
            adPosition(2) = cdir1.Z

            Dim cMathVector As interop.ICApiIronCAD.IZMathVector
            cMathVector = cMathUtility.CreateMathVector(adPosition)

            Dim pX As Double
            Dim pY As Double
            Dim pZ As Double
            Dim cUtils As New ICAOCommon.UnitUtils

            ' The ray origin is converted from mm to m, the unit the ray test is given here.
            pX = cUtils.ConvertUnits(m_objPage, cSteelStartPoint.X, ICAOCommon.UnitUtils.ICUnit.mm, ICAOCommon.UnitUtils.ICUnit.m)
            pY = cUtils.ConvertUnits(m_objPage, cSteelStartPoint.Y, ICAOCommon.UnitUtils.ICUnit.mm, ICAOCommon.UnitUtils.ICUnit.m)
            pZ = cUtils.ConvertUnits(m_objPage, cSteelStartPoint.Z, ICAOCommon.UnitUtils.ICUnit.mm, ICAOCommon.UnitUtils.ICUnit.m)

            adPosition(0) = pX
            adPosition(1) = pY
            adPosition(2) = pZ

            Dim cMathPoint As interop.ICApiIronCAD.IZMathPoint
            cMathPoint = cMathUtility.CreateMathPoint(adPosition)

            ' Up to 100 hits are collected along a ray of near-zero radius.
            objRayTestContext.MaxHitNumber = 100
            objRayTestContext.RayDirection = cMathVector
            objRayTestContext.RayPoint = cMathPoint
            objRayTestContext.RayRadius = 0.000001

            objRayTestContext.RayTestRequestTypes = 2 + 64


            Dim IZRefSteelID As interop.ICApiIronCAD.IZElement
            IZRefSteelID = Utils.XformShapeToIZElement(objRefSteel)


            Dim IZRefSteeSceneElementRef As interop.ICApiIronCAD.IZSceneElement
            IZRefSteeSceneElementRef = IZRefSteelID

            Dim cGlobalMtx As interop.ICApiIronCAD.IZMathMatrix
            ' Hit points and normals are multiplied by the reference element's transform to
            ' global, so they are treated as given in that element's local frame.
            cGlobalMtx = IZRefSteeSceneElementRef.GetTransformToGlobal()


            Dim dDistAppoggio As Double

            ' A large starting distance lets the first hit on the reference always win.
            dDistAppoggio = 9999999.0

            Dim arrRaytestResult As interop.ICApiIronCAD.IZArray
            arrRaytestResult = objSceneDocUtility.RayTest(objRayTestContext)
            If Not arrRaytestResult Is Nothing Then

                ' Count returns its value through its argument.
                arrRaytestResult.Count(nCount)
                Dim bFound As Boolean
                bFound = False
                Dim ColPt As interop.ICApiIronCAD.IZMathPoint
                ColPt = Nothing
                Dim ptObjPrecis As interop.ICApiIronCAD.IZMathPoint = Nothing

                Dim vecObjPrecis As interop.ICApiIronCAD.IZMathVector = Nothing
                Try

                    ' Results are read from index 0 to nCount − 1.
                    For i As Integer = 0 To (nCount - 1)


                        arrRaytestResult.Get(i, objRayTestResult)

                        If Not objRayTestResult Is Nothing Then
                            objRayTestRes = objRayTestResult

                            ' Debug.Print writes to the debug output only in debug builds.
                            Debug.Print(objRayTestResult.NormalDirection.X & "  " & objRayTestResult.NormalDirection.Y & "   " & objRayTestResult.NormalDirection.Z)

                            Debug.Print(objRayTestResult.HitElement.Name)


                            ' Hits on other scene elements along the ray are skipped; only the
                            ' reference element's hits count.
                            If IZRefSteelID.Id = objRayTestResult.HitElement.Id Then
                                ' A copy is transformed, so the ray result's own hit point is left
                                ' unchanged.
                                ColPt = objRayTestResult.HitPoint.Copy
                                ColPt.transformBy(cGlobalMtx)


                                Dim dUTestDist As Double

                                ' Both points are in metres here: the hit after the transform, and
                                ' the ray origin made from the converted start.
                                dUTestDist = Utils.CalcPointDistance(ColPt.X, ColPt.Y, ColPt.Z, cMathPoint.X, cMathPoint.Y, cMathPoint.Z)
                                If dUTestDist < dDistAppoggio Then
                                    dDistAppoggio = dUTestDist
                                    bFound = True

                                    ' Copies keep the closest hit, since ColPt is replaced on
                                    ' every matching result.
                                    ptObjPrecis = ColPt.Copy
                                    vecObjPrecis = objRayTestResult.NormalDirection.Copy

                                    vecObjPrecis.TransformBy(cGlobalMtx)

                                End If


                            End If

                        End If
                    Next i

                    If bFound Then

                        ' The hit point is written in metres; TrimSteelPart converts it back to
                        ' mm.
                        cCentre.SetPosition(ptObjPrecis.X, ptObjPrecis.Y, ptObjPrecis.Z)
                        cDir.SetPosition(vecObjPrecis.X, vecObjPrecis.Y, vecObjPrecis.Z)
                        bResult = True

                        Exit Try

                    End If
                Catch ex23 As Exception

                End Try
            End If

        Catch ex As Exception
        End Try
        GetIntersectionFace = bResult

    End Function


    ''' <summary>
    ''' Moves from the intersection point by dDist into the kept part of the steel, then measures
    ''' with a ray test how far the reference is along the steel's direction. Returns False when the
    ''' reference is less than 1 unit away and True otherwise; used only by ApplyTrimOld.
    ''' </summary>
    Private Function EvaluateCutTypeOnSteelWing(ByVal objRefSteel As Object, ByVal iEndToTrim As Integer, ByVal cStart As ICAOCommon.ICVector4d, ByVal cEnd As ICAOCommon.ICVector4d, ByVal cPtIntersection As ICAOCommon.ICVector4d, ByVal dDist As Double) As Boolean

        'Elaboro il taglio esempio 1 : da fare solo se sono Ali

        Dim objIZRefSteelID As interop.ICApiIronCAD.IZElement
        objIZRefSteelID = Utils.XformShapeToIZElement(objRefSteel)

        Dim cDirRef1 As New ICAOCommon.ICVector4d
        Dim cPt1_trim As New ICAOCommon.ICVector4d
        If iEndToTrim = 0 Then
            ' For end 0 the direction runs from the intersection toward the steel's end and the
            ' point moves dDist that way.
            cDirRef1.SetPositionFromPoints(cPtIntersection.X, cEnd.X, cPtIntersection.Y, cEnd.Y, cPtIntersection.Z, cEnd.Z)
            cDirRef1.Normalize()
            cPt1_trim.Copy(cPtIntersection)
            cPt1_trim.MoveAlongVector(cDirRef1, dDist)
        Else
            ' For end 1 the direction runs from the start toward the intersection and the point
            ' moves dDist backward, toward the start.
            cDirRef1.SetPositionFromPoints(cStart.X, cPtIntersection.X, cStart.Y, cPtIntersection.Y, cStart.Z, cPtIntersection.Z)
            cDirRef1.Normalize()
            cPt1_trim.Copy(cPtIntersection)
            cPt1_trim.MoveAlongVector(cDirRef1, -dDist)
        End If


        ' GetDistanceFromRefSteel divides by 1000 for the ray and multiplies hit points by 1000,
        ' so the distance is in the same unit as the input points.
        Dim d1 As Double = GetDistanceFromRefSteel(cPt1_trim, cDirRef1, objIZRefSteelID.Id)


        If d1 < 1.0 Then
            'Inserire il taglio senza elaborazioni' dichiaro che il  Ref non è più un Ala
            Return False
        Else
            'inserire il taglio con controllo sul Taglio subito sopra
            Return True

        End If

    End Function
    ''' <summary>
    ''' Inserts a copy of the cutting shape into the steel's history, places it with
    ''' setDrillPosition so it keeps its place in the scene, makes it subtractive and tags it
    ''' "IronPRO"/"EndCut" with end iType in number slot 2.
    ''' </summary>
    Private Sub AddFinalCutToWindSteel(ByVal objSteelToCut As Object, ByVal objCuttingIShape As Object, ByVal iType As Object)

        Dim objPl1 As Object

        Dim obj As Object
        obj = objSteelToCut.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        objPl1 = obj.InsertShape(objCuttingIShape)

        ' Position expressions on the inserted copy are cleared before explicit values are written
        ' below.
        Utils.ClearShapeExpressionPosition(objPl1)

        Dim objPos, objShapePos, obj2, objvariable As Object

        objPos = New ICAOCommon.ICPosition

        ' setDrillPosition writes the rotation and position, in the steel's frame, into objPos.
        setDrillPosition(objSteelToCut, objCuttingIShape, objPos)

        objShapePos = objPl1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Value = objPos.RotX
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Value = objPos.RotY
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Value = objPos.RotZ
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Value = objPos.RotAngle

        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Value = objPos.PosX
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Value = objPos.PosY
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = objPos.PosZ

        obj2 = objPl1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
        obj2.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType) = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract

        objvariable = objPl1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Add()
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        ' The "EndCut" name differs from AddFinalCut's "EndTaperCut", so this class's GetEndCut
        ' and RemoveEndCut do not find these cuts; TrimSteelPart calls IPROSteels.RemoveEndCut for
        ' them instead.
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "EndCut"
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value = 0
        objvariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value = iType
        objPl1.name = "EndCut"

    End Sub

    ''' <summary>
    ''' Same insertion, placement and subtract setup as AddFinalCutToWindSteel, without the tag; the
    ''' inserted shape is returned to the caller.
    ''' </summary>
    Private Function AddCuttingIShapeToSteel(ByVal objSteelToCut As Object, ByVal objCuttingIShape As Object) As Object

        Dim objPl1 As Object

        Dim obj As Object
        obj = objSteelToCut.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        objPl1 = obj.InsertShape(objCuttingIShape)

        Utils.ClearShapeExpressionPosition(objPl1)

        Dim objPos, objShapePos, obj2 As Object

        objPos = New ICAOCommon.ICPosition

        setDrillPosition(objSteelToCut, objCuttingIShape, objPos)

        objShapePos = objPl1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Value = objPos.RotX
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Value = objPos.RotY
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Value = objPos.RotZ
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Value = objPos.RotAngle

        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Value = objPos.PosX
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Value = objPos.PosY
        objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = objPos.PosZ

        obj2 = objPl1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
        obj2.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType) = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract

        Return objPl1

    End Function


    ''' <summary>
    ''' Refreshes stored steel data for standard and custom steels. The two checks are independent,
    ''' so a part matching both is updated twice, and errors from either update are swallowed.
    ''' </summary>
    Private Sub UpdateSteelInformations(ByVal objSteelPart As Object)

        'Aggiornamento Informazioni 
        If Utils.isIPROSteel(objSteelPart) Then
            Dim objSteelInfo As IPROSteels
            Try

                objSteelInfo = New IPROSteels(objSteelPart)

                objSteelInfo.updateSteelInformation(objSteelPart)

            Catch ex As Exception

            End Try

        End If
        If Utils.isIPROCustomSteel(objSteelPart) Then
            Dim objSteelCInfo As IPROSteelsC.IPROSteelsC
            Try
                objSteelCInfo = New IPROSteelsC.IPROSteelsC(objSteelPart)

                objSteelCInfo.updateSteelInformation(objSteelPart)

            Catch ex As Exception

            End Try
        End If
    End Sub
#End Region
#Region "COLOR Function"
    ''' <summary>
    ''' RGB packs red + green·256 + blue·65536, so RGB(0, 255, 0) is 65280; SetPartColor saves the
    ''' previous colour before applying it.
    ''' </summary>
    Public Sub HighlightSteelsRef()
        If m_objPartSteelRef1 IsNot Nothing Then
            SetPartColor(m_objPartSteelRef1, RGB(0, 255, 0))
        End If
        If m_objPartSteelRef2 IsNot Nothing Then
            SetPartColor(m_objPartSteelRef2, RGB(0, 255, 0))
        End If
    End Sub

    ''' <summary>
    ''' Marks steels to process in red (RGB 255); the list must not be Nothing.
    ''' </summary>
    Public Sub HighlightSteelsToTrim()
        For i As Integer = 0 To (m_objSteelsTotrim.Length - 1)
            Dim objST As Object
            objST = m_objSteelsTotrim(i)
            SetPartColor(objST, RGB(255, 0, 0))
        Next

    End Sub
    ''' <summary>
    ''' Each restore has its own Try, so a failure on one part does not stop the others.
    ''' </summary>
    Public Sub ResetColorSteels()
        Try
            If m_objPartSteelRef1 IsNot Nothing Then
                ResetPartColor(m_objPartSteelRef1)
            End If
        Catch ex As Exception

        End Try

        Try
            If m_objPartSteelRef2 IsNot Nothing Then
                ResetPartColor(m_objPartSteelRef2)
            End If
        Catch ex As Exception

        End Try


        If m_objSteelsTotrim IsNot Nothing Then
            If m_objSteelsTotrim.Length > 0 Then
                For i As Integer = 0 To (m_objSteelsTotrim.Length - 1)
                    Try
                        Dim objST As Object
                        objST = m_objSteelsTotrim(i)
                        ResetPartColor(objST)

                    Catch ex As Exception

                    End Try

                Next
            End If
        End If
    End Sub
#End Region
#Region "private function"
    ''' <summary>
    ''' Shortens one end of a steel to a cut point, used by ApplyTrimOld. The point first moves
    ''' inward by the end's tolerance; for end 0 the steel is re-anchored there with the solid
    ''' starting dDist past it, for end 1 only the length changes. With the start at 0, a point at
    ''' 1000, EndToll 5 and dDist 50, the end 1 length is 1000 − 5 − 50 = 945.
    ''' </summary>
    Private Sub AdjustSteelLength(ByVal objSteelPart As Object, ByVal iEndToTrim As Integer, ByVal cStartSteel As ICAOCommon.ICVector4d, ByVal cEndSteel As ICAOCommon.ICVector4d, ByVal cIntPoint As ICAOCommon.ICVector4d, ByVal dDist As Double)
        Dim objSteel As Object
        objSteel = GetIShapeSteel(objSteelPart)
        If objSteel IsNot Nothing Then
            Dim cDir As New ICAOCommon.ICVector4d
            cDir.SetPositionFromPoints(cStartSteel.X, cEndSteel.X, cStartSteel.Y, cEndSteel.Y, cStartSteel.Z, cEndSteel.Z)
            cDir.Normalize()

            If iEndToTrim = 0 Then
                Dim dblToll As Double
                dblToll = Val(GetSetting("IronPROXT-Steels", "Dialog", "StartToll", CStr(0)))
                cIntPoint.MoveAlongVector(cDir, dblToll)
            Else
                Dim dblToll As Double
                dblToll = Val(GetSetting("IronPROXT-Steels", "Dialog", "EndToll", CStr(0)))
                cIntPoint.MoveAlongVector(cDir, -dblToll)
            End If


            If iEndToTrim = 0 Then

                Dim cPosAnchor As ICAOCommon.ICVector4d

                cPosAnchor = convertPointToParent(objSteelPart, cIntPoint)
                Dim dDistIP2EF As Double

                ' Measured from the tolerance-moved point to the steel's end, before the steel is
                ' moved.
                dDistIP2EF = Utils.CalcPointDistance(cIntPoint, cEndSteel)

                Dim objShapePos As Object
                objShapePos = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
                ' Z is +dDist here, so the solid starts dDist past the anchor, and the height
                ' below is reduced by the same dDist to keep the far end fixed.
                objShapePos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = dDist

                Utils.SetShapePosition(objSteelPart, cPosAnchor.X, cPosAnchor.Y, cPosAnchor.Z)
                Utils.SetShapeAnchorPosition(objSteelPart, 0, 0, 0)

                Dim objSP2USP As Object
                objSP2USP = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

                objSP2USP.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value = dDistIP2EF - dDist
            Else
                'controllo quanto è lungo lo steel

                Dim dSteelLen As Double
                ' The start stays where it is, so the length is start to cut point minus dDist.
                dSteelLen = Utils.CalcPointDistance(cStartSteel, cIntPoint)

                Dim objShapePos As Object
                objShapePos = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)

                dSteelLen -= dDist

                Dim objSP2USP As Object
                objSP2USP = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

                objSP2USP.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value = dSteelLen
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets the start-end (bottom) draft on each extrude from Utils.GetIShapeSteels: angle −dAngle,
    ''' the given orientation and face-extreme flag 1; calls with (0, 0) clear the taper. The loop
    ''' stops at the first Nothing entry and leaves the rest unchanged.
    ''' </summary>
    Private Sub setStartTaperReshape(ByVal objPart As Object, ByVal iOrientation As Integer, ByVal dAngle As Double)
        Dim objShape As Object = Nothing
        Dim objSteel As Object
        If objPart IsNot Nothing Then

            Dim arr As ArrayList

            arr = Utils.GetIShapeSteels(objPart)

            For i As Integer = 0 To arr.Count - 1
                objShape = arr.Item(i)
                If objShape Is Nothing Then
                    Exit Sub
                End If

                objSteel = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
                objSteel.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneBottom).Value = -dAngle
                objSteel.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientBottom).Value = iOrientation
                objSteel.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triFaceExtremeForBottomTaper).Value = 1
                objShape.update()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same as setStartTaperReshape for the end (top) draft; shapes are not updated inside this
    ''' loop.
    ''' </summary>
    Private Sub setEndTaperReshape(ByVal objPart As Object, ByVal iOrientation As Integer, ByVal dAngle As Double)
        Dim objShape As Object = Nothing
        Dim objSteel As Object
        If objPart IsNot Nothing Then
            Dim arr As ArrayList

            arr = Utils.GetIShapeSteels(objPart)

            For i As Integer = 0 To arr.Count - 1
                objShape = arr.Item(i)
                If objShape Is Nothing Then
                    Exit Sub
                End If

                objSteel = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
                objSteel.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneTop).Value = -dAngle
                objSteel.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientTop).Value = iOrientation
                objSteel.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triFaceExtremeForTopTaper).Value = 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the point is strictly nearer the steel's start, otherwise 1, so a tie goes to
    ''' 1. With start at 0 and end at 1000 along the axis, a point at 300 gives 0 and one at 500
    ''' gives 1.
    ''' </summary>
    Private Function GetEndToElaborate(ByVal ptIntersection As ICAOCommon.ICVector4d, ByVal ptStartSteel As ICAOCommon.ICVector4d, ByVal ptEndSteel As ICAOCommon.ICVector4d) As Integer
        Dim iEnd1 As Integer
        Dim dist1 As Double
        dist1 = Utils.CalcPointDistance(ptIntersection, ptStartSteel)
        Dim dist2 As Double
        dist2 = Utils.CalcPointDistance(ptIntersection, ptEndSteel)
        If dist1 < dist2 Then
            iEnd1 = 0
        Else
            iEnd1 = 1
        End If

        Return iEnd1
    End Function

    ''' <summary>
    ''' Sets the steel's length to the distance between its crossings with the two reference axes,
    ''' and moves it to their midpoint when both crossings lie in the same direction from the
    ''' steel's start. Returns True only after that move; False when either crossing is missing or
    ''' the test fails.
    ''' </summary>
    Private Function setSteelPosition(ByVal objShapeSteel As Object) As Boolean
        Dim bResult As Boolean = False

        Dim bdone As Boolean

        Dim cIntPoint1 As ICAOCommon.ICVector4d
        cIntPoint1 = CalcIntersection(m_cStartRef1, m_cEndRef1, m_cStartSteel, m_cEndSteel, bdone)


        If cIntPoint1 Is Nothing Then

            bResult = False

            ' Exit Function returns the function's unset value, which is False for a Boolean.
            Exit Function

        End If

        Dim cIntPoint2 As ICAOCommon.ICVector4d
        cIntPoint2 = CalcIntersection(m_cStartRef2, m_cEndRef2, m_cStartSteel, m_cEndSteel, bdone)

        If cIntPoint2 Is Nothing Then
            bResult = False

            Exit Function
        End If


        Dim cDirIP1toIP2 As New ICAOCommon.ICVector4d
        cDirIP1toIP2.SetPositionFromPoints(cIntPoint1.X, m_cStartSteel.X, cIntPoint1.Y, m_cStartSteel.Y, cIntPoint1.Z, m_cStartSteel.Z)
        cDirIP1toIP2.Normalize()

        Dim fromtoDir As New ICAOCommon.ICVector4d
        fromtoDir.SetPositionFromPoints(cIntPoint2.X, m_cStartSteel.X, cIntPoint2.Y, m_cStartSteel.Y, cIntPoint2.Z, m_cStartSteel.Z)
        fromtoDir.Normalize()

        Dim dDistFP1FP2 As Double

        dDistFP1FP2 = Utils.CalcPointDistance(cIntPoint1, cIntPoint2)
        Dim objSteel As Object

        objSteel = GetIShapeSteel(objShapeSteel)

        Dim objSP2USP As Object
        objSP2USP = objSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

        objSP2USP.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value = dDistFP1FP2

        ' pts_same means the unit vectors from each crossing to the steel's start point the same
        ' way, so both crossings lie on one side of the start.
        If cDirIP1toIP2.GetColinearStatus(fromtoDir) = ICAOCommon.ICVector4d.ICColinearStatus.pts_same Then

            Dim dX, dY, dZ As Double
            Dim dX1, dY1, dZ1 As Double

            Utils.GetShapeAnchorPosition(objShapeSteel, dX1, dY1, dZ1)
            Utils.SetShapeAnchorPosition(objShapeSteel, 0, 0, 0)
            Utils.getShapePosition(objShapeSteel, dX, dY, dZ)

            Utils.getShapePosition(objShapeSteel, dX + dX1, dY + dY1, dZ + dZ1)

            objShapeSteel.update()

            Dim cPosAnchor As ICAOCommon.ICVector4d
            cPosAnchor = New ICAOCommon.ICVector4d
            ' The midpoint of the two crossings is computed in global coordinates, then turned
            ' into the parent's frame for SetShapePosition.
            cPosAnchor.SetPosition((cIntPoint1.X + cIntPoint2.X) / 2, (cIntPoint1.Y + cIntPoint2.Y) / 2, (cIntPoint1.Z + cIntPoint2.Z) / 2)

            cPosAnchor = convertPointToParent(objShapeSteel, cPosAnchor)
            Utils.setShapePosition(objShapeSteel, cPosAnchor.X, cPosAnchor.Y, cPosAnchor.Z)

            bResult = True


        Else

        End If
        Return bResult


    End Function


    ''' <summary>
    ''' Turns a global point into the steel's parent frame. The parent's size box to parent
    ''' transform is collected, then each ancestor's until one with SystemID 0; their inverses are
    ''' applied from the outermost down to the parent.
    ''' </summary>
    Private Function convertPointToParent(ByVal objSteelPart As Object, ByVal cIntPoint As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        Dim cRes As New ICAOCommon.ICVector4d
        cRes.Copy(cIntPoint)

        Dim objSHape As New ICAOCommon.ICShape
        Dim mtx2 As ICAOCommon.ICMatrix4d
        Dim mtx1 As ICAOCommon.ICMatrix4d
        Dim objSceneUtil As ICAOCommon.SceneUtils

        objSceneUtil = New ICAOCommon.SceneUtils


        Dim objParent As Object


        Dim colMarticies As ArrayList = New ArrayList

        objParent = objSceneUtil.GetShapeParent(objSteelPart)


        objSHape.Shape = objParent
        mtx2 = objSHape.SizeboxToParentTransform
        colMarticies.Add(mtx2)

        Do
            ' SystemID 0 is where the walk stops; the matrix of that last shape is still added.
            If objParent.SystemID <> 0 Then
                objParent = objSceneUtil.GetShapeParent(objParent)
                objSHape.Shape = objParent
            End If

            mtx1 = objSHape.SizeboxToParentTransform
            colMarticies.Add(mtx1)


        Loop While objParent.SystemID <> 0

        objSceneUtil = Nothing

        objSHape = Nothing
        For i As Integer = (colMarticies.Count - 1) To 0 Step -1
            Dim mtx As ICAOCommon.ICMatrix4d
            mtx = colMarticies.Item(i)
            ' Invert changes the stored matrix, and inverses are applied outermost first to step
            ' the point down one level at a time.
            mtx.Invert()

            cRes = mtx.MultiplyByPoint(cRes)

        Next


        Return cRes

    End Function

    ''' <summary>
    ''' Intersects the steel's axis with the reference's axis taken as an infinite line. Both lines
    ''' are rotated so the cross product of their directions becomes local Z, the 2D crossing is
    ''' solved in XY, and the point is rotated back. bIsOnSegment is set True only when the point
    ''' lies strictly between the steel's ends in X and Y. Parallel lines or an exception give
    ''' Nothing.
    ''' </summary>
    Private Function CalcIntersection(ByVal cStartRef As ICAOCommon.ICVector4d, ByVal cEndRef As ICAOCommon.ICVector4d, ByVal cStartSteel As ICAOCommon.ICVector4d, ByVal cEndSteel As ICAOCommon.ICVector4d, ByRef bIsOnSegment As Boolean) As ICAOCommon.ICVector4d
        Dim cRes As ICAOCommon.ICVector4d

        Dim cDirRef, cDirSteel As New ICAOCommon.ICVector4d
        cDirRef.SetPositionFromPoints(cStartRef.X, cEndRef.X, cStartRef.Y, cEndRef.Y, cStartRef.Z, cEndRef.Z)
        cDirRef.Normalize()

        cDirSteel.SetPositionFromPoints(cStartSteel.X, cEndSteel.X, cStartSteel.Y, cEndSteel.Y, cStartSteel.Z, cEndSteel.Z)
        cDirSteel.Normalize()

        Dim cptapp, cptApp1 As New ICAOCommon.ICVector4d

        cptapp.SetPosition(0, 0, 0)
        cptApp1.SetPosition(0, 0, 1)

        Dim axApp As ICAOCommon.ICVector4d
        axApp = cDirRef.Cross(cDirSteel)
        axApp.Normalize()


        Dim axRotApp1 As New ICAOCommon.ICVector4d
        Dim dAngle As Double


        Dim cMtx As New ICAOCommon.ICMatrix4d
        ' The rotation carries origin and +Z to the reference start and the common normal; its
        ' inverse brings both lines into a frame where that normal is Z and only X and Y differ
        ' between them.
        cMtx.SetRotationFromPtAndVecToPtAndVec(cptapp, cptApp1, cStartRef, axApp)
        cMtx.GetVectorAxisAndAngle(axRotApp1, dAngle)

        cMtx.Invert()

        cStartRef = cMtx.MultiplyByPoint(cStartRef)
        cStartSteel = cMtx.MultiplyByPoint(cStartSteel)
        cEndRef = cMtx.MultiplyByPoint(cEndRef)
        cEndSteel = cMtx.MultiplyByPoint(cEndSteel)

        ' calculate the division factor for both the equations  
        Dim m1 As Double = (cEndRef.Y - cStartRef.Y) * (cEndSteel.X - cStartSteel.X) - (cEndRef.X - cStartRef.X) * (cEndSteel.Y - cStartSteel.Y)
        Dim m2 As Double = (cEndRef.X - cStartRef.X) * (cStartSteel.Y - cStartRef.Y) - (cEndRef.Y - cStartRef.Y) * (cStartSteel.X - cStartRef.X)
        Dim m3 As Double = (cEndSteel.X - cStartSteel.X) * (cStartSteel.Y - cStartRef.Y) - (cEndSteel.Y - cStartSteel.Y) * (cStartSteel.X - cStartRef.X)

        If 0 = m1 Then
            If 0 = m2 AndAlso 0 = m3 Then

                cRes = Nothing

            Else
                ' Lines don't cross
                cRes = Nothing

            End If
        Else

            '       Lines cross: calculate the point of intersection
            Try
                Dim rua As Double = m2 / m1

                Dim rub As Double = m3 / m1

                Dim cPtInters As New ICAOCommon.ICVector4d

                cPtInters.X = cStartSteel.X + rua * (cEndSteel.X - cStartSteel.X)
                cPtInters.Y = cStartSteel.Y + rua * (cEndSteel.Y - cStartSteel.Y)
                ' Z is taken from the steel's start; the lines share that height only if they lie
                ' in one plane.
                cPtInters.Z = cStartSteel.Z
                bIsOnSegment = False

                ' ArePointsEqual compares X and Y exactly, so a crossing exactly at a steel end
                ' leaves the flag False.
                If Not ArePointsEqual(cPtInters, cStartSteel) And Not ArePointsEqual(cPtInters, cEndSteel) Then

                    If cStartSteel.X <= cEndSteel.X Then

                        If cPtInters.X >= cStartSteel.X And cPtInters.X <= cEndSteel.X Then

                            If cStartSteel.Y <= cEndSteel.Y Then
                                If cPtInters.Y >= cStartSteel.Y And cPtInters.Y <= cEndSteel.Y Then
                                    bIsOnSegment = True
                                End If
                            Else
                                If cPtInters.Y >= cEndSteel.Y And cPtInters.Y <= cStartSteel.Y Then
                                    bIsOnSegment = True

                                End If

                            End If
                        End If
                    Else

                        If cPtInters.X >= cEndSteel.X And cPtInters.X <= cStartSteel.X Then

                            If cStartSteel.Y <= cEndSteel.Y Then
                                If cPtInters.Y >= cStartSteel.Y And cPtInters.Y <= cEndSteel.Y Then
                                    bIsOnSegment = True
                                End If
                            Else
                                If cPtInters.Y >= cEndSteel.Y And cPtInters.Y <= cStartSteel.Y Then
                                    bIsOnSegment = True

                                End If

                            End If
                        End If

                    End If
                End If

                ' Inverting again restores the forward rotation, taking the point back to global
                ' coordinates.
                cMtx.Invert()

                cPtInters = cMtx.MultiplyByPoint(cPtInters)

                cRes = cPtInters

            Catch ex As Exception
                cRes = Nothing


            End Try


        End If
        CalcIntersection = cRes

    End Function

    ''' <summary>
    ''' The steel's axis runs along local Z at X = Y = 0: it starts at the extrude's Z position
    ''' (third output, here dy1) and ends one size box length further. Both points are mapped
    ''' through the shape's global matrix, and the ByRef vectors are replaced by the results.
    ''' </summary>
    Private Sub GetFinalPoints(ByVal objShapeSteel As Object, ByRef cVecStart As ICAOCommon.ICVector4d, ByRef cVecEnd As ICAOCommon.ICVector4d)

        Dim dz As Double
        Dim dy As Double
        Dim dy1 As Double
        Dim objISHape As Object
        objISHape = GetIShapeSteel(objShapeSteel)
        Utils.getShapePosition(objISHape, dz, dy, dy1)
        Dim mtx As ICAOCommon.ICMatrix4d
        mtx = Utils.getGlobalMtrxOfShape(objShapeSteel)
        cVecStart.SetPosition(0, 0, dy1)
        cVecEnd.SetPosition(0, 0, (dy1 + Utils.getSizeboxLenghtOfComponent(objShapeSteel)))
        cVecStart = mtx.MultiplyByPoint(cVecStart)
        cVecEnd = mtx.MultiplyByPoint(cVecEnd)

    End Sub
    ''' <summary>
    ''' Same as GetFinalPoints with the line moved 10 along local X, giving a line parallel to the
    ''' axis that ApplyTrimOld uses to find a cross direction.
    ''' </summary>
    Private Sub GetAxXPoints(ByVal objShapeSteel As Object, ByRef cVecStart As ICAOCommon.ICVector4d, ByRef cVecEnd As ICAOCommon.ICVector4d)

        Dim dz As Double
        Dim dy As Double
        Dim dy1 As Double
        Dim objISHape As Object
        objISHape = GetIShapeSteel(objShapeSteel)
        Utils.getShapePosition(objISHape, dz, dy, dy1)
        Dim mtx As ICAOCommon.ICMatrix4d
        mtx = Utils.getGlobalMtrxOfShape(objShapeSteel)
        cVecStart.SetPosition(10, 0, dy1)
        cVecEnd.SetPosition(10, 0, (dy1 + Utils.getSizeboxLenghtOfComponent(objShapeSteel)))
        cVecStart = mtx.MultiplyByPoint(cVecStart)
        cVecEnd = mtx.MultiplyByPoint(cVecEnd)


    End Sub
    ''' <summary>
    ''' Same as GetFinalPoints with the line moved 10 along local Y.
    ''' </summary>
    Private Sub GetAxYPoints(ByVal objShapeSteel As Object, ByRef cVecStart As ICAOCommon.ICVector4d, ByRef cVecEnd As ICAOCommon.ICVector4d)

        Dim dz As Double
        Dim dy As Double
        Dim dy1 As Double
        Dim objISHape As Object
        objISHape = GetIShapeSteel(objShapeSteel)
        Utils.getShapePosition(objISHape, dz, dy, dy1)
        Dim mtx As ICAOCommon.ICMatrix4d
        mtx = Utils.getGlobalMtrxOfShape(objShapeSteel)
        cVecStart.SetPosition(0, 10, dy1)
        cVecEnd.SetPosition(0, 10, (dy1 + Utils.getSizeboxLenghtOfComponent(objShapeSteel)))
        cVecStart = mtx.MultiplyByPoint(cVecStart)
        cVecEnd = mtx.MultiplyByPoint(cVecEnd)

    End Sub
    ''' <summary>
    ''' Returns the first unsuppressed extrude in the history whose size box height is over 1.0. If
    ''' none qualifies, the last shape scanned is returned, and Nothing only when the history is
    ''' empty.
    ''' </summary>
    Private Function GetIShapeSteel(ByVal objShapeSteel As Object) As Object
        Dim objRes As Object = Nothing

        Dim nShapes As Integer
        nShapes = objShapeSteel.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count

        For i As Integer = 1 To nShapes
            objRes = objShapeSteel.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)

            If objRes.suppressed = False And objRes.type = IronCADCOMInterop.EyeShapeTypes.triExtrudeShape Then

                Dim objShape As Object

                objShape = objRes.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

                Dim dLenght As Double

                dLenght = objShape.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value

                If dLenght > 1.0 Then
                    Exit For
                End If
            End If
        Next

        Return objRes
    End Function
    ''' <summary>
    ''' Outputs are in the order length, width, height, whatever names callers give them.
    ''' </summary>
    Private Sub GetSizeBox(ByVal objISHape As Object, ByRef dl As Double, ByRef dW As Double, ByRef dH As Double)
        Dim objSizeBox As Object

        objSizeBox = objISHape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

        dl = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triLength).Value
        dW = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triWidth).Value
        dH = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value
    End Sub

    ''' <summary>
    ''' Applies a colour and saves the current one as text in name slot 5 of the part's first
    ''' variable component, unless the current colour already equals the new one. A red part (255)
    ''' highlighted green saves "255"; a second call with green leaves that saved value in place for
    ''' ResetPartColor.
    ''' </summary>
    Private Sub SetPartColor(ByVal objPart As Object, ByVal iColor As Integer)
        Dim objSurfaceFinish As Object
        objSurfaceFinish = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triShapeFinish).item(1)
        Dim surfaceFinishEx As Object
        surfaceFinishEx = objSurfaceFinish.SurfaceFinish
        Dim objVariable As Object
        objVariable = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)

        If iColor <> (surfaceFinishEx.SurfaceColor) Then
            objVariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 5).Value = surfaceFinishEx.SurfaceColor.ToString()
        End If

        'Imposto il colore di selezione
        surfaceFinishEx.SurfaceColor = iColor


        objPart.update()
        objPart.page.update()

    End Sub
    ''' <summary>
    ''' Restores the colour saved by SetPartColor, clears the slot, and applies the colour to every
    ''' linked shape too. An empty or non-numeric slot leaves the colour unchanged; any saved
    ''' number, 0 (black) included, is restored. All errors are ignored.
    ''' </summary>
    Private Sub ResetPartColor(ByVal objPart As Object)
        Try


            Dim objSurfaceFinish As Object
            objSurfaceFinish = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triShapeFinish).item(1)
            Dim surfaceFinishEx As Object
            surfaceFinishEx = objSurfaceFinish.SurfaceFinish
            Dim objVariable As Object
            objVariable = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)
            Dim strColor As String = CStr(objVariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 5).Value)
            Dim iColor As Integer
            ' Val reads the saved text and CInt turns it into the colour number; text that is not
            ' numeric is not applied below.
            iColor = CInt(Val(strColor))

            objVariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 5).Value = ""

            If IsNumeric(strColor) Then
                'Imposto il colore di selezione
                surfaceFinishEx.SurfaceColor = iColor
            End If

            Dim objExtrude As Object = objPart.Links

            If objExtrude IsNot Nothing Then
                For i As Integer = 1 To objExtrude.Count

                    Dim obj As Object
                    obj = objExtrude.Item(i)
                    objSurfaceFinish = obj.Components(IronCADCOMInterop.EyeShapeComponentTypes.triShapeFinish).item(1)
                    surfaceFinishEx = objSurfaceFinish.SurfaceFinish
                    If IsNumeric(strColor) Then
                        'Imposto il colore di selezione
                        surfaceFinishEx.SurfaceColor = iColor
                    End If
                    obj.update()
                Next
            End If


            objPart.update()
            objPart.page.update()

        Catch ex As Exception

        End Try

    End Sub
    Private Sub setDrillPosition(ByVal objPartToDrill As Object, ByVal objDrillingShape As Object, ByRef objPos As ICAOCommon.ICPosition)
        Dim cAxis1, cAxis2, cDirOnStelo As ICAOCommon.ICVector4d
        cAxis1 = Nothing
        cAxis2 = Nothing
        Dim dAngle1, dAngle2 As Double
        Dim dPx, dPY, dPz As Double
        Dim mtxcur, mtxAnchorObj, mtxImportedShape As ICAOCommon.ICMatrix4d

        ' The part's global position matrix gives its rotation axis and angle and its global
        ' origin.
        mtxcur = Utils.getGlobalMtrxOfShapePos(objPartToDrill)
        Dim dtxCurr, dtyCurr, dtzCurr As Double
        mtxcur.GetVectorAxisAndAngle(cAxis1, dAngle1)
        mtxcur.GetTranslation(dtxCurr, dtyCurr, dtzCurr)

        Dim dtxAn, dtyAn, dtzAn As Double

        ' The anchor matrix gives the anchor's rotation and translation inside the part.
        mtxAnchorObj = Utils.GetAnchorMtrx(objPartToDrill)
        mtxAnchorObj.GetVectorAxisAndAngle(cAxis2, dAngle2)

        mtxAnchorObj.GetTranslation(dtxAn, dtyAn, dtzAn)

        mtxImportedShape = Utils.getGlobalMtrxOfShapePos(objDrillingShape)
        mtxImportedShape.GetTranslation(dPx, dPY, dPz)

        ' The drilling shape's matrix has the part's rotation taken off by rotating about the
        ' part's axis by minus its angle, and is then multiplied by the anchor matrix.
        mtxImportedShape.SetRotationAboutArbitraryAxis(cAxis1, -dAngle1, True)

        mtxImportedShape.MultiplySelfByMatrix(Utils.GetAnchorMtrx(objPartToDrill))

        Dim cRotX, cRotY, cRotZ, dRotA As Double


        mtxImportedShape.GetAxisAndAngle(cRotX, cRotY, cRotZ, dRotA)
        objPos.RotX = cRotX
        objPos.RotY = cRotY
        objPos.RotZ = cRotZ

        objPos.RotAngle = dRotA

        cDirOnStelo = New ICAOCommon.ICVector4d
        ' The offset from the part's global origin to the drilling shape's origin is rotated into
        ' the part's frame, turned by the anchor rotation, and shifted by the anchor translation
        ' to give the local position.
        cDirOnStelo.SetPosition(dPx - dtxCurr, dPY - dtyCurr, dPz - dtzCurr)
        cDirOnStelo.RotateAboutArbitraryAxis(cAxis1, (-dAngle1))
        cDirOnStelo.RotateAboutArbitraryAxis(cAxis2, dAngle2)

        cDirOnStelo.GetPosition(dPx, dPY, dPz)

        objPos.PosX = dPx + dtxAn
        objPos.PosY = dPY + dtyAn
        objPos.PosZ = dPz + dtzAn

    End Sub

    ''' <summary>
    ''' Ray-tests from a point along a direction and returns the shortest distance to a hit on
    ''' element iIDref, in the input's unit. Returns 999999999999999 when no hit on that element is
    ''' read, and 0 when the ray test throws.
    ''' </summary>
    Private Function GetDistanceFromRefSteel(ByVal cICStartPoint As ICAOCommon.ICVector4d, ByVal cVecNormal As ICAOCommon.ICVector4d, ByVal iIDref As Integer) As Double
        Dim objRayTestContext As interop.ICApiIronCAD.ZRayTestContext
        objRayTestContext = New interop.ICApiIronCAD.ZRayTestContext
        Dim objRayTestResult As interop.ICApiIronCAD.IZRayTestResult
        objRayTestResult = Nothing

        Dim objSceneDoc As interop.ICApiIronCAD.IZSceneDoc
        Dim objSceneDocUtility As interop.ICApiIronCAD.IZSceneDocUtility

        Dim nCount As Long

        Dim adPosition(2) As Double
        Dim cMathUtility As interop.ICApiIronCAD.IZMathUtility

        cMathUtility = m_cIZBase

        Dim cMathVector As interop.ICApiIronCAD.IZMathVector
        Dim cMathPoint As interop.ICApiIronCAD.IZMathPoint

        ' adPosition is all zeros here; it only gives the point and vector their size before the
        ' components are set.
        cMathPoint = cMathUtility.CreateMathPoint(adPosition)

        cMathVector = cMathUtility.CreateMathVector(adPosition)


        cMathPoint.X = cICStartPoint.X / 1000
        cMathPoint.Y = cICStartPoint.Y / 1000
        cMathPoint.Z = cICStartPoint.Z / 1000
        Dim pX As Double
        Dim pY As Double
        Dim pZ As Double

        pX = cICStartPoint.X
        pY = cICStartPoint.Y
        pZ = cICStartPoint.Z
        cMathVector.X = cVecNormal.X
        cMathVector.Y = cVecNormal.Y
        cMathVector.Z = cVecNormal.Z

        objSceneDoc = m_cIZBase.ActiveDoc
        objSceneDocUtility = objSceneDoc

        ' Results are left unsorted, so the loop searches for the minimum itself.
        objRayTestContext.SortResults = False

        objRayTestContext.MaxHitNumber = 100
        objRayTestContext.RayDirection = cMathVector
        objRayTestContext.RayPoint = cMathPoint
        objRayTestContext.RayRadius = 0.000001

        objRayTestContext.RayTestRequestTypes = 2 + 4 + 16




        Dim dDist As Double
        dDist = 999999999999999.0
        Try
            Dim arrRaytestResult As interop.ICApiIronCAD.IZArray
            arrRaytestResult = objSceneDocUtility.RayTest(objRayTestContext)
            If Not arrRaytestResult Is Nothing Then
                arrRaytestResult.Count(nCount)

                Debug.Print("*******")
                ' Results are read from index 1 up to nCount − 1; the result at index 0 is not
                ' examined.
                For i As Integer = 1 To (nCount - 1)
                    arrRaytestResult.Get(i, objRayTestResult)
                    Dim cICStartPnt As New ICAOCommon.ICVector4d
                    Dim IZSceneElement As interop.ICApiIronCAD.IZSceneElement = objRayTestResult.HitElement
                    Dim mZMAth As interop.ICApiIronCAD.IZMathMatrix = IZSceneElement.GetTransformToGlobal
                    Dim cMathP As interop.ICApiIronCAD.IZMathPoint = cMathUtility.CreateMathPoint(adPosition)
                    cMathP.X = objRayTestResult.HitPoint.X
                    cMathP.Y = objRayTestResult.HitPoint.Y
                    cMathP.Z = objRayTestResult.HitPoint.Z

                    cMathP.transformBy(mZMAth)
                    ' Hit points are mapped to global and multiplied by 1000 to match the input
                    ' point's unit.
                    cICStartPnt.SetPosition(cMathP.X * 1000, cMathP.Y * 1000, cMathP.Z * 1000)

                    Dim dDistAPP As Double
                    dDistAPP = Math.Sqrt(Math.Pow((pX - cICStartPnt.X), 2.0) + Math.Pow((pY - cICStartPnt.Y), 2.0) + Math.Pow((pZ - cICStartPnt.Z), 2.0))

                    Dim cdir As New ICAOCommon.ICVector4d

                    cdir.X = (pX - cICStartPnt.X) / dDistAPP
                    cdir.Y = (pY - cICStartPnt.Y) / dDistAPP
                    cdir.Z = (pZ - cICStartPnt.Z) / dDistAPP
                    Debug.Print("Element : " & objRayTestResult.HitElement.Name & "  Type : " & objRayTestResult.Type & " Dist: " & dDistAPP & " Direction " & cdir.X & "," & cdir.Y & "," & cdir.Z & "   Position :" & cICStartPnt.X & " ; " & cICStartPnt.Y & " ; " & cICStartPnt.Z)
                    If objRayTestResult.HitElement.Id = iIDref Then
                        Debug.Print("  Position :" & cICStartPnt.X & " ; " & cICStartPnt.Y & " ; " & cICStartPnt.Z)

                        If dDistAPP < dDist Then
                            dDist = dDistAPP

                        End If

                    End If

                Next i
                Debug.Print("*******")
            End If

            GetDistanceFromRefSteel = dDist
        Catch ex As Exception
            GetDistanceFromRefSteel = 0
        End Try


    End Function

    ''' <summary>
    ''' Reads the shape's current position and rotation, clears the expressions on all seven
    ''' position variables, then writes the values back, so the shape stays in place without being
    ''' driven by expressions.
    ''' </summary>
    Private Sub ClearPositionExpression(ByVal shape As Object)
        Dim tX As Double
        Dim tY As Double
        Dim tZ As Double
        Utils.getShapePosition(shape, tX, tY, tZ)
        Dim cX As Double
        Dim cY As Double
        Dim cZ As Double
        Dim cAngle As Double
        Utils.GetShapeRotation(shape, cX, cY, cZ, cAngle)

        Dim objshapevariablePosition As Object
        objshapevariablePosition = shape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
        objshapevariablePosition.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).expression = ""
        objshapevariablePosition.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).expression = ""
        objshapevariablePosition.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).expression = ""
        objshapevariablePosition.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Expression = ""
        objshapevariablePosition.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Expression = ""
        objshapevariablePosition.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Expression = ""
        objshapevariablePosition.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Expression = ""
        Utils.setShapePosition(shape, tX, tY, tZ)
        Utils.SetShapeRotation(shape, cX, cY, cZ, cAngle)
    End Sub
    ''' <summary>
    ''' Rotates into a frame where the cross product of the two line directions is Z, maps cAX and
    ''' the second line's start into it, and returns 0 when the angle from that start to cAX is
    ''' positive, otherwise 1. cAX is ByVal, so the caller's variable is not reassigned.
    ''' </summary>
    Private Function GetAXDirection(ByVal cStart1 As ICAOCommon.ICVector4d, ByVal cEnd1 As ICAOCommon.ICVector4d, ByVal cStart2 As ICAOCommon.ICVector4d, ByVal cEnd2 As ICAOCommon.ICVector4d, ByVal cAX As ICAOCommon.ICVector4d) As Integer
        Dim cdirs1, cdirs2 As New ICAOCommon.ICVector4d
        cdirs1.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        cdirs1.Normalize()
        cdirs2.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        cdirs2.Normalize()

        Dim cptapp, cptApp1 As New ICAOCommon.ICVector4d

        cptapp.SetPosition(0, 0, 0)
        cptApp1.SetPosition(0, 0, 1)

        Dim axApp As ICAOCommon.ICVector4d
        axApp = cdirs1.Cross(cdirs2)
        axApp.Normalize()


        Dim axRotApp1 As New ICAOCommon.ICVector4d
        Dim dAngle As Double


        Dim cMtx As New ICAOCommon.ICMatrix4d
        cMtx.SetRotationFromPtAndVecToPtAndVec(cptapp, cptApp1, cptapp, axApp)
        cMtx.GetVectorAxisAndAngle(axRotApp1, dAngle)

        Dim cptApp2 As New ICAOCommon.ICVector4d

        cptApp2.SetPosition(cStart2.X, cStart2.Y, cStart2.Z)
        cMtx.Invert()

        cAX = cMtx.MultiplyByPoint(cAX)
        cptApp2 = cMtx.MultiplyByPoint(cptApp2)
        'ricerco la direzione del raggio
        Dim cd As New ICAOCommon.ICVector4d
        Dim fAngle As Double
        fAngle = CalcAngleBetweenTwoPoints(cptApp2.X, cptApp2.Y, cAX.X, cAX.Y)
        If fAngle > 0 Then
            GetAXDirection = 0
        Else
            GetAXDirection = 1
        End If
    End Function
    ''' <summary>
    ''' Returns the angle of the vector (X, Y) from +X, like Math.Atan2(Y, X): (1, 1) gives π/4,
    ''' (−1, 1) gives 3π/4, (1, −1) gives −π/4. A zero Y is replaced by 1e-13, so (−1, 0) gives π;
    ''' the result is a Single.
    ''' </summary>
    Private Function Atn2(ByVal X As Double, ByVal Y As Double) As Single
        If (Y = 0) Then Y = 0.0000000000001
        Atn2 = (Math.Atan(Math.Abs(X) / Math.Abs(Y)) * Math.Sign(X) - Math.PI / 2) * Math.Sign(-Y)
    End Function
    Private Function CalcAngleBetweenTwoPoints(ByVal dx1 As Double, ByVal dy1 As Double, ByVal dx2 As Double, ByVal dy2 As Double) As Double
        Dim angle As Double
        ' The angle is for the vector from the first point to the second, converted to degrees:
        ' from (0,0) to (0,1) it is 90.
        angle = Atn2(dx2 - dx1, dy2 - dy1)
        angle = angle * (180 / Math.PI)
        CalcAngleBetweenTwoPoints = angle
    End Function

    ''' <summary>
    ''' Compares X and Y exactly and ignores Z, matching the 2D frame CalcIntersection works in.
    ''' </summary>
    Private Function ArePointsEqual(ByVal cPt1 As ICAOCommon.ICVector4d, ByVal cPt2 As ICAOCommon.ICVector4d) As Boolean
        Dim bResult As Boolean = False

        If cPt1.X = cPt2.X And cPt1.Y = cPt2.Y Then
            bResult = True
        Else

        End If

        Return bResult
    End Function

#Region " OLD TRIM PROCOEDURE "

    ''' <summary>
    ''' Applies the older trim to one steel against the first reference and then, when present, the
    ''' second.
    ''' </summary>
    Private Sub TrimSteelPartOld(ByVal objSteelToTrim As Object)
        ApplyTrimOld(objSteelToTrim, m_objPartSteelRef1, m_cStartRef1, m_cEndRef1, m_cDirRef1)
        If m_objPartSteelRef2 IsNot Nothing Then
            ApplyTrimOld(objSteelToTrim, m_objPartSteelRef2, m_cStartRef2, m_cEndRef2, m_cDirRef2)
        End If
    End Sub
    ''' <summary>
    ''' Older trim of one steel against one reference by size-box geometry. It finds the axis
    ''' crossing, picks the nearer end, and for a perpendicular reference shortens that end by half
    ''' a reference size; for an oblique one it shortens by a sin/tan offset and tapers the end.
    ''' With no crossing it clears tapers and wind-steel end cuts. Returns the trimmed end index, or
    ''' −1 when there is no crossing.
    ''' </summary>
    Private Function ApplyTrimOld(ByVal objSteelToTrim As Object, ByVal objRefSteel As Object, ByVal ptStartRef As ICAOCommon.ICVector4d, ByVal ptEndRef As ICAOCommon.ICVector4d, ByVal vecDirRef As ICAOCommon.ICVector4d) As Integer
        Dim cXStartSteel As New ICAOCommon.ICVector4d
        Dim cXEndSteel As New ICAOCommon.ICVector4d
        Dim cYStartSteel As New ICAOCommon.ICVector4d
        Dim cYEndSteel As New ICAOCommon.ICVector4d

        Dim iEndToTrim As Integer = -1


        'Pulisco eventuali espressioni sulla posizione degli Steel da trimmare
        ClearPositionExpression(objSteelToTrim)

        'Calcolo le coordinate dell'acciaio da trimmare
        GetFinalPoints(objSteelToTrim, m_cStartSteel, m_cEndSteel)
        m_cDirSteel.SetPositionFromPoints(m_cStartSteel.X, m_cEndSteel.X, m_cStartSteel.Y, m_cEndSteel.Y, m_cStartSteel.Z, m_cEndSteel.Z)
        m_cDirSteel.Normalize()

        GetAxXPoints(objSteelToTrim, cXStartSteel, cXEndSteel)

        GetAxYPoints(objSteelToTrim, cYStartSteel, cYEndSteel)
        Dim bIsIPROWindSteel As Boolean ' criterio Costola alta


        bIsIPROWindSteel = Utils.isIPROWindSteel(objSteelToTrim)


        Dim bDone As Boolean

        Dim cIntPoint As ICAOCommon.ICVector4d
        cIntPoint = CalcIntersection(ptStartRef, ptEndRef, m_cStartSteel, m_cEndSteel, bDone)

        If cIntPoint IsNot Nothing Then

            Dim cIntPointX As ICAOCommon.ICVector4d
            cIntPointX = CalcIntersection(ptStartRef, ptEndRef, cXStartSteel, cXEndSteel, bDone)

            Dim cIntPointY As ICAOCommon.ICVector4d
            cIntPointY = CalcIntersection(ptStartRef, ptEndRef, cYStartSteel, cYEndSteel, bDone)


            Dim iEnd1 As Integer
            ' The end nearer the crossing is the one trimmed.
            iEnd1 = GetEndToElaborate(cIntPoint, m_cStartSteel, m_cEndSteel)
            iEndToTrim = iEnd1


            Dim dAngle1 As Double

            dAngle1 = vecDirRef.AngleBetween(m_cDirSteel)

            ' A reference parallel to the steel (0 or 180 degrees) leaves the steel unchanged.
            If dAngle1 <> 0 And dAngle1 <> 180 Then

                Dim dAngle2 As Double
                ' dAngle2 is the deviation from perpendicular: 60 degrees gives 30, and 90 gives
                ' 0.
                dAngle2 = (180 - dAngle1 - 90)

                Dim objShapeRef, objShapeSteel As Object
                objShapeRef = GetIShapeSteel(objRefSteel)
                objShapeSteel = GetIShapeSteel(objSteelToTrim)
                Dim dHeightRef, dWidthRef, dLenghtRef As Double
                Dim dHeightSteel, dWidthSteel, dLenghtSteel As Double

                ' GetSizeBox fills length, width, height, so each "Height" variable here receives
                ' the size box length and each "Lenght" its height.
                GetSizeBox(objShapeRef, dHeightRef, dWidthRef, dLenghtRef)
                GetSizeBox(objShapeSteel, dHeightSteel, dWidthSteel, dLenghtSteel)

                'Calcolo la direzione ortogonale all'asse neutro del trave
                Dim cDirOrto As New ICAOCommon.ICVector4d
                cDirOrto.SetPositionFromPoints(cIntPoint.X, cIntPointX.X, cIntPoint.Y, cIntPointX.Y, cIntPoint.Z, cIntPointX.Z)
                cDirOrto.Normalize()

                Dim dAngleSn As Double

                ' dAngleSn below 45 or above 135 selects the reference's first size value (the
                ' length output) as the offset, otherwise its width.
                dAngleSn = vecDirRef.AngleBetween(cDirOrto)

                ' For dAngle1 strictly between 0 and 180 this holds only when dAngle2 is 0, so
                ' only an exactly perpendicular reference takes this branch.
                If Math.IEEERemainder(dAngle2, 90) = 0 Then

                    If iEnd1 = 0 Then
                        setStartTaperReshape(objSteelToTrim, 0, 0)
                    Else
                        setEndTaperReshape(objSteelToTrim, 0, 0)
                    End If

                    Dim bres As Boolean = False
                    If bIsIPROWindSteel Then
                        ' For wind steels a True result zeroes the offset and records the
                        ' reference in the end's slot of m_objRefTrimSteel.
                        bres = EvaluateCutTypeOnSteelWing(objRefSteel, iEnd1, m_cStartSteel, m_cEndSteel, cIntPoint, dHeightRef / 2)
                        If bres Then
                            'Mettere Flag per popolare a nuovo taglio
                            dHeightRef = 0
                            dWidthRef = 0
                            m_objRefTrimSteel(iEnd1) = objRefSteel
                        End If
                    End If

                    ' When the reference's origin is not in its middle, the crossing is compared
                    ' with the crossing of the reference's X-offset line, measured from the kept
                    ' end.
                    If Not Utils.isOriginInTheMiddle(objRefSteel) Then
                        Dim cRefXStart As New ICAOCommon.ICVector4d
                        Dim cRefXEnd As New ICAOCommon.ICVector4d
                        GetAxXPoints(objRefSteel, cRefXStart, cRefXEnd)
                        Dim cIntPointRefX As ICAOCommon.ICVector4d
                        cIntPointRefX = CalcIntersection(m_cStartSteel, m_cEndSteel, cRefXStart, cRefXEnd, bDone)

                        Dim dDistInt, dDistRefX As Double
                        If iEnd1 = 0 Then
                            dDistInt = Utils.CalcPointDistance(m_cEndSteel, cIntPoint)
                            dDistRefX = Utils.CalcPointDistance(m_cEndSteel, cIntPointRefX)
                        Else
                            dDistInt = Utils.CalcPointDistance(m_cStartSteel, cIntPoint)
                            dDistRefX = Utils.CalcPointDistance(m_cStartSteel, cIntPointRefX)
                        End If

                        ' The offset doubles when the axis crossing is at least as far as the
                        ' offset-line crossing, and becomes 0 when it is more than 1 unit nearer:
                        ' a size of 200 becomes 400 (offset 200) or 0.
                        If dDistInt >= dDistRefX Then
                            dHeightRef *= 2
                            dWidthRef *= 2
                        ElseIf Not (dDistRefX - dDistInt < 1.0) Then
                            dHeightRef = 0
                            dWidthRef = 0
                        End If
                    End If

                    If dAngleSn < 45 Or dAngleSn > 135 Then
                        AdjustSteelLength(objSteelToTrim, iEnd1, m_cStartSteel, m_cEndSteel, cIntPoint, dHeightRef / 2)
                    Else
                        AdjustSteelLength(objSteelToTrim, iEnd1, m_cStartSteel, m_cEndSteel, cIntPoint, dWidthRef / 2)
                    End If

                    UpdateSteelInformations(objSteelToTrim)

                    objSteelToTrim.page.update()

                Else

                    Dim dDist As Double = 0

                    If dAngleSn < 45 Or dAngleSn > 135 Then

                        Dim dDistBase As Double
                        ' Half the reference size over sin(dAngle1): size 200 at 60 degrees gives
                        ' 100/0.866 ≈ 115.5. dAddTan is half the steel size times tan|dAngle2|:
                        ' steel 100 at 30 degrees gives ≈ 28.9, so dDist ≈ 86.6.
                        dDistBase = dHeightRef / 2 / Math.Sin(dAngle1 * (Math.PI / 180))

                        Dim dAddTan As Double
                        dAddTan = dHeightSteel * Math.Tan(Math.Abs(dAngle2) * (Math.PI / 180))
                        dAddTan = dAddTan / 2

                        dDist = dDistBase - dAddTan

                        If Not Utils.isOriginInTheMiddle(objRefSteel) Then
                            Dim cRefXStart As New ICAOCommon.ICVector4d
                            Dim cRefXEnd As New ICAOCommon.ICVector4d
                            GetAxXPoints(objRefSteel, cRefXStart, cRefXEnd)
                            Dim cIntPointRefX As ICAOCommon.ICVector4d
                            cIntPointRefX = CalcIntersection(m_cStartSteel, m_cEndSteel, cRefXStart, cRefXEnd, bDone)

                            Dim dDistInt, dDistRefX, dDistIntX As Double
                            If iEnd1 = 0 Then
                                dDistInt = Utils.CalcPointDistance(m_cEndSteel, cIntPoint)
                                dDistRefX = Utils.CalcPointDistance(m_cEndSteel, cIntPointRefX)
                                dDistIntX = Utils.CalcPointDistance(m_cEndSteel, cIntPointX)
                            Else
                                dDistInt = Utils.CalcPointDistance(m_cStartSteel, cIntPoint)
                                dDistRefX = Utils.CalcPointDistance(m_cStartSteel, cIntPointRefX)
                                dDistIntX = Utils.CalcPointDistance(m_cStartSteel, cIntPointX)
                            End If

                            If dDistInt >= dDistRefX Then
                                If Not Utils.isOriginInTheMiddle(objSteelToTrim) Then
                                    If dDistInt < dDistIntX Then
                                        Dim dSinPart As Double
                                        dSinPart = Math.Abs(dHeightRef * Math.Sin(dAngle2 * Math.PI / 180))
                                        dDist = (dHeightRef - dSinPart) / Math.Cos(dAngle2 * Math.PI / 180)
                                    Else
                                        dDist = dHeightRef / Math.Cos(dAngle2 * Math.PI / 180)
                                    End If
                                Else
                                    dDist = dHeightRef / Math.Cos(dAngle2 * Math.PI / 180) - dAddTan
                                End If
                            Else
                                If Not Utils.isOriginInTheMiddle(objSteelToTrim) Then
                                    If dDistInt < dDistIntX Then
                                        dDist = -dAddTan * 2
                                    Else
                                        dDist = 0
                                    End If
                                Else
                                    dDist = -dAddTan
                                End If
                            End If
                        End If

                        'Ricalcolo l'angolo
                        If Math.Round(dAngle1, 3) > 90.0 Then
                            If iEnd1 = 0 Then
                                If vecDirRef.GetColinearStatus(cDirOrto) = ICAOCommon.ICVector4d.ICColinearStatus.pts_parallel Then
                                    dAngleSn += 180
                                End If
                            Else
                                If vecDirRef.GetColinearStatus(cDirOrto) = ICAOCommon.ICVector4d.ICColinearStatus.pts_same Then
                                    dAngleSn += 180
                                End If
                            End If
                        Else
                            If iEnd1 = 0 Then
                                If vecDirRef.GetColinearStatus(cDirOrto) = ICAOCommon.ICVector4d.ICColinearStatus.pts_same Then
                                    dAngleSn += 180
                                End If
                            Else
                                If vecDirRef.GetColinearStatus(cDirOrto) = ICAOCommon.ICVector4d.ICColinearStatus.pts_parallel Then
                                    dAngleSn += 180
                                End If
                            End If
                        End If

                        Dim bres As Boolean = False
                        If bIsIPROWindSteel Then
                            bres = EvaluateCutTypeOnSteelWing(objRefSteel, iEnd1, m_cStartSteel, m_cEndSteel, cIntPoint, dDistBase)
                            If bres Then
                                'Mettere Flag per popolare a nuovo taglio
                                dDist = 0
                                m_objRefTrimSteel(iEnd1) = objRefSteel
                            End If
                        End If

                        AdjustSteelLength(objSteelToTrim, iEnd1, m_cStartSteel, m_cEndSteel, cIntPoint, dDist)

                        If Not bres Then
                            If iEnd1 = 0 Then
                                ' The taper is applied at the trimmed end with the deviation from
                                ' perpendicular as its angle, unless the wing check took over the
                                ' cut.
                                setStartTaperReshape(objSteelToTrim, CInt(dAngleSn), Math.Abs(dAngle2))
                            Else
                                setEndTaperReshape(objSteelToTrim, CInt(dAngleSn), Math.Abs(dAngle2))
                            End If
                        End If

                    Else

                        Dim dDistBase As Double
                        dDistBase = dWidthRef / 2 / Math.Sin(dAngle1 * (Math.PI / 180))

                        Dim dAddTan As Double
                        dAddTan = dWidthSteel * Math.Tan(Math.Abs(dAngle2) * (Math.PI / 180))
                        dAddTan = dAddTan / 2

                        dDist = dDistBase - dAddTan

                        Dim cDir1 As New ICAOCommon.ICVector4d
                        ' In this branch the cross direction comes from the Y-offset line instead
                        ' of the X-offset line.
                        cDir1.SetPositionFromPoints(cIntPoint.X, cIntPointY.X, cIntPoint.Y, cIntPointY.Y, cIntPoint.Z, cIntPointY.Z)
                        cDir1.Normalize()

                        'Ricalcolo l'angolo
                        If Math.Round(dAngle1, 3) > 90.0 Then
                            If iEnd1 = 0 Then
                                If vecDirRef.GetColinearStatus(cDir1) = ICAOCommon.ICVector4d.ICColinearStatus.pts_same Then
                                    dAngleSn += 180
                                End If
                            Else
                                If vecDirRef.GetColinearStatus(cDir1) = ICAOCommon.ICVector4d.ICColinearStatus.pts_same Then
                                    dAngleSn += 180
                                End If
                            End If
                        Else
                            If iEnd1 = 0 Then
                                If vecDirRef.GetColinearStatus(cDir1) = ICAOCommon.ICVector4d.ICColinearStatus.pts_parallel Then
                                    dAngleSn += 180
                                End If
                            Else
                                If vecDirRef.GetColinearStatus(cDir1) = ICAOCommon.ICVector4d.ICColinearStatus.pts_parallel Then
                                    dAngleSn += 180
                                End If
                            End If
                        End If

                        Dim bres As Boolean = False
                        If bIsIPROWindSteel Then
                            bres = EvaluateCutTypeOnSteelWing(objRefSteel, iEnd1, m_cStartSteel, m_cEndSteel, cIntPoint, dDistBase)
                            If bres Then
                                'Mettere Flag per popolare a nuovo taglio
                                dDist = 0
                                m_objRefTrimSteel(iEnd1) = objRefSteel
                            End If
                        End If

                        AdjustSteelLength(objSteelToTrim, iEnd1, m_cStartSteel, m_cEndSteel, cIntPoint, dDist)

                        If Not bres Then
                            If iEnd1 = 0 Then
                                setStartTaperReshape(objSteelToTrim, CInt(dAngleSn), Math.Abs(dAngle2))
                            Else
                                setEndTaperReshape(objSteelToTrim, CInt(dAngleSn), Math.Abs(dAngle2))
                            End If
                        End If
                    End If

                    UpdateSteelInformations(objSteelToTrim)

                    objSteelToTrim.page.update()

                End If

            End If

        Else

            'Non c'è intersezione reset degli attributi dALLA STEELtOTRIM
            setStartTaperReshape(objSteelToTrim, 0, 0)
            ' With no crossing, both tapers are cleared; wind steels also lose both end cuts
            ' through IPROSteels.
            setEndTaperReshape(objSteelToTrim, 0, 0)

            If bIsIPROWindSteel Then

                Dim WindowSteel As IPROSteels
                WindowSteel = New IPROSteels(objSteelToTrim)
                WindowSteel.RemoveEndCut(0)
                WindowSteel.RemoveEndCut(1)

            End If

            UpdateSteelInformations(objSteelToTrim)

            objSteelToTrim.page.update()

        End If

        Return iEndToTrim
    End Function
    Private Structure tLineEquation
        Dim A As Double
        Dim b As Double
        Dim c As Double
    End Structure
#End Region
#End Region
End Class
