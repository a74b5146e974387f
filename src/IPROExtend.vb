' Extends and trims steel members in an IronCAD scene so that they meet another member or a face.
' ApplyExtendCmd reads both members' axis end points and requires a nonzero angle at their meeting
' point. By JoinMode it then either cuts both members on one shared plane, or ray-casts along one
' member onto the other and trims it to the nearest face hit. Length is changed by repositioning
' the member and rewriting its main extrude's sizebox height. End shapes come from sweep taper
' values or from tagged subtract shapes added to the member's history.
Imports IronCAD
Imports System.Math
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports ICAOCommon

''' <summary>
''' One instance carries a single command's inputs. IZBaseApp and ICPage must be set before any
''' command, because ray tests, undo, unit conversion and the dialog window all read them.
''' </summary>
Public Class IPROExtend

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Variabili per Comando estensione profilato su altro profilato  '
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private m_objPartSteel1 As Object
    ''' <summary>
    ''' Second picked member. JoinMode 1 extends it onto the first member, larger modes use it as
    ''' the reference, and HighlightSteels paints it red.
    ''' </summary>
    Private m_objPartSteel2 As Object
    ''' <summary>
    ''' Members trimmed by the face commands. ExtendSteelRespectSteelCMD replaces it with a one-slot
    ''' array holding the member being extended. Both face loops index it from 0 and expect it to be
    ''' set.
    ''' </summary>
    Private m_objSteelsToExtendAtFace() As Object
    ''' <summary>
    ''' Axis end points and unit direction of the first member. The face loops refill these for each
    ''' listed member, so after a call they describe the last member processed.
    ''' </summary>
    Private m_cStartSteel1 As ICVector4d
    Private m_cEndSteel1 As ICVector4d
    Private m_cDirSteel1 As ICVector4d
    ''' <summary>
    ''' Axis data of the second member. Only ApplyExtendCmd fills these, and CalcAngleBetweenSteels
    ''' reads them.
    ''' </summary>
    Private m_cStartSteel2 As ICVector4d
    Private m_cEndSteel2 As ICVector4d
    Private m_cDirSteel2 As ICVector4d
    ''' <summary>
    ''' 0 cuts both members on a common plane, 1 extends the second member to the first, and any
    ''' other value extends the first to the second. In the ApplyExtend routines any nonzero value
    ''' also replaces the taper with a plain length change.
    ''' </summary>
    Private m_iJoinMode As Integer
    ''' <summary>
    ''' Unlike the centre, the normal is never unit-converted. The plane test and the cut rotation
    ''' depend only on its direction, not its length.
    ''' </summary>
    Private m_cFaceDir As ICVector4d      'variable for direction of the face 
    ''' <summary>
    ''' Holds inch values when the ray test sets it. The face commands convert it to millimetres in
    ''' place when they start.
    ''' </summary>
    Private m_cFaceCtr As ICVector4d      'variable for center of the face 
    ''' <summary>
    ''' Read as ActiveDoc for ray tests and undo, and cast to IZMathUtility to build the ray's point
    ''' and vector.
    ''' </summary>
    Private m_cIZBase As interop.ICApiIronCAD.IZBaseApp
    ''' <summary>
    ''' Used for unit conversion, as the owner window of the dialog, and for the final page refresh.
    ''' </summary>
    Private m_objPage As Object
    ''' <summary>
    ''' When True, ExtendSteelsToFaceCMD moves each meeting point by the saved start or end
    ''' tolerance before resizing.
    ''' </summary>
    Private m_bUseLenghtTolerance As Boolean
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'KEYBORD API                                                                 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Declare Function GetAsyncKeyState Lib "user32" _
        (ByVal vKey As Integer) As Short

    ''' <summary>
    ''' Backs m_bUseLenghtTolerance, which only ExtendSteelsToFaceCMD reads when it chooses how to
    ''' resize.
    ''' </summary>
    Public Property UseLengthTolerance() As Boolean
        Get
            Return m_bUseLenghtTolerance
        End Get
        Set(ByVal Value As Boolean)
            m_bUseLenghtTolerance = Value
        End Set
    End Property

    Public Property IZBaseApp() As interop.ICApiIronCAD.IZBaseApp
        Get
            Return m_cIZBase
        End Get
        Set(ByVal Value As interop.ICApiIronCAD.IZBaseApp)
            m_cIZBase = Value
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

    Public Property FaceNormal() As ICVector4d
        Get
            Return m_cFaceDir
        End Get
        Set(ByVal Value As ICVector4d)
            m_cFaceDir = Value
        End Set
    End Property

    Public Property FaceCenter() As ICVector4d
        Get
            Return m_cFaceCtr
        End Get
        Set(ByVal Value As ICVector4d)
            m_cFaceCtr = Value
        End Set
    End Property

    Public Property Steel1() As Object
        Get
            Return m_objPartSteel1
        End Get
        Set(ByVal Value As Object)
            m_objPartSteel1 = Value
        End Set
    End Property

    Public Property Steel2() As Object
        Get
            Return m_objPartSteel2
        End Get
        Set(ByVal Value As Object)
            m_objPartSteel2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by ApplyExtendCmd and the ApplyExtend routines; see m_iJoinMode for the meaning of each
    ''' value.
    ''' </summary>
    Public Property JoinMode() As Integer
        Get
            Return m_iJoinMode
        End Get
        Set(ByVal Value As Integer)
            m_iJoinMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns and stores the array object itself, so element changes a caller makes are seen by
    ''' the face loops.
    ''' </summary>
    Public Property SteelsToExtendAtFace() As Object()
        Get
            Return m_objSteelsToExtendAtFace
        End Get
        Set(ByVal Value As Object())
            m_objSteelsToExtendAtFace = Value
        End Set
    End Property

    ''' <summary>
    ''' With the right button held and at least two items picked, the first two become the members.
    ''' If both pass isAnIronPROSteel, the command runs at once with the current JoinMode. Every
    ''' other case opens the dialog instead, although the two member fields may already have been
    ''' overwritten by then.
    ''' </summary>
    Public Sub StartExtendSteelsCMD(ByVal objSelection As Object, ByVal bRightButtonDown As Boolean)
        If bRightButtonDown Then
            ' Selection items are numbered from 1, so a count above 1 guarantees that Item(2)
            ' exists.
            If objSelection.count > 1 Then
                m_objPartSteel1 = objSelection.Item(1)
                m_objPartSteel2 = objSelection.Item(2)
                If isAnIronPROSteel(m_objPartSteel1) Then
                    If isAnIronPROSteel(m_objPartSteel2) Then
                        ApplyExtendCmd()
                        Exit Sub
                    End If
                End If
            End If
        End If
        Dim objWrapper As Win32HWNDWrapper
        Dim dsteels As New dlgSteelsExtend
        ' Showing the modeless dialog with the main window handle as owner keeps it in front of
        ' that window.
        objWrapper = New Win32HWNDWrapper(CInt(m_objPage.application.hwnd))
        ' The dialog keeps this instance, so whatever it sets through the properties is the state
        ' the later command calls read.
        dsteels.IPROTrim = Me
        dsteels.Show(objWrapper)
    End Sub

    ''' <summary>
    ''' Join mode 0. New vectors are assigned so that no points from an earlier run remain. Position
    ''' expressions on both members are emptied before ExtendSteels so that its position writes act
    ''' on plain values.
    ''' </summary>
    Public Sub ExtendSteelsCMD()

        m_cStartSteel1 = New ICVector4d
        m_cEndSteel1 = New ICVector4d
        m_cDirSteel1 = New ICVector4d

        m_cStartSteel2 = New ICVector4d
        m_cEndSteel2 = New ICVector4d
        m_cDirSteel2 = New ICVector4d

        ClearPositionExpression(m_objPartSteel1)
        ClearPositionExpression(m_objPartSteel2)
        ExtendSteels(m_objPartSteel1, m_objPartSteel2)
    End Sub

    ''' <summary>
    ''' Casts a ray along objSteel's axis, keeps the nearest hit on objRefSteel as the face, then
    ''' extends objSteel to that face. It exits when the axes do not meet or when no hit lies on the
    ''' reference. Any exception is swallowed. Returns True when the face was found.
    ''' </summary>
    Public Function ExtendSteelRespectSteelCMD(ByVal objSteel As Object, ByVal objRefSteel As Object) As Boolean

        Try
            Dim ptStartSteel As New ICVector4d
            Dim ptEndSteel As New ICVector4d
            GetFinalPoints(objSteel, ptStartSteel, ptEndSteel)

            Dim ptStartRefSteel As New ICVector4d
            Dim ptEndRefSteel As New ICVector4d
            GetFinalPoints(objRefSteel, ptStartRefSteel, ptEndRefSteel)

            ' The reference goes first. Nothing means the two axes are parallel; the function then
            ' returns its default False without touching either member.
            Dim ptIntersection As ICVector4d = CalcIntersection(ptStartRefSteel, ptEndRefSteel, ptStartSteel, ptEndSteel)
            If ptIntersection Is Nothing Then Exit Function

            Dim vecDirToRefSteel As ICVector4d = New ICVector4d
            ' The arguments pair each start coordinate with the matching end coordinate (x1, x2,
            ' y1, y2, z1, z2).
            vecDirToRefSteel.SetPositionFromPoints(ptStartSteel.X, ptEndSteel.X, ptStartSteel.Y, ptEndSteel.Y, ptStartSteel.Z, ptEndSteel.Z)
            vecDirToRefSteel.Normalize()

            Dim dDistFromStarSteel As Double = CalcPointDistance(ptIntersection, ptStartSteel)
            Dim dDistFromEndSteel As Double = CalcPointDistance(ptIntersection, ptEndSteel)
            ' When the meeting point is nearer the start, the ray origin becomes the end point
            ' while the direction stays start to end. Example: start (0,0,0), end (0,0,1000),
            ' meeting point (0,0,-50) give distances 50 and 1050, so the ray starts at (0,0,1000).
            If dDistFromStarSteel < dDistFromEndSteel Then
                ptStartSteel = ptEndSteel
            End If

            Dim raytester As interop.ICApiIronCAD.ZRayTestContext = New interop.ICApiIronCAD.ZRayTestContext
            Dim raytestresult01 As interop.ICApiIronCAD.IZRayTestResult = Nothing
            Dim raytestresult02 As interop.ICApiIronCAD.IZRayTestEntityResult
            Dim scenedocutility As interop.ICApiIronCAD.IZSceneDocUtility = m_cIZBase.ActiveDoc
            ' The three-slot array is filled first with the direction and then refilled with the
            ' converted origin after vec1 has been built.
            Dim val(2) As Double
            Dim mathutility As interop.ICApiIronCAD.IZMathUtility = m_cIZBase
            val(0) = vecDirToRefSteel.X
            val(1) = vecDirToRefSteel.Y
            val(2) = vecDirToRefSteel.Z

            Dim vec1 As interop.ICApiIronCAD.IZMathVector = mathutility.CreateMathVector(val)

            Dim unitUtilities As New UnitUtils
            ' The member points are treated as millimetres and the ray origin is converted to
            ' inches. Hit points are compared with this inch origin, and ExtendSteelsToFaceCMD
            ' later turns the stored face centre back into millimetres.
            Dim dXForRay As Double = unitUtilities.ConvertUnits(m_objPage, ptStartSteel.X, UnitUtils.ICUnit.icMillimeters, UnitUtils.ICUnit.icInches)
            Dim dYForRay As Double = unitUtilities.ConvertUnits(m_objPage, ptStartSteel.Y, UnitUtils.ICUnit.icMillimeters, UnitUtils.ICUnit.icInches)
            Dim dZForRay As Double = unitUtilities.ConvertUnits(m_objPage, ptStartSteel.Z, UnitUtils.ICUnit.icMillimeters, UnitUtils.ICUnit.icInches)

            val(0) = dXForRay
            val(1) = dYForRay
            val(2) = dZForRay
            Dim pt1 As interop.ICApiIronCAD.IZMathPoint = mathutility.CreateMathPoint(val)

            ' Up to 100 hits are gathered, so the reference can still be found when other elements
            ' lie along the ray before it.
            raytester.MaxHitNumber = 100
            raytester.RayDirection = vec1
            raytester.RayPoint = pt1
            raytester.RayRadius = 0.000001
            raytester.RayTestRequestTypes = 66

            Dim elemRefSteel As interop.ICApiIronCAD.IZElement = XformShapeToIZElement(objRefSteel)
            Dim elemSceneRefSteel As interop.ICApiIronCAD.IZSceneElement = elemRefSteel
            ' Hit points and normals on the reference are mapped through this matrix before
            ' distances are compared and before they are stored as the face.
            Dim mathMatrix As interop.ICApiIronCAD.IZMathMatrix = elemSceneRefSteel.GetTransformToGlobal
            ' Start value above any realistic hit distance, so the first matching hit replaces it.
            Dim dDistToFace As Double = 9999999
            Dim iSucceded As Long
            Dim arr As interop.ICApiIronCAD.IZArray = scenedocutility.RayTest(raytester)
            If Not arr Is Nothing Then
                ' The count comes back through the argument, not as a return value.
                arr.Count(iSucceded)
                Dim bFoundFace As Boolean = False
                Dim ptFromRay As interop.ICApiIronCAD.IZMathPoint = Nothing
                Dim ptNearestOnRefSteel As interop.ICApiIronCAD.IZMathPoint = Nothing
                Dim vecNormalOnRefSteel As interop.ICApiIronCAD.IZMathVector = Nothing
                Try
                    ' Results are numbered from 0. Only hits on the reference element (same Id)
                    ' are considered, and the one nearest the ray origin supplies both the face
                    ' point and its normal.
                    For u As Integer = 0 To iSucceded - 1
                        arr.Get(u, raytestresult01)

                        If Not raytestresult01 Is Nothing Then
                            raytestresult02 = CType(raytestresult01, interop.ICApiIronCAD.IZRayTestEntityResult)

                            ' Debug.Print output appears only in debug builds and does not affect
                            ' the result.
                            Debug.Print(raytestresult01.NormalDirection.X & "  " & raytestresult01.NormalDirection.Y & "   " & raytestresult01.NormalDirection.Z)
                            Debug.Print(raytestresult01.HitElement.Name)
                            If elemRefSteel.Id = raytestresult01.HitElement.Id Then
                                ptFromRay = raytestresult01.HitPoint.Copy
                                ptFromRay.TransformBy(mathMatrix)
                                Dim dDistance As Double = CalcPointDistance(ptFromRay.X, ptFromRay.Y, ptFromRay.Z, pt1.X, pt1.Y, pt1.Z)
                                If dDistance < dDistToFace Then
                                    dDistToFace = dDistance
                                    bFoundFace = True
                                    ptNearestOnRefSteel = ptFromRay.Copy
                                    vecNormalOnRefSteel = raytestresult01.NormalDirection.Copy
                                    vecNormalOnRefSteel.TransformBy(mathMatrix)
                                End If
                            End If
                        End If
                    Next
                    If bFoundFace Then
                        ExtendSteelRespectSteelCMD = True
                        ' A wind reference is passed on as the cutting shape. Otherwise Nothing
                        ' makes ExtendSteelsToFaceCMD build its own extrude cutter.
                        Dim bIsPROSteel As Boolean = isIPROWindSteel(objRefSteel)
                        m_cFaceCtr = New ICVector4d
                        m_cFaceDir = New ICVector4d
                        m_cFaceCtr.SetPosition(ptNearestOnRefSteel.X, ptNearestOnRefSteel.Y, ptNearestOnRefSteel.Z)
                        m_cFaceDir.SetPosition(vecNormalOnRefSteel.X, vecNormalOnRefSteel.Y, vecNormalOnRefSteel.Z)

                        ' ReDim Preserve to one slot drops any earlier list, so only objSteel is
                        ' trimmed. The face centre is still in inches at this point.
                        ReDim Preserve m_objSteelsToExtendAtFace(0)
                        m_objSteelsToExtendAtFace(0) = objSteel

                        If Not bIsPROSteel Then
                            ExtendSteelsToFaceCMD(Nothing)
                        Else
                            ExtendSteelsToFaceCMD(objRefSteel)
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Trims every member in m_objSteelsToExtendAtFace to the plane through m_cFaceCtr with normal
    ''' m_cFaceDir. Each member's axis is intersected with the plane and its nearer end loses any
    ''' taper. The member is lengthened past the hit by its sizebox width (or by the tolerance
    ''' variant), and a cutter is placed on the plane. That cutter is a new extrude from
    ''' AddFinalCut, or, for a wind member against a wind reference, a copy of the reference shape.
    ''' Members whose axis is parallel to the plane are skipped without a message.
    ''' </summary>
    Public Sub ExtendSteelsToFaceCMD(ByVal objRefWindSteel As Object)

        Dim uUtils As New UnitUtils
        ' Converted in place from inches to millimetres, so the centre must be set again in inches
        ' (by the ray test or FaceCenter) before every call. A second call on the same value would
        ' convert it twice.
        m_cFaceCtr.X = uUtils.ConvertUnits(m_objPage, m_cFaceCtr.X, UnitUtils.ICUnit.icInches, UnitUtils.ICUnit.icMillimeters)
        m_cFaceCtr.Y = uUtils.ConvertUnits(m_objPage, m_cFaceCtr.Y, UnitUtils.ICUnit.icInches, UnitUtils.ICUnit.icMillimeters)
        m_cFaceCtr.Z = uUtils.ConvertUnits(m_objPage, m_cFaceCtr.Z, UnitUtils.ICUnit.icInches, UnitUtils.ICUnit.icMillimeters)

        Dim iFaceIndex As Integer
        For iFaceIndex = 0 To m_objSteelsToExtendAtFace.Length - 1

            Dim objSteelToCut As Object = m_objSteelsToExtendAtFace(iFaceIndex)

            m_cStartSteel1 = New ICVector4d
            m_cEndSteel1 = New ICVector4d
            m_cDirSteel1 = New ICVector4d
            Dim iMirrored As Integer = isShapeMirrored(objSteelToCut)
            GetFinalPoints(objSteelToCut, m_cStartSteel1, m_cEndSteel1)
            m_cDirSteel1.SetPositionFromPoints(m_cStartSteel1.X, m_cEndSteel1.X, m_cStartSteel1.Y, m_cEndSteel1.Y, m_cStartSteel1.Z, m_cEndSteel1.Z)
            m_cDirSteel1.Normalize()

            ' Nothing when the absolute value of normal · direction is at most 0.00001, meaning
            ' the axis runs along the face; that member is left unchanged.
            Dim ptIntersect As ICVector4d = FindRayPlaneIntersection(m_cStartSteel1, m_cDirSteel1, m_cFaceCtr, m_cFaceDir)
            If Not ptIntersect Is Nothing Then

                Dim icShape As Object = GetIShapeSteel(objSteelToCut)
                Dim dLSteel1, dWSteel1, dHsteel1 As Double
                GetSizeBox(icShape, dLSteel1, dWSteel1, dHsteel1)
                ' 0 when the hit is nearer the start point, 1 otherwise. This end is the one that
                ' is untapered, resized and cut.
                Dim iEndToTrim As Integer = GetEndToElaborate(ptIntersect, m_cStartSteel1, m_cEndSteel1)

                If iEndToTrim = 0 Then
                    ' Any earlier taper on that end is cleared, since the face cut now shapes it.
                    Me.setStartTaperReshape(objSteelToCut, 0, 0)
                Else
                    Me.setEndTaperReshape(objSteelToCut, 0, 0)
                End If

                If m_bUseLenghtTolerance Then
                    ' Example: trimming end 1 with an EndToll of 5 moves the hit 5 back toward the
                    ' start before the height is set, so the member ends 5 shorter.
                    AdjustSteelLengthWithTolerance(objSteelToCut, iEndToTrim, m_cStartSteel1, m_cEndSteel1, ptIntersect, dWSteel1)
                Else
                    AdjustSteelLength(objSteelToCut, iEndToTrim, m_cStartSteel1, m_cEndSteel1, ptIntersect, dWSteel1)
                End If

                Dim ptCtr As New ICVector4d
                Dim vecDir1 As New ICVector4d
                ' The matrix maps the origin and +Z onto the hit point and the face normal. A
                ' cutter built along its own Z therefore lies across the face at the hit.
                ptCtr.SetPosition(0, 0, 0)
                vecDir1.SetPosition(0, 0, 1)

                Dim oMatrix As New ICMatrix4d
                oMatrix.SetRotationFromPtAndVecToPtAndVec(ptCtr, vecDir1, ptIntersect, m_cFaceDir)
                oMatrix.SetTranslation(ptIntersect.X, ptIntersect.Y, ptIntersect.Z)

                Dim oMatrAnchor As ICMatrix4d = New ICMatrix4d
                Dim objIcShape As New ICShape
                objIcShape.Shape = objSteelToCut
                ' The inverted sizebox-to-parent transform, multiplied in below, expresses the cut
                ' placement relative to the member itself, which is the frame the cutter uses
                ' inside its history.
                oMatrAnchor = objIcShape.SizeboxToParentTransform
                oMatrAnchor.Invert()

                Dim oMatrForCut As New ICMatrix4d
                Dim dAxisX, dAxisY, dAxisZ, dangle As Double
                oMatrForCut.Copy(oMatrix)
                Dim dx, dy, dz As Double

                oMatrForCut.GetTranslation(dx, dy, dz)

                oMatrForCut.MultiplySelfByMatrix(oMatrAnchor)
                ' Read as axis and angle because SetShapeRotation takes the rotation in that form.
                oMatrForCut.GetAxisAndAngle(dAxisX, dAxisY, dAxisZ, dangle)

                oMatrForCut.GetTranslation(dx, dy, dz)

                ' A cutter left on this end by an earlier run, tagged EndTaperCut with the same
                ' end number, is deleted so that cuts do not stack.
                RemoveEndCut(objSteelToCut, iEndToTrim)

                Dim bIsALighteningWindProfil As Boolean = False
                ' The copied-cutter path needs both a wind reference and the member itself being a
                ' wind member; otherwise the extrude cutter is used.
                If Not objRefWindSteel Is Nothing Then bIsALighteningWindProfil = isIPROWindSteel(objSteelToCut)
                If Not bIsALighteningWindProfil Then
                    Dim objCuttingIshape As Object = AddFinalCut(objSteelToCut, True, iEndToTrim)
                    SetShapePosition(objCuttingIshape, dx, dy, dz)
                    SetShapeRotation(objCuttingIshape, dAxisX, dAxisY, dAxisZ, dangle)
                Else

                    ' With 2 cm converting to 20 mm, the member is resized again to overshoot the
                    ' hit by 20 instead of by its width. CInt drops any fraction.
                    Dim iFinalOffset As Integer = CInt(uUtils.ConvertUnits(m_objPage, 2, UnitUtils.ICUnit.icCentimeters, UnitUtils.ICUnit.icMillimeters))
                    AdjustSteelLength(objSteelToCut, iEndToTrim, m_cStartSteel1, m_cEndSteel1, ptIntersect, iFinalOffset)
                    Dim objCuttingIshapeIPRO As Object = GetIShapeSteel(objRefWindSteel)
                    ' A temporary IPROSteels wrapper removes this end's previous cut through its
                    ' own lookup before the reference copy is inserted.
                    Call New IPROSteels(objSteelToCut).RemoveEndCut(iEndToTrim)
                    AddFinalCutToWindSteel(objSteelToCut, objCuttingIshapeIPRO, iEndToTrim)
                End If

                ' One rebuild after all edits on this member.
                objSteelToCut.update()

            End If

        Next

    End Sub

    ''' <summary>
    ''' Cuts both members on a single plane through their meeting point. The plane passes through
    ''' the meeting point, a point 10 along the common normal of the axes, and a point on their
    ''' bisector, so it contains both the normal and the bisecting direction. Each member's nearer
    ''' end loses its taper, is lengthened past the meeting point, and gets an extrude cutter placed
    ''' on that plane. Nothing changes when the axes do not meet.
    ''' </summary>
    Private Sub ExtendSteels(ByVal objSteel1 As Object, ByVal objSteel2 As Object)

        Dim ptStartSteel1 As New ICVector4d
        Dim ptEndSteel1 As New ICVector4d
        GetFinalPoints(objSteel1, ptStartSteel1, ptEndSteel1)

        Dim ptStartSteel2 As New ICVector4d
        Dim ptEndSteel2 As New ICVector4d
        GetFinalPoints(objSteel2, ptStartSteel2, ptEndSteel2)

        Dim ptIntersection As ICVector4d = CalcIntersection(ptStartSteel2, ptEndSteel2, ptStartSteel1, ptEndSteel1)
        If ptIntersection Is Nothing Then Exit Sub

        ' Both helpers return points 10 units from the meeting point, not directions, because
        ' CalcCutPlaneMatrix builds the plane from three points.
        Dim vecNormal As ICVector4d = CalcNormal(ptStartSteel2, ptEndSteel2, ptStartSteel1, ptEndSteel1, ptIntersection)
        Dim vecBisector As ICVector4d = CalcBisector(ptStartSteel2, ptEndSteel2, ptStartSteel1, ptEndSteel1, ptIntersection)

        Dim iEndToTrim1 As Integer = GetEndToElaborate(ptIntersection, ptStartSteel1, ptEndSteel1)
        Dim iEndToTrim2 As Integer = GetEndToElaborate(ptIntersection, ptStartSteel2, ptEndSteel2)

        ' One matrix serves both members; below, each cutter is expressed in its own member's
        ' frame.
        Dim mtrAdjusted As ICMatrix4d = CalcCutPlaneMatrix(ptIntersection, vecNormal, vecBisector)

        If iEndToTrim1 = 0 Then
            Me.setStartTaperReshape(m_objPartSteel1, 0, 0)
        Else
            Me.setEndTaperReshape(m_objPartSteel1, 0, 0)
        End If

        If iEndToTrim2 = 0 Then
            Me.setStartTaperReshape(m_objPartSteel2, 0, 0)
        Else
            Me.setEndTaperReshape(m_objPartSteel2, 0, 0)
        End If

        Dim icShape As Object = GetIShapeSteel(m_objPartSteel1)
        Dim dLSteel, dWSteel, dHsteel As Double
        GetSizeBox(icShape, dLSteel, dWSteel, dHsteel)
        ' Both members use the first member's width. With width 80, each trimmed end reaches 104
        ' past the meeting point before cutting.
        AdjustSteelLength(m_objPartSteel1, iEndToTrim1, ptStartSteel1, ptEndSteel1, ptIntersection, dWSteel * 1.3)
        AdjustSteelLength(m_objPartSteel2, iEndToTrim2, ptStartSteel2, ptEndSteel2, ptIntersection, dWSteel * 1.3)

        Dim oMatrAnchor As ICMatrix4d = New ICMatrix4d
        Dim objIcShape As New ICShape
        objIcShape.Shape = objSteel1
        oMatrAnchor = objIcShape.SizeboxToParentTransform
        oMatrAnchor.Invert()

        Dim oMatrForCut As New ICMatrix4d
        Dim dAxisX, dAxisY, dAxisZ, dangle As Double
        oMatrForCut.Copy(mtrAdjusted)


        ' Combining the plane matrix with the inverted sizebox transform gives the cutter's
        ' placement relative to member 1.
        oMatrForCut.MultiplySelfByMatrix(oMatrAnchor)
        Dim bSameEnd As Boolean = False
        ' Member 1's cutter is flipped when both members are trimmed at the same end index. Member
        ' 2 uses the opposite test, so in every case exactly one of the two cutters is flipped.
        If iEndToTrim1 = iEndToTrim2 Then bSameEnd = True
        oMatrForCut.GetAxisAndAngle(dAxisX, dAxisY, dAxisZ, dangle)

        Dim dx, dy, dz As Double
        oMatrForCut.GetTranslation(dx, dy, dz)

        ' The old cut on this end is removed before the new one is added, so repeated runs leave
        ' one cutter per end.
        RemoveEndCut(objSteel1, iEndToTrim1)
        Dim objFinalCut01 As Object = AddFinalCut(objSteel1, bSameEnd, iEndToTrim1)
        SetShapePosition(objFinalCut01, dx, dy, dz)
        SetShapeRotation(objFinalCut01, dAxisX, dAxisY, dAxisZ, dangle)
        objSteel1.update()

        Dim oMatrForCut2 As New ICMatrix4d
        ' The same ICShape wrapper is pointed at member 2 to read its transform.
        objIcShape.Shape = objSteel2
        oMatrForCut2 = objIcShape.SizeboxToParentTransform
        oMatrForCut2.Invert()
        Dim oMatrForCut02 As New ICMatrix4d
        oMatrForCut02.Copy(mtrAdjusted)
        oMatrForCut02.MultiplySelfByMatrix(oMatrForCut2)
        bSameEnd = False
        If Not (iEndToTrim1 = iEndToTrim2) Then bSameEnd = True
        oMatrForCut02.GetAxisAndAngle(dAxisX, dAxisY, dAxisZ, dangle)
        oMatrForCut02.GetTranslation(dx, dy, dz)
        RemoveEndCut(objSteel2, iEndToTrim2)
        Dim objFinalCut02 As Object = AddFinalCut(objSteel2, bSameEnd, iEndToTrim2)
        SetShapePosition(objFinalCut02, dx, dy, dz)
        SetShapeRotation(objFinalCut02, dAxisX, dAxisY, dAxisZ, dangle)
        objSteel2.update()

    End Sub

    ''' <summary>
    ''' Adds a subtract extrude to the member's history. It has a 300 by 300 by 600 sizebox anchored
    ''' at the origin, a profile from AddEllipse with size 300, a 180-degree turn about X when
    ''' bReversed, and hidden edit handles. Its variable component gets name entry 1 EndTaperCut and
    ''' number entry 2 set to iType, exactly what GetEndCut matches. The cutter is returned at the
    ''' origin, so the caller must position and rotate it.
    ''' </summary>
    Private Function AddFinalCut(ByVal objSteels As Object, ByVal bReversed As Boolean, ByVal iType As Integer) As Object

        Dim dSize As Double = 300
        Dim objTriHistory As Object = objSteels.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        Dim iCuttingIShape As Object = objTriHistory.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        InitializeSizebox(iCuttingIShape, dSize, dSize, dSize * 2)
        SetShapeAnchorPosition(iCuttingIShape, 0, 0, 0)
        Dim objCompOfShape As Object = iCuttingIShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        Dim iProfile As Object = objCompOfShape.Profile
        SetShapePosition(iProfile, 0, 0, 0)
        If bReversed Then
            SetShapeRotation(iProfile, 1, 0, 0, 180)
        End If
        Dim iSketch As Object = iProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        iSketch.SetStartPoint(0, 0)
        iSketch.AddEllipse(0, 0, dSize)
        Dim objSweep As Object = iCuttingIShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
        objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triActivatedEditHandles).Value() = IronCADCOMInterop.EyeActivatedEditHandles.triNoEditHandles
        objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType).value = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract
        iCuttingIShape.update()
        iCuttingIShape.ResetSizeBox()

        Dim objVariable2 As Object = iCuttingIShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).add
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value() = "IronPRO"
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value() = "EndTaperCut"
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value() = 0
        ' Number entry 2 holds the end (0 start, 1 end) that RemoveEndCut later searches by.
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value() = iType

        iCuttingIShape.name = "EndCut"
        Return iCuttingIShape

    End Function

    ''' <summary>
    ''' Deletes this member's EndTaperCut cutter for one end through SceneUtils. When none exists,
    ''' nothing happens.
    ''' </summary>
    Public Sub RemoveEndCut(ByVal objSteels As Object, ByVal iCutType As Integer)

        Dim sceneutility As New SceneUtils
        Dim objEndCut As Object = GetEndCut(objSteels, iCutType)
        If Not objEndCut Is Nothing Then sceneutility.DeleteShape(objEndCut)
        sceneutility = Nothing

    End Sub

    ''' <summary>
    ''' Walks the history shapes from 1. Returns the first whose first variable component has name
    ''' entry 1 equal to EndTaperCut and number entry 2 equal to iCutType. Shapes without a variable
    ''' component are skipped, and Nothing is returned when none matches.
    ''' </summary>
    Private Function GetEndCut(ByVal objSteels As Object, ByVal iCutType As Integer) As Object
        Dim iCuttingIShape As Object = Nothing
        Dim objEndCut As Object = Nothing
        Dim iShapeCount As Integer = objSteels.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
        For i As Integer = 1 To iShapeCount
            objEndCut = objSteels.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
            If objEndCut.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count > 0 Then
                Dim iVariable As Object = objEndCut.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)
                ' And evaluates both comparisons, so number entry 2 is read for every shape that
                ' has a variable component.
                If iVariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value() = "EndTaperCut" And iVariable.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value() = iCutType Then
                    iCuttingIShape = objEndCut
                    Exit For
                End If
            End If
        Next
        Return iCuttingIShape
    End Function

    ''' <summary>
    ''' (A, B, C) is the cross product (P1−P2)×(P1−P3), the normal of the plane through the three
    ''' points; the matrix turns +Z onto that normal and moves the origin to P1. Example: P1
    ''' (0,0,0), P2 (10,0,0), P3 (0,10,0) give (0, 0, 100), so the orientation stays +Z. Three
    ''' points on one line give a zero normal.
    ''' </summary>
    Private Function CalcCutPlaneMatrix(ByVal cP1 As ICVector4d, ByVal cP2 As ICVector4d, ByVal cP3 As ICVector4d) As ICMatrix4d
        Dim dPlaneA As Double = (cP1.Y - cP2.Y) * (cP1.Z - cP3.Z) - (cP1.Z - cP2.Z) * (cP1.Y - cP3.Y)
        Dim dPlaneB As Double = (cP1.Z - cP2.Z) * (cP1.X - cP3.X) - (cP1.X - cP2.X) * (cP1.Z - cP3.Z)
        Dim dPlaneC As Double = (cP1.X - cP2.X) * (cP1.Y - cP3.Y) - (cP1.Y - cP2.Y) * (cP1.X - cP3.X)


        Dim P0 As New ICVector4d
        Dim P1 As New ICVector4d
        Dim P2 As New ICVector4d
        P0.SetPosition(0, 0, 0)
        P1.SetPosition(0, 0, 1)
        P2.SetPosition(dPlaneA, dPlaneB, dPlaneC)

        Dim mtrCut As New ICMatrix4d
        mtrCut.SetRotationFromPtAndVecToPtAndVec(P0, P1, cP1, P2)
        mtrCut.SetTranslation(cP1.X, cP1.Y, cP1.Z)

        Dim a01 As Double, a02 As Double, a03 As Double, a04 As Double
        mtrCut.GetAxisAndAngle(a01, a02, a03, a04)

        Return mtrCut

    End Function

    ''' <summary>
    ''' Rebuilds both members' axis points and unit directions in the fields and measures their
    ''' angle at the meeting point. It then runs the branch chosen by JoinMode inside one undo
    ''' transaction and refreshes member data and the page. A zero angle, returned when the axes do
    ''' not meet, shows the not-found message and changes nothing.
    ''' </summary>
    Public Sub ApplyExtendCmd()

        m_cStartSteel1 = New ICVector4d
        m_cEndSteel1 = New ICVector4d
        m_cDirSteel1 = New ICVector4d

        m_cStartSteel2 = New ICVector4d
        m_cEndSteel2 = New ICVector4d
        m_cDirSteel2 = New ICVector4d

        GetFinalPoints(m_objPartSteel1, m_cStartSteel1, m_cEndSteel1)
        m_cDirSteel1.SetPositionFromPoints(m_cStartSteel1.X, m_cEndSteel1.X, m_cStartSteel1.Y, m_cEndSteel1.Y, m_cStartSteel1.Z, m_cEndSteel1.Z)
        m_cDirSteel1.Normalize()

        GetFinalPoints(m_objPartSteel2, m_cStartSteel2, m_cEndSteel2)
        m_cDirSteel2.SetPositionFromPoints(m_cStartSteel2.X, m_cEndSteel2.X, m_cStartSteel2.Y, m_cEndSteel2.Y, m_cStartSteel2.Z, m_cEndSteel2.Z)
        m_cDirSteel2.Normalize()

        ' Needs the four point fields filled just above; it reads them rather than taking
        ' arguments.
        Dim dAngle As Double = CalcAngleBetweenSteels()

        If dAngle <> 0 Then
            Dim icSceneDoc As interop.ICApiIronCAD.IZSceneDoc = m_cIZBase.ActiveDoc
            ' Opening and closing the undo transaction are each wrapped in an empty Try, so a
            ' failure there does not stop the edit.
            Try
                icSceneDoc.StartUndoTransaction()
            Catch ex As Exception
            End Try

            ' Expressions are emptied before any branch so that later position writes act on plain
            ' values.
            Me.ClearPositionExpression(m_objPartSteel1)
            Me.ClearPositionExpression(m_objPartSteel2)

            'Se il taglio deve essere fatto sulla bisettrice dell'angolo formato 
            'dai due profilati dobbiamo utilizzare questo angolo!
            Dim cDraftAngle As Double = (180.0 - dAngle) / 2.0

            If m_iJoinMode = 0 Then
                ExtendSteelsCMD()
            ElseIf m_iJoinMode = 1 Then
                ' The Boolean result is ignored. If no face is hit, the members keep their
                ' geometry.
                ExtendSteelRespectSteelCMD(m_objPartSteel2, m_objPartSteel1)
            Else
                ExtendSteelRespectSteelCMD(m_objPartSteel1, m_objPartSteel2)
            End If

            ' Runs for every branch, whether or not a face was found.
            UpdateSteelInformations()

            Try
                icSceneDoc.EndUndoTransaction()
            Catch ex As Exception
            End Try

            ' Redraws once after the transaction closes.
            m_objPage.update()

        Else
            MessageBox.Show(My.Resources.SN_INTERSECTION_NOT_FOUND, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Chooses the routine by isOriginInTheMiddle. The two routines differ mainly in how much extra
    ''' length they add.
    ''' </summary>
    Private Sub ApplyExtend(ByVal objSteelToExtend As Object, ByVal objRefSteel As Object, ByVal ptStartRef As ICVector4d, ByVal ptEndRef As ICVector4d, ByVal vecDirRef As ICVector4d, ByVal dCutAngle As Double)

        If isOriginInTheMiddle(objSteelToExtend) Then
            ApplyExtendOriginInTheCenter(objSteelToExtend, objRefSteel, ptStartRef, ptEndRef, vecDirRef, dCutAngle)
        Else
            ApplyExtendOriginNotInCenter(objSteelToExtend, objRefSteel, ptStartRef, ptEndRef, vecDirRef, dCutAngle)
        End If


    End Sub

    ''' <summary>
    ''' Tapers and resizes one member so that its nearer end meets the reference axis at dCutAngle.
    ''' dVerifyAngle first decides which section size faces the reference. It is 0 unless the Y
    ''' axes' colinear status is 0, then 90, and it becomes the X-axis angle when both statuses are
    ''' 0. Under 45 or over 135 the sizebox length governs; otherwise the width does. The routine
    ''' then picks the extra length, adds 180 by end, mirroring and side, and writes taper plus
    ''' length.
    ''' </summary>
    Private Sub ApplyExtendOriginNotInCenter(ByVal objSteelToExtend As Object, ByVal objRefSteel As Object, ByVal ptStartRef As ICVector4d, ByVal ptEndRef As ICVector4d, ByVal vecDirRef As ICVector4d, ByVal dCutAngle As Double)

        Dim ptStartAxX As New ICVector4d
        Dim ptEndAxX As New ICVector4d


        Dim iMirrored As Integer = isShapeMirrored(objSteelToExtend)
        Dim ptStartSteel As New ICVector4d
        Dim ptEndSteel As New ICVector4d
        Dim vecDirSteel As New ICVector4d
        GetFinalPoints(objSteelToExtend, ptStartSteel, ptEndSteel)
        vecDirSteel.SetPositionFromPoints(ptStartSteel.X, ptEndSteel.X, ptStartSteel.Y, ptEndSteel.Y, ptStartSteel.Z, ptEndSteel.Z)
        vecDirSteel.Normalize()

        GetAxXPoints(objSteelToExtend, ptStartAxX, ptEndAxX)
        Dim vecXDirSteel As ICVector4d = GetXDirection(objSteelToExtend)
        Dim vecYDirSteel As ICVector4d = GetYDirection(objSteelToExtend)

        Dim vecYDirSteelRef As ICVector4d = GetYDirection(objRefSteel)
        Dim vecXDirSteelRef As ICVector4d = GetXDirection(objRefSteel)

        ' Reference direction turned into the member's plane. Its colinearity with the member's X
        ' or Y axis is tested below to choose the taper orientation.
        Dim vecDirRefInSteelSpace As ICVector4d = TransformZAxAboutSteelRef(vecDirRef, vecDirSteel)

        ' Reference first, member second. Nothing skips all changes.
        Dim ptIntersection As ICVector4d = CalcIntersection(ptStartRef, ptEndRef, ptStartSteel, ptEndSteel)

        If Not ptIntersection Is Nothing Then
            Dim iEndToTrim As Integer = GetEndToElaborate(ptIntersection, ptStartSteel, ptEndSteel)
            Dim dCutAngleOnStarSide As Double = vecDirRef.AngleBetween(vecDirSteel)
            ' A reference that is exactly parallel is ignored; otherwise the Sin below would be
            ' zero or nearly so.
            If dCutAngleOnStarSide = 0 Or dCutAngleOnStarSide = 180 Then Exit Sub

            Dim dVerifyAngle As Double = 0
            If vecYDirSteel.GetColinearStatus(vecYDirSteelRef) = 0 Then
                dVerifyAngle = 90
                If vecXDirSteel.GetColinearStatus(vecXDirSteelRef) = 0 Then
                    dVerifyAngle = vecXDirSteel.AngleBetween(vecXDirSteelRef)
                End If

            End If

            Dim icShapeRef As Object = GetIShapeSteel(objRefSteel)
            Dim icShape As Object = GetIShapeSteel(objSteelToExtend)
            Dim dLSteelRef, dWSteelRef, dHsteelRef As Double
            Dim dLSteel, dWSteel, dHsteel As Double
            Me.GetSizeBox(icShapeRef, dLSteelRef, dWSteelRef, dHsteelRef)
            Me.GetSizeBox(icShape, dLSteel, dWSteel, dHsteel)
            Dim dAddLenght As Double = 0

            If (dVerifyAngle < 45 Or dVerifyAngle > 135) Then
                ' Half the reference length over the sine of the crossing angle: length 200
                ' crossing at 30 degrees gives 100 / 0.5 = 200.
                Dim dLenghtToAdd As Double = dLSteelRef / 2 / Sin(dCutAngleOnStarSide * PI / 180)
                ' Half the member length times the tangent of the cut angle: length 100 at 45
                ' degrees gives 50. An angular member uses the full length, giving 100.
                Dim dCutSize As Double = (dLSteel / 2) * Tan(Abs(dCutAngle) * PI / 180)
                If IsSteelAngular(objSteelToExtend) Then dCutSize = dLSteel * Tan(Abs(dCutAngle) * PI / 180)
                Dim ptStartAxY As New ICVector4d
                Dim ptEndAxY As New ICVector4d
                GetAxXPoints(objRefSteel, ptStartAxY, ptEndAxY)
                ' The member axis is met with the reference line offset 10 along the reference's
                ' X. Comparing the two hits' distances from the kept end shows on which side of
                ' the reference the member comes in.
                Dim ptIntersectionOnRef As ICVector4d = CalcIntersection(ptStartSteel, ptEndSteel, ptStartAxY, ptEndAxY)
                If iEndToTrim = 0 Then
                    Dim dDist As Double = CalcPointDistance(ptEndSteel, ptIntersection)
                    Dim dDist02 As Double = CalcPointDistance(ptEndSteel, ptIntersectionOnRef)
                    ' Length is added only when the offset hit lies farther from the kept end than
                    ' the axis hit. Angular members then take a single cut size instead of a
                    ' doubled one.
                    If dDist >= dDist02 Then
                    Else
                        ' Only the start end uses the reference-based length in nonzero modes; the
                        ' other end always uses the doubled cut size.
                        If m_iJoinMode > 0 Then
                            dAddLenght = dLenghtToAdd * 2
                        Else
                            dAddLenght = dCutSize * 2
                        End If
                    End If
                    If IsSteelAngular(objSteelToExtend) Then
                        If dDist > dDist02 Then
                            dAddLenght = 0
                        Else
                            dAddLenght = dCutSize
                        End If
                    End If
                Else
                    Dim dDist01 As Double = CalcPointDistance(ptStartSteel, ptIntersection)
                    Dim dDist02 As Double = CalcPointDistance(ptStartSteel, ptIntersectionOnRef)
                    If dDist01 >= dDist02 Then
                        dAddLenght = 0
                    Else
                        dAddLenght = dCutSize * 2
                    End If
                    If IsSteelAngular(objSteelToExtend) Then
                        If dDist01 > dDist02 Then
                            dAddLenght = 0
                        Else
                            dAddLenght = dCutSize
                        End If
                    End If
                End If
                ' The cut angle is rounded to 3 decimals, so 45.0004 counts as exactly 45 and
                ' takes the third branch.
                If Round(dCutAngle, 3) > 45 Then
                    If iEndToTrim = 0 Then
                        If iMirrored = 0 Then
                            ' Start end, unmirrored: 180 is added when the member's X axis and the
                            ' converted reference direction match. Mirroring and the other end
                            ' each invert the test, and below 45 degrees the whole pattern is
                            ' inverted again.
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    Else
                        If iMirrored = 0 Then
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    End If
                ElseIf Round(dCutAngle, 3) < 45 Then
                    If iEndToTrim = 0 Then
                        If iMirrored = 0 Then
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    Else
                        If iMirrored = 0 Then
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    End If
                Else
                    'Utilizzare la bisettrice per avere la direzione corretta 
                    'da utilizzare per estendere il profilato!
                    Dim ptIntersectionWithBisector As ICVector4d = CalcIntersection(ptStartRef, ptEndRef, ptStartAxX, ptEndAxX)
                    ' At 45 degrees the side comes from geometry. The direction from the meeting
                    ' point to where the reference meets the member's X-offset line is compared
                    ' with the direction toward the reference's far end, and opposite directions
                    ' add 180.
                    Dim vecDirRefWithBisector As New ICVector4d
                    vecDirRefWithBisector.SetPositionFromPoints(ptIntersection.X, ptIntersectionWithBisector.X, ptIntersection.Y, ptIntersectionWithBisector.Y, ptIntersection.Z, ptIntersectionWithBisector.Z)
                    vecDirRefWithBisector.Normalize()
                    Dim iEndToUseForDir As Integer = GetEndToElaborate(ptIntersection, ptStartRef, ptEndRef)
                    If iEndToUseForDir = 0 Then
                        ' vecDirRef is overwritten here. Because it refers to the caller's vector
                        ' object, the caller sees the change.
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptEndRef.X, ptIntersection.Y, ptEndRef.Y, ptIntersection.Z, ptEndRef.Z)
                        vecDirRef.Normalize()
                    Else
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptStartRef.X, ptIntersection.Y, ptStartRef.Y, ptIntersection.Z, ptStartRef.Z)
                        vecDirRef.Normalize()
                    End If
                    If iEndToTrim = 0 Then
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                End If

                ' Mode 0 writes the orientation and cut angle as taper. Any other mode clears the
                ' taper and relies on length alone.
                If m_iJoinMode = 0 Then
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    Else
                        setEndTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    End If
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dAddLenght)
                Else
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, 0, 0)
                    Else
                        setEndTaperReshape(objSteelToExtend, 0, 0)
                    End If
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dAddLenght)
                End If
            Else
                ' Same formulas on the width: reference width 120 crossing at 90 degrees gives 60,
                ' and member width 80 at 30 degrees gives 40 × 0.577 ≈ 23.1.
                Dim dLenghtToAdd As Double = dWSteelRef / 2 / Sin(dCutAngleOnStarSide * PI / 180)
                Dim dCutSize As Double = (dWSteel / 2) * Tan(Abs(dCutAngle) * PI / 180)
                If IsSteelAngular(objSteelToExtend) Then dCutSize = dWSteel * Tan(Abs(dCutAngle) * PI / 180)
                Dim ptStartAxY As New ICVector4d
                Dim ptEndAxY As New ICVector4d
                GetAxYPoints(objRefSteel, ptStartAxY, ptEndAxY)
                ' Here the reference line is offset 10 along its Y instead of its X.
                Dim ptIntersectionOnRef As ICVector4d = CalcIntersection(ptStartSteel, ptEndSteel, ptStartAxY, ptEndAxY)
                If iEndToTrim = 0 Then
                    Dim dDistOnSteelToExtend As Double = CalcPointDistance(ptEndSteel, ptIntersection)
                    Dim dDistOnSteelOnRef As Double = CalcPointDistance(ptEndSteel, ptIntersectionOnRef)
                    If dDistOnSteelToExtend > dDistOnSteelOnRef Then
                        dAddLenght = dCutSize
                    Else
                        dAddLenght = dCutSize
                    End If
                    If IsSteelAngular(objSteelToExtend) Then
                        If dDistOnSteelToExtend > dDistOnSteelOnRef Then
                            dAddLenght = 0
                        Else
                            dAddLenght = dCutSize
                        End If
                    End If
                Else
                    Dim dDistOnSteelToExtend As Double = CalcPointDistance(ptStartSteel, ptIntersection)
                    Dim dDistOnSteelOnRef As Double = CalcPointDistance(ptStartSteel, ptIntersectionOnRef)
                    If dDistOnSteelToExtend > dDistOnSteelOnRef Then
                        dAddLenght = dCutSize
                    Else
                        dAddLenght = dCutSize
                    End If
                    If IsSteelAngular(objSteelToExtend) Then
                        If dDistOnSteelToExtend > dDistOnSteelOnRef Then
                            dAddLenght = 0
                        Else
                            dAddLenght = dCutSize
                        End If
                    End If
                End If
                ' The member's Y axis decides here, with no mirroring case. Above 45 degrees an
                ' opposite Y adds 180; below 45 a matching Y does.
                If Round(dCutAngle, 3) > 45 Then
                    If iEndToTrim = 0 Then
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                ElseIf Round(dCutAngle, 3) < 45 Then
                    If iEndToTrim = 0 Then
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                Else
                    'Utilizzare la bisettrice per avere la direzione corretta 
                    'da utilizzare per estendere il profilato!
                    Dim ptStartAxYSteel As New ICVector4d
                    Dim ptEndAxYSteel As New ICVector4d
                    ' The 45-degree case uses the member's Y-offset line to find the side.
                    GetAxYPoints(objSteelToExtend, ptStartAxYSteel, ptEndAxYSteel)
                    Dim ptIntersectionWithBisector As ICVector4d = CalcIntersection(ptStartRef, ptEndRef, ptStartAxYSteel, ptEndAxYSteel)
                    Dim vecDirRefWithBisector As New ICVector4d
                    vecDirRefWithBisector.SetPositionFromPoints(ptIntersection.X, ptIntersectionWithBisector.X, ptIntersection.Y, ptIntersectionWithBisector.Y, ptIntersection.Z, ptIntersectionWithBisector.Z)
                    vecDirRefWithBisector.Normalize()
                    Dim iEndToUseForDir As Integer = GetEndToElaborate(ptIntersection, ptStartRef, ptEndRef)
                    If iEndToUseForDir = 0 Then
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptEndRef.X, ptIntersection.Y, ptEndRef.Y, ptIntersection.Z, ptEndRef.Z)
                        vecDirRef.Normalize()
                    Else
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptStartRef.X, ptIntersection.Y, ptStartRef.Y, ptIntersection.Z, ptStartRef.Z)
                        vecDirRef.Normalize()
                    End If
                    ' Unlike the length branch, the two ends test opposite statuses here.
                    If iEndToTrim = 0 Then
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSSame Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                End If

                If m_iJoinMode = 0 Then
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    Else
                        setEndTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    End If
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dAddLenght)
                Else
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, 0, 0)
                    Else
                        setEndTaperReshape(objSteelToExtend, 0, 0)
                    End If
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dAddLenght)
                End If
            End If

            ' Redraws the page once the member has changed. Nothing is redrawn when the axes do
            ' not meet.
            objSteelToExtend.page.update()
        End If
    End Sub

    ''' <summary>
    ''' Same decision steps as ApplyExtendOriginNotInCenter, but with different extra length. The
    ''' cut size is always half the section size times the tangent of the cut angle, with no angular
    ''' special case. Nonzero modes add the reference half-size over the sine, minus that cut size.
    ''' Example: length 100 at 45 degrees gives a cut of 50; with reference length 200 crossing at
    ''' 90 degrees, a nonzero mode adds 100 − 50 = 50.
    ''' </summary>
    Private Sub ApplyExtendOriginInTheCenter(ByVal objSteelToExtend As Object, ByVal objRefSteel As Object, ByVal ptStartRef As ICVector4d, ByVal ptEndRef As ICVector4d, ByVal vecDirRef As ICVector4d, ByVal dCutAngle As Double)

        Dim ptStartAxX As New ICVector4d
        Dim ptEndAxX As New ICVector4d

        Dim iMirrored As Integer = isShapeMirrored(objSteelToExtend)
        Dim ptStartSteel As New ICVector4d
        Dim ptEndSteel As New ICVector4d
        Dim vecDirSteel As New ICVector4d
        GetFinalPoints(objSteelToExtend, ptStartSteel, ptEndSteel)
        vecDirSteel.SetPositionFromPoints(ptStartSteel.X, ptEndSteel.X, ptStartSteel.Y, ptEndSteel.Y, ptStartSteel.Z, ptEndSteel.Z)
        vecDirSteel.Normalize()

        GetAxXPoints(objSteelToExtend, ptStartAxX, ptEndAxX)

        Dim ptStartAxX2 As New ICVector4d
        Dim ptEndAxX2 As New ICVector4d
        GetAxXPoints(objRefSteel, ptStartAxX2, ptEndAxX2)

        Dim vecXDirSteel As ICVector4d = GetXDirection(objSteelToExtend)
        Dim vecYDirSteel As ICVector4d = GetYDirection(objSteelToExtend)
        Dim vecYDirSteelRef As ICVector4d = GetYDirection(objRefSteel)
        Dim vecXDirSteelRef As ICVector4d = GetXDirection(objRefSteel)

        Dim vecDirRefInSteelSpace As ICVector4d = TransformZAxAboutSteelRef(vecDirRef, vecDirSteel)

        Dim ptIntersection As ICVector4d = CalcIntersection(ptStartRef, ptEndRef, ptStartSteel, ptEndSteel)

        If Not ptIntersection Is Nothing Then
            Dim iEndToTrim As Integer = GetEndToElaborate(ptIntersection, ptStartSteel, ptEndSteel)
            Dim dCutAngleOnStarSide As Double = vecDirRef.AngleBetween(vecDirSteel)
            If dCutAngleOnStarSide = 0 Or dCutAngleOnStarSide = 180 Then Exit Sub

            Dim dVerifyAngle As Double = 0
            If vecYDirSteel.GetColinearStatus(vecYDirSteelRef) = 0 Then
                dVerifyAngle = 90
                If vecXDirSteel.GetColinearStatus(vecXDirSteelRef) = 0 Then
                    dVerifyAngle = vecXDirSteel.AngleBetween(vecXDirSteelRef)
                End If

            End If

            Dim icShapeRef As Object = GetIShapeSteel(objRefSteel)
            Dim icShape As Object = GetIShapeSteel(objSteelToExtend)
            Dim dLSteelRef, dWSteelRef, dHsteelRef As Double
            Dim dLSteel, dWSteel, dHsteel As Double
            Me.GetSizeBox(icShapeRef, dLSteelRef, dWSteelRef, dHsteelRef)
            Me.GetSizeBox(icShape, dLSteel, dWSteel, dHsteel)
            Dim dAddLenght As Double = 0

            If (dVerifyAngle < 45 Or dVerifyAngle > 135) Then
                Dim dLenghtToAdd As Double = dLSteelRef / 2 / Sin(dCutAngleOnStarSide * PI / 180)
                Dim dCutSize As Double = dLSteel * Tan(Abs(dCutAngle) * PI / 180)
                dCutSize = dCutSize / 2
                If m_iJoinMode <> 0 Then
                    dAddLenght = dLenghtToAdd - dCutSize
                Else
                    dAddLenght = dCutSize
                End If
                If Round(dCutAngle, 3) > 45 Then
                    If iEndToTrim = 0 Then
                        If iMirrored = 0 Then
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    Else
                        If iMirrored = 0 Then
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    End If
                ElseIf Round(dCutAngle, 3) < 45 Then
                    If iEndToTrim = 0 Then
                        If iMirrored = 0 Then
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    Else
                        If iMirrored = 0 Then
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        Else
                            If vecXDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                dVerifyAngle = dVerifyAngle + 180.0
                            End If
                        End If
                    End If
                Else
                    'Utilizzare la bisettrice per avere la direzione corretta 
                    'da utilizzare per estendere il profilato!
                    Dim ptIntersectionWithBisector As ICVector4d = CalcIntersection(ptStartRef, ptEndRef, ptStartAxX, ptEndAxX)
                    Dim vecDirRefWithBisector As New ICVector4d
                    vecDirRefWithBisector.SetPositionFromPoints(ptIntersection.X, ptIntersectionWithBisector.X, ptIntersection.Y, ptIntersectionWithBisector.Y, ptIntersection.Z, ptIntersectionWithBisector.Z)
                    vecDirRefWithBisector.Normalize()
                    Dim iEndToUseForDir As Integer = GetEndToElaborate(ptIntersection, ptStartRef, ptEndRef)
                    If iEndToUseForDir = 0 Then
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptEndRef.X, ptIntersection.Y, ptEndRef.Y, ptIntersection.Z, ptEndRef.Z)
                        vecDirRef.Normalize()
                    Else
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptStartRef.X, ptIntersection.Y, ptStartRef.Y, ptIntersection.Z, ptStartRef.Z)
                        vecDirRef.Normalize()
                    End If
                    If iEndToTrim = 0 Then
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                End If

                If m_iJoinMode = 0 Then
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    Else
                        setEndTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    End If
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dAddLenght)
                Else
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, 0, 0)
                    Else
                        setEndTaperReshape(objSteelToExtend, 0, 0)
                    End If
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dAddLenght)
                End If
            Else
                Dim dLenghtToAdd As Double = dWSteelRef / 2 / Sin(dCutAngleOnStarSide * PI / 180)
                Dim dCutSize As Double = dWSteel * Tan(Abs(dCutAngle) * PI / 180)
                dCutSize = dCutSize / 2
                If Round(dCutAngle, 3) > 45 Then
                    If iEndToTrim = 0 Then
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                ElseIf Round(dCutAngle, 3) < 45 Then
                    If iEndToTrim = 0 Then
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecYDirSteel.GetColinearStatus(vecDirRefInSteelSpace) = ICVector4d.ICColinearStatus.icCVSSame Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                Else
                    'Utilizzare la bisettrice per avere la direzione corretta 
                    'da utilizzare per estendere il profilato!
                    Dim ptStartAxYSteel As New ICVector4d
                    Dim ptEndAxYSteel As New ICVector4d
                    GetAxYPoints(objSteelToExtend, ptStartAxYSteel, ptEndAxYSteel)
                    Dim ptIntersectionWithBisector As ICVector4d = CalcIntersection(ptStartRef, ptEndRef, ptStartAxYSteel, ptEndAxYSteel)
                    Dim vecDirRefWithBisector As New ICVector4d
                    vecDirRefWithBisector.SetPositionFromPoints(ptIntersection.X, ptIntersectionWithBisector.X, ptIntersection.Y, ptIntersectionWithBisector.Y, ptIntersection.Z, ptIntersectionWithBisector.Z)
                    vecDirRefWithBisector.Normalize()
                    Dim iEndToUseForDir As Integer = GetEndToElaborate(ptIntersection, ptStartRef, ptEndRef)
                    If iEndToUseForDir = 0 Then
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptEndRef.X, ptIntersection.Y, ptEndRef.Y, ptIntersection.Z, ptEndRef.Z)
                        vecDirRef.Normalize()
                    Else
                        vecDirRef.SetPositionFromPoints(ptIntersection.X, ptStartRef.X, ptIntersection.Y, ptStartRef.Y, ptIntersection.Z, ptStartRef.Z)
                        vecDirRef.Normalize()
                    End If
                    If iEndToTrim = 0 Then
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSSame Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    Else
                        If vecDirRefWithBisector.GetColinearStatus(vecDirRef) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                            dVerifyAngle = dVerifyAngle + 180.0
                        End If
                    End If
                End If

                If m_iJoinMode = 0 Then
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    Else
                        setEndTaperReshape(objSteelToExtend, dVerifyAngle, Abs(dCutAngle))
                    End If
                    ' In the width branch the amount is passed directly: the cut size in mode 0,
                    ' otherwise the reference half-width over the sine minus the cut size.
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dCutSize)
                Else
                    If iEndToTrim = 0 Then
                        setStartTaperReshape(objSteelToExtend, 0, 0)
                    Else
                        setEndTaperReshape(objSteelToExtend, 0, 0)
                    End If
                    AdjustSteelLength(objSteelToExtend, iEndToTrim, ptStartSteel, ptEndSteel, ptIntersection, dLenghtToAdd - dCutSize)
                End If
            End If

            objSteelToExtend.page.update()
        End If
    End Sub

    ''' <summary>
    ''' Tapers each listed member to the face instead of cutting it. The angle between axis and face
    ''' normal is folded into 0 to 90 and used as the taper angle on the nearer end. The length is
    ''' set to the plane hit plus a cut size. A member whose axis is at exactly 90 degrees to the
    ''' normal, or whose ray misses, shows the not-found message once for each such member.
    ''' </summary>
    Public Sub ApplyExtendToFaceCMD()

        Dim uUtils As New UnitUtils
        ' Same in-place inch-to-millimetre conversion as ExtendSteelsToFaceCMD, with the same need
        ' for fresh inch values on each call.
        m_cFaceCtr.X = uUtils.ConvertUnits(m_objPage, m_cFaceCtr.X, UnitUtils.ICUnit.icInches, UnitUtils.ICUnit.icMillimeters)
        m_cFaceCtr.Y = uUtils.ConvertUnits(m_objPage, m_cFaceCtr.Y, UnitUtils.ICUnit.icInches, UnitUtils.ICUnit.icMillimeters)
        m_cFaceCtr.Z = uUtils.ConvertUnits(m_objPage, m_cFaceCtr.Z, UnitUtils.ICUnit.icInches, UnitUtils.ICUnit.icMillimeters)

        Dim iFaceIndex As Integer
        For iFaceIndex = 0 To m_objSteelsToExtendAtFace.Length - 1

            ' m_objPartSteel1 is reassigned on each pass, so after the loop it holds the last
            ' listed member.
            m_objPartSteel1 = m_objSteelsToExtendAtFace(iFaceIndex)

            m_cStartSteel1 = New ICVector4d
            m_cEndSteel1 = New ICVector4d
            m_cDirSteel1 = New ICVector4d
            Dim iMirrored As Integer = isShapeMirrored(m_objPartSteel1)
            GetFinalPoints(m_objPartSteel1, m_cStartSteel1, m_cEndSteel1)
            m_cDirSteel1.SetPositionFromPoints(m_cStartSteel1.X, m_cEndSteel1.X, m_cStartSteel1.Y, m_cEndSteel1.Y, m_cStartSteel1.Z, m_cEndSteel1.Z)
            m_cDirSteel1.Normalize()

            Dim vecXDirSteel As ICVector4d = GetXDirection(m_objPartSteel1)
            Dim vecYDirSteel As ICVector4d = GetYDirection(m_objPartSteel1)


            Dim vecNormalRefInSteelSpace As New ICVector4d
            ' Normal of the plane holding the axis and the face normal. If it is colinear with the
            ' member's Y axis, the tilt turns about Y and the sizebox length is used. Otherwise
            ' dVerifyAngle is 90 and the width is used.
            vecNormalRefInSteelSpace = m_cDirSteel1.Cross(m_cFaceDir)
            vecNormalRefInSteelSpace.Normalize()


            Dim dCutAngleOnSteelToCut As Double = m_cDirSteel1.AngleBetween(m_cFaceDir)
            If dCutAngleOnSteelToCut <> 90 Then

                Dim dCutAngle As Double = dCutAngleOnSteelToCut
                If dCutAngleOnSteelToCut = 90 Then dCutAngle = 0
                ' Angles over 90 are folded: 135 becomes 45.
                If dCutAngle > 90 Then dCutAngle = Abs(180 - dCutAngle)

                Dim ptIntersect As ICVector4d = FindRayPlaneIntersection(m_cStartSteel1, m_cDirSteel1, m_cFaceCtr, m_cFaceDir)

                If Not ptIntersect Is Nothing Then
                    Dim iEndToTrim As Integer = GetEndToElaborate(ptIntersect, m_cStartSteel1, m_cEndSteel1)

                    Dim icShape As Object = GetIShapeSteel(m_objPartSteel1)
                    Dim dLSteel, dWSteel, dHSteel As Double
                    GetSizeBox(icShape, dLSteel, dWSteel, dHSteel)

                    Dim dVerifyAngle As Double = 0
                    If vecNormalRefInSteelSpace.GetColinearStatus(vecYDirSteel) = ICVector4d.ICColinearStatus.icCVSNoRelation Then dVerifyAngle = 90

                    Dim dCutSize As Double = 0
                    If dVerifyAngle < 45 Or dVerifyAngle > 135 Then

                        ' Length 100 at 30 degrees gives 57.7, halved to about 28.9 when
                        ' IsDistanceToBeDivided is True.
                        dCutSize = dLSteel * Tan(Abs(dCutAngle) * PI / 180)
                        If IsDistanceToBeDivided(m_objPartSteel1) Then dCutSize = dCutSize / 2
                        ' The face normal turned into the member's plane. Its agreement with the
                        ' member's X axis, combined with end and mirroring, decides whether 180 is
                        ' added.
                        Dim vecDirFaceInSteel As ICVector4d = TransformZAxAboutSteelRef(m_cFaceDir, m_cDirSteel1)
                        If iEndToTrim = 0 Then
                            If iMirrored = 0 Then
                                If vecXDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                    ' An angular member gets no extra length on the side where the
                                    ' orientation is flipped.
                                    If IsSteelAngular(m_objPartSteel1) Then dCutSize = 0
                                End If
                            Else
                                If vecXDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSSame Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                End If
                            End If
                        Else
                            If iMirrored = 0 Then
                                If vecXDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSSame Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                    If IsSteelAngular(m_objPartSteel1) Then dCutSize = 0
                                End If
                            Else
                                If vecXDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                    If IsSteelAngular(m_objPartSteel1) Then dCutSize = 0
                                End If
                            End If
                        End If
                    Else

                        ' Same rule on the width: width 60 at 45 degrees gives 60, or 30 when
                        ' divided.
                        dCutSize = dWSteel * Tan(Abs(dCutAngle) * PI / 180)
                        If IsDistanceToBeDivided(m_objPartSteel1) Then dCutSize = dCutSize / 2
                        Dim vecDirFaceInSteel As ICVector4d = TransformZAxAboutSteelRef(m_cFaceDir, m_cDirSteel1)
                        If iEndToTrim = 0 Then
                            If iMirrored = 0 Then
                                If vecYDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSSame Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                End If
                            Else
                                If vecYDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSSame Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                End If
                            End If
                        Else
                            If iMirrored = 0 Then
                                If vecYDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSOpposite Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                    If IsSteelAngular(m_objPartSteel1) Then dCutSize = 0
                                End If
                            Else
                                If vecYDirSteel.GetColinearStatus(vecDirFaceInSteel) = ICVector4d.ICColinearStatus.icCVSSame Then
                                    dVerifyAngle = dVerifyAngle + 180.0
                                    If IsSteelAngular(m_objPartSteel1) Then dCutSize = 0
                                End If
                            End If
                        End If
                    End If

                    If iEndToTrim = 0 Then
                        setStartTaperReshape(m_objPartSteel1, dVerifyAngle, Abs(dCutAngle))
                    Else
                        setEndTaperReshape(m_objPartSteel1, dVerifyAngle, Abs(dCutAngle))
                    End If

                    ' The resize adds dCutSize past the plane hit on the tapered end.
                    AdjustSteelLength(m_objPartSteel1, iEndToTrim, m_cStartSteel1, m_cEndSteel1, ptIntersect, dCutSize)
                    m_objPartSteel1.page.update()

                Else
                    MessageBox.Show(My.Resources.SN_INTERSECTION_NOT_FOUND, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show(My.Resources.SN_INTERSECTION_NOT_FOUND, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Next

    End Sub

    ''' <summary>
    ''' True for compound shapes whose first variable component has name entry 1 equal to
    ''' CustomSteel. Also True when that entry equals Steel or starts with Profil and number entry 1
    ''' is 1–2, 5–12 or 16. Codes 3–4, 13–15, 17–19 and any other value give False, as do
    ''' non-compound shapes and shapes without variables.
    ''' </summary>
    Private Function IsDistanceToBeDivided(ByVal objShape As Object) As Boolean
        Dim bResult As Boolean = False
        If objShape.Type = IronCADCOMInterop.EyeShapeTypes.triCompoundShape Then
            If objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count > 0 Then
                Dim iVar As Object = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)
                If iVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "CustomSteel" Then
                    bResult = True
                Else
                    If iVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "Steel" Or iVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") Then
                        Select Case CInt(iVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value)
                            Case 1, 2
                                bResult = True
                            Case 3, 4
                                bResult = False
                            Case 5, 6, 7, 8, 9, 10, 11, 12
                                bResult = True
                            Case 13, 14, 15
                                bResult = False
                            Case 16
                                bResult = True
                            Case 17, 18, 19
                                bResult = False
                        End Select
                    End If
                End If
            End If
        End If
        Return bResult
    End Function
    ''' <summary>
    ''' The plane is n·x = d with d = n·posPlane, and the ray is posRay + t·vecRay, so t = (d −
    ''' n·posRay) / (n·vecRay). Returns Nothing when the absolute value of n·vecRay is at most
    ''' 0.00001. t may be negative, so a plane behind the start point is still found. Example: a
    ''' plane through (0,0,100) with normal (0,0,1) and a ray from the origin along +Z give d = 100,
    ''' t = 100, point (0,0,100).
    ''' </summary>
    Private Function FindRayPlaneIntersection(ByRef posRay As ICVector4d, ByRef vecRay As ICVector4d, _
                                        ByRef posPlane As ICVector4d, ByRef vecPlane As ICVector4d) As ICVector4d

        ' vecRay must be a unit vector.

        Dim vecPoint As ICVector4d = Nothing
        Dim dDistance As Double
        Dim denom As Double = vecPlane.Dot(vecRay)
        If Abs(denom) > 0.00001 Then

            vecPoint = New ICVector4d
            Dim d As Double = vecPlane.X * posPlane.X + vecPlane.Y * posPlane.Y + vecPlane.Z * posPlane.Z
            dDistance = -(vecPlane.Dot(posRay) - d)
            Dim t As Double = dDistance / denom
            vecPoint.SetPosition(posRay.X + vecRay.X * t, _
                                 posRay.Y + vecRay.Y * t, _
                                 posRay.Z + vecRay.Z * t)

        End If

        Return vecPoint

    End Function


    ''' <summary>
    ''' Refreshes stored data for both picked members through IPROSteels or IPROSteelsC, depending
    ''' on which test each member passes. Each call sits in its own empty Try, so one failure does
    ''' not stop the rest.
    ''' </summary>
    Private Sub UpdateSteelInformations()

        If isIPROSteel(m_objPartSteel1) Then
            Try
                Dim objSteels As IPROSteels = New IPROSteels(m_objPartSteel1)
                objSteels.updateSteelInformation(m_objPartSteel1)
            Catch ex As Exception
            End Try
        End If
        If isIPROCustomSteel(m_objPartSteel1) Then
            Try
                Dim objSteels As IPROSteelsC.IPROSteelsC = New IPROSteelsC.IPROSteelsC(m_objPartSteel1)
                objSteels.updateSteelInformation(m_objPartSteel1)
            Catch ex As Exception
            End Try
        End If
        If isIPROSteel(m_objPartSteel2) Then
            Try
                Dim objSteels As IPROSteels = New IPROSteels(m_objPartSteel2)
                objSteels.updateSteelInformation(m_objPartSteel2)
            Catch ex As Exception
            End Try
        End If
        If isIPROCustomSteel(m_objPartSteel2) Then
            Try
                Dim objSteels As IPROSteelsC.IPROSteelsC = New IPROSteelsC.IPROSteelsC(m_objPartSteel2)
                objSteels.updateSteelInformation(m_objPartSteel2)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Colours the face list green and the second member red. SetPartColor saves the original
    ''' colour only while its slot is empty, so highlighting twice keeps the first saved colour.
    ''' Errors in the list loop are swallowed, while the red step runs outside that Try.
    ''' </summary>
    Public Sub HighlightSteels()

        Try
            If Not m_objSteelsToExtendAtFace Is Nothing Then
                Dim iSteel As Integer
                For iSteel = 0 To m_objSteelsToExtendAtFace.Length - 1
                    Dim objSteelToHighlights As Object = m_objSteelsToExtendAtFace(iSteel)
                    SetPartColor(objSteelToHighlights, RGB(0, 255, 0))
                Next
            End If
        Catch ex As Exception

        End Try
        If Not m_objPartSteel2 Is Nothing Then
            SetPartColor(m_objPartSteel2, RGB(255, 0, 0))
        End If

    End Sub

    ''' <summary>
    ''' Each group is reset under its own Try. A member that was never highlighted keeps its colour,
    ''' because its saved entry is empty.
    ''' </summary>
    Public Sub ResetColorSteels()

        Try
            If Not m_objPartSteel1 Is Nothing Then ResetPartColor(m_objPartSteel1)
        Catch ex As Exception
        End Try

        Try
            If Not m_objPartSteel2 Is Nothing Then ResetPartColor(m_objPartSteel2)
        Catch ex As Exception
        End Try

        Try
            If Not m_objSteelsToExtendAtFace Is Nothing Then
                Dim iSteel As Integer
                For iSteel = 0 To m_objSteelsToExtendAtFace.Length - 1
                    Dim objSteelToHighlights As Object = m_objSteelsToExtendAtFace(iSteel)
                    ResetPartColor(objSteelToHighlights)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the reference member's shape into objSteelToCut's history as a subtract cutter,
    ''' placed where the reference sits in the scene. It is tagged "EndCut" with number entry 2 set
    ''' to iType. RemoveEndCut looks for "EndTaperCut", so it does not remove these cuts; the
    ''' caller removes the previous one through IPROSteels, whose end-cut slot they share.
    ''' </summary>
    Private Sub AddFinalCutToWindSteel(ByVal objSteelToCut As Object, ByVal objCuttingIShape As Object, ByVal iType As Object)

        Dim objTriHistory As Object = objSteelToCut.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ' InsertShape places the reference's shape in this member's history; its position is then
        ' replaced with plain values.
        Dim iCuttingIShape As Object = objTriHistory.InsertShape(objCuttingIShape)
        ClearShapeExpressionPosition(iCuttingIShape)
        Dim ipos As Object = New ICPosition
        ' ipos receives the cutter's placement re-expressed relative to the member. That placement
        ' is written back into the inserted shape's position component.
        setDrillPosition(objSteelToCut, objCuttingIShape, ipos)

        Dim objCompPos As Object = iCuttingIShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
        objCompPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Value = ipos.RotX
        objCompPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Value = ipos.RotY
        objCompPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Value = ipos.RotZ
        objCompPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Value = ipos.RotAngle
        objCompPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Value = ipos.PosX
        objCompPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Value = ipos.PosY
        objCompPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = ipos.PosZ

        Dim objCompOfShape As Object = iCuttingIShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
        objCompOfShape.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType) = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract
        Dim objVariable2 As Object = iCuttingIShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).add
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value() = "IronPRO"
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value() = "EndCut"
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value() = 0
        objVariable2.variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value() = iType
        iCuttingIShape.name = "EndCut"

    End Sub

    ''' <summary>
    ''' Re-expresses the drilling shape's placement relative to the part. The part's rotation is
    ''' undone and its anchor transform applied, both to the orientation and to the offset between
    ''' the two translations. Example: a part at (1000,0,0) with no rotation and an identity anchor,
    ''' and a cutter at (1200,50,0), give position (200,50,0).
    ''' </summary>
    Private Sub setDrillPosition(ByVal objPartToDrill As Object, ByVal objDrillingShape As Object, ByRef objPos As ICPosition)

        Dim objMtrx As ICMatrix4d = GetGlobalMtrxOfShapePos(objPartToDrill)
        Dim objAxisP As ICVector4d = Nothing
        Dim dAngle As Double
        objMtrx.GetVectorAxisAndAngle(objAxisP, dAngle)
        Dim objIntP As ICVector4d
        Dim dTranX As Double, dTranY As Double, dTranZ As Double
        objMtrx.GetTranslation(dTranX, dTranY, dTranZ)

        Dim objAncMtrx As ICMatrix4d = GetAnchorMtrx(objPartToDrill)
        Dim objAncPoint As ICVector4d = Nothing
        Dim dAncAng As Double
        objAncMtrx.GetVectorAxisAndAngle(objAncPoint, dAncAng)
        Dim dAncX As Double, dAncY As Double, dAncZ As Double
        objAncMtrx.GetTranslation(dAncX, dAncY, dAncZ)
        '**********************

        Dim objMtrxShape As ICMatrix4d = GetGlobalMtrxOfShapePos(objDrillingShape)
        Dim dX As Double, dY As Double, dZ As Double
        objMtrxShape.GetTranslation(dX, dY, dZ)

        objMtrxShape.SetRotationAboutArbitraryAxis(objAxisP, -dAngle, True)
        objMtrxShape.MultiplySelfByMatrix(GetAnchorMtrx(objPartToDrill))
        Dim dAxisX As Double, dAxisY As Double, dAxisZ As Double, dAngleF As Double
        objMtrxShape.GetAxisAndAngle(dAxisX, dAxisY, dAxisZ, dAngleF)


        objPos.RotX = dAxisX
        objPos.RotY = dAxisY
        objPos.RotZ = dAxisZ
        objPos.RotAngle = dAngleF

        '*************

        objIntP = New ICVector4d

        ' The offset from part to cutter is rotated back by the part's rotation, then by the
        ' anchor rotation, before the anchor translation is added.
        objIntP.SetPosition(dX - dTranX, dY - dTranY, dZ - dTranZ)
        objIntP.RotateAboutArbitraryAxis(objAxisP, -dAngle)
        objIntP.RotateAboutArbitraryAxis(objAncPoint, dAncAng)

        objIntP.GetPosition(dX, dY, dZ)

        objPos.PosX = dX + dAncX
        objPos.PosY = dY + dAncY
        objPos.PosZ = dZ + dAncZ


    End Sub

    ''' <summary>
    ''' Angle at the meeting point between the two members, each taken from the meeting point toward
    ''' the member's farther end. It reads the four point fields, so ApplyExtendCmd must fill them
    ''' first. Returns 0 when the axes do not meet. Example: an L corner gives 90, and two members
    ''' forming a V 60 degrees apart give 60.
    ''' </summary>
    Private Function CalcAngleBetweenSteels() As Double

        Dim vecOfSteel01 As New ICVector4d
        Dim vecOfSteel02 As New ICVector4d
        Dim dAngle As Double = 0

        Dim ptInt As ICVector4d = CalcIntersection(m_cStartSteel1, m_cEndSteel1, m_cStartSteel2, m_cEndSteel2)
        If ptInt Is Nothing Then
            Return dAngle
        End If
        Dim iEndToUseForDir01 As Integer = GetEndToElaborate(ptInt, m_cStartSteel1, m_cEndSteel1)
        If iEndToUseForDir01 = 0 Then
            vecOfSteel01.SetPositionFromPoints(ptInt.X, m_cEndSteel1.X, ptInt.Y, m_cEndSteel1.Y, ptInt.Z, m_cEndSteel1.Z)
            vecOfSteel01.Normalize()
        Else
            vecOfSteel01.SetPositionFromPoints(ptInt.X, m_cStartSteel1.X, ptInt.Y, m_cStartSteel1.Y, ptInt.Z, m_cStartSteel1.Z)
            vecOfSteel01.Normalize()
        End If

        Dim iEndToUseForDir02 As Integer = GetEndToElaborate(ptInt, m_cStartSteel2, m_cEndSteel2)
        If iEndToUseForDir02 = 0 Then
            vecOfSteel02.SetPositionFromPoints(ptInt.X, m_cEndSteel2.X, ptInt.Y, m_cEndSteel2.Y, ptInt.Z, m_cEndSteel2.Z)
            vecOfSteel02.Normalize()
        Else
            vecOfSteel02.SetPositionFromPoints(ptInt.X, m_cStartSteel2.X, ptInt.Y, m_cStartSteel2.Y, ptInt.Z, m_cStartSteel2.Z)
            vecOfSteel02.Normalize()

        End If
        dAngle = vecOfSteel01.AngleBetween(vecOfSteel02)
        Return dAngle

    End Function

    ''' <summary>
    ''' Resizes the member's main extrude so that the trimmed end lies dDist beyond the meeting
    ''' point. For end 0 the member is moved to the meeting point in its parent's frame, the extrude
    ''' is shifted −dDist along Z, and the height becomes distance(meeting point, end) + dDist. For
    ''' end 1 only the height changes, to distance(start, meeting point) + dDist. Example: axis
    ''' (0,0,0) to (0,0,1000), meeting at (0,0,1200), dDist 50, end 1 gives height 1250.
    ''' </summary>
    Private Sub AdjustSteelLength(ByVal objSteelPart As Object, ByVal iEndToTrim As Integer, ByVal cStartSteel As ICVector4d, ByVal cEndSteel As ICVector4d, ByVal cIntPoint As ICVector4d, ByVal dDist As Double)

        Dim ipE1 As Object = GetIShapeSteel(objSteelPart)

        If ipE1 Is Nothing Then Exit Sub

        If iEndToTrim = 0 Then
            ' Start-end case: meeting at (0,0,−100) with dDist 50 gives height 1100 + 50 = 1150,
            ' with the extrude 50 back along Z.
            Dim ptInt As ICVector4d = convertPointToParent(objSteelPart, cIntPoint)
            Dim dLen As Double = CalcPointDistance(cIntPoint, cEndSteel)
            Dim icPos As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            icPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = -dDist
            SetShapePosition(objSteelPart, ptInt.X, ptInt.Y, ptInt.Z)
            SetShapeAnchorPosition(objSteelPart, 0, 0, 0)
            Dim icSizebox As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
            icSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value() = dLen + dDist
        Else
            Dim dLen02 As Double = CalcPointDistance(cStartSteel, cIntPoint)
            Dim icPos As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            dLen02 = dLen02 + dDist
            Dim icSizebox As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
            icSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value() = dLen02
        End If

    End Sub

    ''' <summary>
    ''' Runs AdjustSteelLength after moving the meeting point along the start-to-end axis. For end 0
    ''' it moves forward by the StartToll setting; for end 1 it moves backward by EndToll. Both are
    ''' read from the stored application settings with 0 as default. The point passed in is moved in
    ''' place, so the caller's point changes too.
    ''' </summary>
    Private Sub AdjustSteelLengthWithTolerance(ByVal objSteelPart As Object, ByVal iEndToTrim As Integer, ByVal cStartSteel As ICVector4d, ByVal cEndSteel As ICVector4d, ByVal cIntPoint As ICVector4d, ByVal dDist As Double)

        Dim ipE1 As Object = GetIShapeSteel(objSteelPart)

        If ipE1 Is Nothing Then Exit Sub

        Dim vecDirSteel As New ICVector4d
        vecDirSteel.SetPositionFromPoints(cStartSteel.X, cEndSteel.X, cStartSteel.Y, cEndSteel.Y, cStartSteel.Z, cEndSteel.Z)
        vecDirSteel.Normalize()
        If iEndToTrim = 0 Then
            ' Val turns a non-numeric stored setting into 0. Example: StartToll 5 moves the point
            ' 5 toward the end, making the member 5 shorter.
            Dim dStartToll As Double = Val(GetSetting("IronPROXT-Steels", "Dialog", "StartToll", 0))
            cIntPoint.MoveAlongVector(vecDirSteel, dStartToll)
        Else
            Dim dEndToll As Double = Val(GetSetting("IronPROXT-Steels", "Dialog", "EndToll", 0))
            cIntPoint.MoveAlongVector(vecDirSteel, -dEndToll)
        End If
        If iEndToTrim = 0 Then
            Dim ptInt As ICVector4d = convertPointToParent(objSteelPart, cIntPoint)
            Dim dLen As Double = CalcPointDistance(cIntPoint, cEndSteel)
            Dim icPos As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            icPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = -dDist
            SetShapePosition(objSteelPart, ptInt.X, ptInt.Y, ptInt.Z)
            SetShapeAnchorPosition(objSteelPart, 0, 0, 0)
            Dim icSizebox As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
            icSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value() = dLen + dDist
        Else
            Dim dLen02 As Double = CalcPointDistance(cStartSteel, cIntPoint)
            Dim icPos As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            dLen02 = dLen02 + dDist
            Dim icSizebox As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
            icSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value() = dLen02
        End If

    End Sub

    ''' <summary>
    ''' Collects the sizebox-to-parent transforms from the member's parent up the chain until a
    ''' shape with SystemID 0 is reached. It then applies their inverses from the top down, so a
    ''' point given at the top of the chain ends up in the frame of the member's parent. The stored
    ''' matrices are inverted in place.
    ''' </summary>
    Private Function convertPointToParent(ByVal objSteelPart As Object, ByVal cIntPoint As ICVector4d) As ICVector4d

        Dim cResultPoint As New ICVector4d
        cResultPoint.Copy(cIntPoint)

        Dim icShape As New ICShape
        Dim icMtrx01, icMtrx02 As ICMatrix4d

        Dim scUtility As New SceneUtils
        Dim objParent As Object
        Dim objCollMtrx As New ArrayList
        objParent = scUtility.GetShapeParent(objSteelPart)
        icShape.Shape = objParent
        icMtrx01 = icShape.SizeboxToParentTransform
        objCollMtrx.Add(icMtrx01)
        Do
            ' The top shape's transform is taken too before the loop ends, because the condition
            ' is tested after adding.
            If objParent.SystemID <> 0 Then
                objParent = scUtility.GetShapeParent(objParent)
                icShape.Shape = objParent
            End If
            icMtrx02 = icShape.SizeboxToParentTransform
            objCollMtrx.Add(icMtrx02)
        Loop While objParent.SystemID <> 0
        scUtility = Nothing
        icShape = Nothing

        For i As Integer = objCollMtrx.Count - 1 To 0 Step -1
            Dim oMtrx As ICMatrix4d = objCollMtrx.Item(i)
            oMtrx.invert()
            cResultPoint = oMtrx.MultiplyByPoint(cResultPoint)
        Next

        Return cResultPoint

    End Function

    ''' <summary>
    ''' Returns the first unsuppressed extrude in the member's history whose sizebox height exceeds
    ''' 1 in magnitude, skipping tiny extrudes. If none qualifies, the loop ends on the last history
    ''' shape, which is returned whatever its type. An empty history gives Nothing.
    ''' </summary>
    Private Function GetIShapeSteel(ByVal objShapeSteel As Object) As Object

        Dim icShape As Object = Nothing
        Dim iCount As Integer
        iCount = objShapeSteel.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
        For i As Integer = 1 To iCount
            icShape = objShapeSteel.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
            If icShape.suppressed = False And icShape.type = IronCADCOMInterop.EyeShapeTypes.triExtrudeShape Then
                Dim objSizebox As Object = icShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
                Dim dL As Double = objSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value
                If Math.Abs(dL) > 1 Then
                    Exit For
                End If
            End If
        Next

        Return icShape

    End Function

    ''' <summary>
    ''' 0 when the point is strictly nearer the start, else 1, so a point midway gives 1. Example:
    ''' axis (0,0,0) to (0,0,1000) and point (0,0,−30) give 30 &lt; 1030, so 0.
    ''' </summary>
    Private Function GetEndToElaborate(ByVal ptIntersection As ICVector4d, ByVal ptStartSteel As ICVector4d, ByVal ptEndSteel As ICVector4d) As Integer

        Dim dDist01 As Double = CalcPointDistance(ptIntersection, ptStartSteel)
        Dim dDist02 As Double = CalcPointDistance(ptIntersection, ptEndSteel)
        If dDist01 < dDist02 Then
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Returns a point, not a vector. It is the midpoint of two points 10 units from the meeting
    ''' point, each along its member's axis pointing from the nearer end into the member. Example: a
    ''' meeting point at the origin with axes along +X and +Y gives points (10,0,0) and (0,10,0),
    ''' result (5,5,0).
    ''' </summary>
    Private Function CalcBisector(ByVal cStart1 As ICVector4d, ByVal cEnd1 As ICVector4d, _
                                  ByVal cStart2 As ICVector4d, ByVal cEnd2 As ICVector4d, _
                                  ByVal cIntersection As ICVector4d) As ICVector4d
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Calcolo direzione 01                                  '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim cDirection01 As New ICVector4d
        Dim cDirection02 As New ICVector4d
        If GetEndToElaborate(cIntersection, cStart1, cEnd1) = 0 Then
            cDirection01.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        Else
            cDirection01.SetPositionFromPoints(cEnd1.X, cStart1.X, cEnd1.Y, cStart1.Y, cEnd1.Z, cStart1.Z)
        End If

        cDirection01.Normalize()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Calcolo direzione 02                                  '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If GetEndToElaborate(cIntersection, cStart2, cEnd2) = 0 Then
            cDirection02.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        Else
            cDirection02.SetPositionFromPoints(cEnd2.X, cStart2.X, cEnd2.Y, cStart2.Y, cEnd2.Z, cStart2.Z)
        End If

        cDirection02.Normalize()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Aggiunta dell'esistenza del primo punto per la bisez. '
        'Bisogna creare un punto anche nella direzione        '
        '    equivalente della seconda direzione.            '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim cPoint01 As New ICVector4d
        Dim cPoint02 As New ICVector4d
        cPoint01.Copy(cIntersection)
        cPoint02.Copy(cIntersection)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        cPoint01.MoveAlongVector(cDirection01, 10)
        cPoint02.MoveAlongVector(cDirection02, 10)

        Dim cNewMiddlePoint As New ICVector4d
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        cNewMiddlePoint.SetPosition((cPoint01.X + cPoint02.X) / 2, _
                                    (cPoint01.Y + cPoint02.Y) / 2, _
                                    (cPoint01.Z + cPoint02.Z) / 2)

        Return cNewMiddlePoint

    End Function

    ''' <summary>
    ''' Point 10 units from the meeting point along the normalized cross product of the two
    ''' start-to-end directions. Axes along +X then +Y meeting at the origin give (0,0,10). Parallel
    ''' axes give a zero cross product.
    ''' </summary>
    Private Function CalcNormal(ByVal cStart1 As ICVector4d, ByVal cEnd1 As ICVector4d, _
                                ByVal cStart2 As ICVector4d, ByVal cEnd2 As ICVector4d, _
                                ByVal cIntersection As ICVector4d) As ICVector4d
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Calcolo direzione 01                                    '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim cDirection01 As New ICVector4d
        Dim cDirection02 As New ICVector4d
        Dim cDirectionNormal As New ICVector4d

        cDirection01.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        cDirection01.Normalize()

        cDirection02.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        cDirection02.Normalize()

        cDirectionNormal = cDirection01.Cross(cDirection02)
        cDirectionNormal.Normalize()

        Dim cPoint01 As New ICVector4d
        cPoint01.Copy(cIntersection)
        cPoint01.MoveAlongVector(cDirectionNormal, 10)

        Return cPoint01

    End Function

    Private Function CalcIntersection(ByVal cStart1 As ICVector4d, ByVal cEnd1 As ICVector4d, _
                                      ByVal cStart2 As ICVector4d, ByVal cEnd2 As ICVector4d) As ICVector4d
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Calcolo direzione 01                                  '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim cDirection01 As New ICVector4d
        Dim cDirection02 As New ICVector4d
        cDirection01.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        cDirection01.Normalize()
        cDirection02.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        cDirection02.Normalize()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Trova l'intersezione tra le due linee
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim cpGlobalZero As New ICVector4d
        Dim cpGlobalZAxis As New ICVector4d
        cpGlobalZero.SetPosition(0, 0, 0)
        cpGlobalZAxis.SetPosition(0, 0, 1)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim cNormalVector As ICVector4d = cDirection01.Cross(cDirection02)
        cNormalVector.Normalize()
        '****************************************
        Dim cAxis As New ICVector4d
        Dim dAngle As Double
        Dim icMatrix01 As New ICMatrix4d
        ' Inverted below, this matrix takes both lines into a frame where each keeps a constant Z,
        ' since both are perpendicular to the normal.
        icMatrix01.SetRotationFromPtAndVecToPtAndVec(cpGlobalZero, cpGlobalZAxis, cStart2, cNormalVector)
        icMatrix01.GetVectorAxisAndAngle(cAxis, dAngle)
        '******************************************************************
        Dim cP1NewParent As New ICVector4d
        Dim cP2NewParent As New ICVector4d
        Dim cP3NewParent As New ICVector4d
        Dim cP4NewParent As New ICVector4d
        cP1NewParent.Copy(cStart1)
        cP2NewParent.Copy(cStart2)
        cP3NewParent.Copy(cEnd1)
        cP4NewParent.Copy(cEnd2)
        '******************************************************************
        icMatrix01.Invert()
        cP1NewParent = icMatrix01.MultiplyByPoint(cP1NewParent)
        cP2NewParent = icMatrix01.MultiplyByPoint(cP2NewParent)
        cP3NewParent = icMatrix01.MultiplyByPoint(cP3NewParent)
        cP4NewParent = icMatrix01.MultiplyByPoint(cP4NewParent)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim d As Double = (cP3NewParent.Y - cP1NewParent.Y) * (cP4NewParent.X - cP2NewParent.X) - _
                          (cP3NewParent.X - cP1NewParent.X) * (cP4NewParent.Y - cP2NewParent.Y)
        Dim udot As Double = (cP3NewParent.X - cP1NewParent.X) * (cP2NewParent.Y - cP1NewParent.Y) - _
                             (cP3NewParent.Y - cP1NewParent.Y) * (cP2NewParent.X - cP1NewParent.X)
        Dim vdot As Double = (cP4NewParent.X - cP2NewParent.X) * (cP2NewParent.Y - cP1NewParent.Y) - _
                             (cP4NewParent.Y - cP2NewParent.Y) * (cP2NewParent.X - cP1NewParent.X)

        If (d = 0) Then
            'Segments are parallel
            If (udot = 0 AndAlso vdot = 0) Then
                ' Segments are coincident
                Return Nothing
            Else
                'No intersection on the plane
                Return Nothing
            End If
        Else
            Try
                Dim ua As Double = udot / d
                Dim ub As Double = vdot / d
                'With in the segments
                Dim ptNewCord As New ICVector4d
                ptNewCord.X = cP2NewParent.X + ua * (cP4NewParent.X - cP2NewParent.X)
                ptNewCord.Y = cP2NewParent.Y + ua * (cP4NewParent.Y - cP2NewParent.Y)
                ptNewCord.Z = cP1NewParent.Z
                'Return the new coord
                icMatrix01.Invert()
                ptNewCord = icMatrix01.MultiplyByPoint(ptNewCord)
                Return ptNewCord
            Catch ex As Exception
                Return Nothing
            End Try

        End If

    End Function

    ''' <summary>
    ''' Axis end points of the member: local (0,0,z) and (0,0,z + length), mapped by
    ''' GetGlobalMtrxOfShape. Here z is the main extrude's Z position and the length comes from
    ''' getSizeboxLenghtOfComponent. The ByRef arguments are replaced by the results of
    ''' MultiplyByPoint.
    ''' </summary>
    Private Sub GetFinalPoints(ByVal objShapeSteel As Object, ByRef cVecStart As ICVector4d, ByRef cVecEnd As ICVector4d)
        Dim dX, dY, dZ As Double
        Dim icShape As Object = GetIShapeSteel(objShapeSteel)
        GetShapePosition(icShape, dX, dY, dZ)
        Dim icMatrix01 As ICMatrix4d
        icMatrix01 = GetGlobalMtrxOfShape(objShapeSteel)
        cVecStart.SetPosition(0, 0, dZ)
        cVecEnd.SetPosition(0, 0, (dZ + getSizeboxLenghtOfComponent(objShapeSteel)))
        cVecStart = icMatrix01.MultiplyByPoint(cVecStart)
        cVecEnd = icMatrix01.MultiplyByPoint(cVecEnd)
    End Sub

    ''' <summary>
    ''' Same line shifted 10 along the member's local X, parallel to its axis. It serves as a second
    ''' line to tell on which side of it another member meets.
    ''' </summary>
    Private Sub GetAxXPoints(ByVal objShapeSteel As Object, ByRef cVecStart As ICVector4d, ByRef cVecEnd As ICVector4d)
        Dim dX, dY, dZ As Double
        Dim icShape As Object = GetIShapeSteel(objShapeSteel)
        GetShapePosition(icShape, dX, dY, dZ)
        Dim icMatrix01 As ICMatrix4d
        icMatrix01 = GetGlobalMtrxOfShape(objShapeSteel)
        cVecStart.SetPosition(10, 0, dZ)
        cVecEnd.SetPosition(10, 0, (dZ + getSizeboxLenghtOfComponent(objShapeSteel)))
        cVecStart = icMatrix01.MultiplyByPoint(cVecStart)
        cVecEnd = icMatrix01.MultiplyByPoint(cVecEnd)

    End Sub

    ''' <summary>
    ''' Like GetAxXPoints, but shifted 10 along local Y instead.
    ''' </summary>
    Private Sub GetAxYPoints(ByVal objShapeSteel As Object, ByRef cVecStart As ICVector4d, ByRef cVecEnd As ICVector4d)
        Dim dX, dY, dZ As Double
        Dim icShape As Object = GetIShapeSteel(objShapeSteel)
        GetShapePosition(icShape, dX, dY, dZ)
        Dim icMatrix01 As ICMatrix4d
        icMatrix01 = GetGlobalMtrxOfShape(objShapeSteel)
        cVecStart.SetPosition(0, 10, dZ)
        cVecEnd.SetPosition(0, 10, (dZ + getSizeboxLenghtOfComponent(objShapeSteel)))
        cVecStart = icMatrix01.MultiplyByPoint(cVecStart)
        cVecEnd = icMatrix01.MultiplyByPoint(cVecEnd)
    End Sub

    ''' <summary>
    ''' Height is the run along the member's axis, which AdjustSteelLength rewrites. Length and
    ''' width are the section sizes the ApplyExtend routines use.
    ''' </summary>
    Private Sub GetSizeBox(ByVal objISHape As Object, ByRef dl As Double, ByRef dW As Double, ByRef dH As Double)

        Dim objSizebox As Object = objISHape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        dl = objSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triLength).Value
        dW = objSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triWidth).Value
        dH = objSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value

    End Sub

    ''' <summary>
    ''' Writes the negated angle, the orientation and face-extreme flag 1 into the bottom draft of
    ''' the sweep of every shape from GetIShapeSteels, updating each one. Passing 0, 0 clears the
    ''' taper. The loop stops at the first Nothing entry.
    ''' </summary>
    Private Sub setStartTaperReshape(ByVal objPart As Object, ByVal iOrientation As Double, ByVal dAngle As Double)

        Dim ipE1 As Object = Nothing

        If objPart Is Nothing Then Exit Sub

        Dim objAllIShapes As ArrayList = GetIShapeSteels(objPart)
        Dim iCount As Integer = objAllIShapes.Count - 1
        For i As Integer = 0 To iCount
            ipE1 = objAllIShapes.Item(i)
            If ipE1 Is Nothing Then Exit Sub

            '*********************************
            Dim objSweep As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).item(1)
            objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneBottom).Value = -dAngle
            objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientBottom).Value = iOrientation
            objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triFaceExtremeForBottomTaper).Value = 1
            ipE1.update()
        Next

    End Sub

    ''' <summary>
    ''' Same as setStartTaperReshape but on the top draft values, and without per-shape updates;
    ''' each caller updates the member or page afterwards.
    ''' </summary>
    Private Sub setEndTaperReshape(ByVal objPart As Object, ByVal iOrientation As Double, ByVal dAngle As Double)
        Dim ipE1 As Object = Nothing

        If objPart Is Nothing Then Exit Sub

        Dim objAllIShapes As ArrayList = GetIShapeSteels(objPart)
        Dim iCount As Integer = objAllIShapes.Count - 1
        For i As Integer = 0 To iCount
            ipE1 = objAllIShapes.Item(i)
            If ipE1 Is Nothing Then Exit Sub

            '*********************************
            Dim objSweep As Object = ipE1.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).item(1)
            objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneTop).Value = -dAngle
            objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientTop).Value = iOrientation
            objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triFaceExtremeForTopTaper).Value = 1
        Next

    End Sub

    ''' <summary>
    ''' Saves the current surface colour as text in name entry 5 of the member's first variable
    ''' component, then applies iColor, but only while that entry is empty. RGB puts red in the low
    ''' byte: RGB(255,0,0) is 255 and RGB(0,255,0) is 65280.
    ''' </summary>
    Private Sub SetPartColor(ByVal objPart As Object, ByVal iColor As Integer)
        '******************************************
        Dim icfinish As Object = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triShapeFinish).item(1)
        Dim icSurface As Object = icfinish.SurfaceFinish
        '******************************************
        Dim objVar As Object = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).item(1)
        If objVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 5).Value = "" Then
            objVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 5).Value = icSurface.SurfaceColor.ToString
            icSurface.SurfaceColor = iColor
            objPart.update()
            objPart.page.update()
        End If
    End Sub

    ''' <summary>
    ''' Restores the colour saved by SetPartColor and empties the entry. Any saved numeric value,
    ''' 0 included, is written back; an empty or non-numeric entry leaves the colour as it is.
    ''' </summary>
    Private Sub ResetPartColor(ByVal objPart As Object)
        '******************************************
        Dim icfinish As Object = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triShapeFinish).item(1)
        Dim icSurface As Object = icfinish.SurfaceFinish
        '******************************************
        Dim objVar As Object = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).item(1)
        Dim sColor As String = CStr(objVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 5).Value)
        Dim iColor As Integer = Val(sColor)
        objVar.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 5).Value = ""
        If IsNumeric(sColor) Then
            icSurface.SurfaceColor = iColor
        End If
        objPart.update()
        objPart.page.update()
    End Sub

    ''' <summary>
    ''' Turns unit X by the axis and angle of the member's matrix. Translation is ignored, so the
    ''' result is a direction.
    ''' </summary>
    Private Function GetXDirection(ByVal objShapeSteel As Object) As ICVector4d
        Dim cResultPoint As New ICVector4d
        Dim cPoint As New ICVector4d
        Dim icMatrix As ICMatrix4d = GetGlobalMtrxOfShape(objShapeSteel)
        Dim dAngle As Double
        Dim cAxis As New ICVector4d

        icMatrix.GetVectorAxisAndAngle(cAxis, dAngle)
        cPoint.SetPosition(1, 0, 0)
        cPoint.RotateAboutArbitraryAxis(cAxis, dAngle)
        Return cPoint

    End Function

    ''' <summary>
    ''' Same as GetXDirection, but with unit Y.
    ''' </summary>
    Private Function GetYDirection(ByVal objShapeSteel As Object) As ICVector4d
        Dim cResultPoint As New ICVector4d
        Dim cPoint As New ICVector4d
        Dim icMatrix As ICMatrix4d = GetGlobalMtrxOfShape(objShapeSteel)
        Dim dAngle As Double
        Dim cAxis As New ICVector4d

        icMatrix.GetVectorAxisAndAngle(cAxis, dAngle)
        cPoint.SetPosition(0, 1, 0)
        cPoint.RotateAboutArbitraryAxis(cAxis, dAngle)
        Return cPoint

    End Function

    ''' <summary>
    ''' Turns the reference direction about ref × steel by (angle − 90), after raising angles under
    ''' 90 by 180, so the result stays in the plane of both directions. Example: directions 60
    ''' degrees apart give 240 and a 150-degree turn; 120 degrees apart give a 30-degree turn.
    ''' </summary>
    Private Function TransformZAxAboutSteelRef(ByVal VecDirRef As ICVector4d, ByVal VecDirSteel As ICVector4d) As ICVector4d


        Dim dAngle As Double = VecDirRef.AngleBetween(VecDirSteel)
        If dAngle < 90 Then dAngle = dAngle + 180
        Dim vecRot As ICVector4d = VecDirRef.Cross(VecDirSteel)
        vecRot.Normalize()
        Dim cResultDir As New ICVector4d
        cResultDir.Copy(VecDirRef)
        cResultDir.RotateAboutArbitraryAxis(vecRot, dAngle - 90)

        Return cResultDir


    End Function

    ''' <summary>
    ''' Reads position and rotation first, empties the expressions on all seven position variables,
    ''' then writes the values back. The shape therefore stays where it is but no longer follows a
    ''' formula.
    ''' </summary>
    Private Sub ClearPositionExpression(ByVal shape As Object)

        Dim dX1, dY1, dZ1 As Double
        GetShapePosition(shape, dX1, dY1, dZ1)
        Dim dRotX As Double, dRotY As Double, dRotZ As Double, dRotA As Double
        GetShapeRotation(shape, dRotX, dRotY, dRotZ, dRotA)
        Dim objPos As Object = shape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
        objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).expression = ""
        objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).expression = ""
        objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).expression = ""
        objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Expression = ""
        objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Expression = ""
        objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Expression = ""
        objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Expression = ""
        '***********************************

        SetShapePosition(shape, dX1, dY1, dZ1)
        SetShapeRotation(shape, dRotX, dRotY, dRotZ, dRotA)

    End Sub
End Class
