' Splits a steel profile part in two at a picked point. CutSteelElement can be reached through
' StartCutSteelCMD from a drag-drop hook or called directly with a part and a point. It projects
' the point onto the profile axis and ray-tests from it toward both ends to find other elements
' touching the profile. It then makes two copies of the original element: the first is shortened
' to end at the cut, and the second is moved to the cut and shortened to reach the old end. The
' attachment expressions of the found elements are re-pointed to the new parts, and only then is
' the original removed. The axis points, direction and size values live in fields that
' CutSteelElement fills before calling CalcIntersection, so the helpers that read them only work
' inside that sequence.
Imports IC_ICAOCommon = ICAOCommon
Imports IC_ICOMI = IronCADCOMInterop
Imports IC_ICApiIC = Interop.ICApiIronCAD

<System.Runtime.InteropServices.ProgId("Profilati.IPROCut")>
Public Class IPROCut
    ''' <summary>
    ''' Application object taken from the hook or from the part; used only to reach the base API
    ''' object.
    ''' </summary>
    Private m_objICApp As Object
    ''' <summary>
    ''' Page used for unit conversions, for turning IZElements back into part objects and for the
    ''' final refresh.
    ''' </summary>
    Private m_objPage As Object
    ''' <summary>
    ''' Obtained from ZIronCADApp, falling back to ZInovateApp when the first cast throws or leaves
    ''' Nothing; it is also cast to IZMathUtility and supplies ActiveDoc for ray tests.
    ''' </summary>
    Private m_cIZBase As IC_ICApiIC.IZBaseApp
    ''' <summary>
    ''' Cleared to Nothing once a cut finishes.
    ''' </summary>
    Private m_objTShapeSelSteel As Object 'Original One
    ''' <summary>
    ''' IZElement view of the selected part; it is copied to create the new pieces and removed at
    ''' the end.
    ''' </summary>
    Private m_cIZSelSteelElm As IC_ICApiIC.IZElement
    ''' <summary>
    ''' Holds the two copies from CreateCopies: index 0 becomes the piece from the start to the cut,
    ''' index 1 the piece from the cut to the end. It stays set after the cut so callers can read it
    ''' through NewElements.
    ''' </summary>
    Private m_cNewElms As System.Array
    ''' <summary>
    ''' Filled by GetSizeBox with the size box Length, Width and Height in that order, so m_dblLen
    ''' is the extrusion length along local Z and m_dblW2 later becomes the ray search radius.
    ''' GetFinalPoints reads m_dblLen, so GetSizeBox must run first.
    ''' </summary>
    Private m_dblW1 As Double, m_dblW2 As Double, m_dblLen As Double = 0
    ''' <summary>
    ''' Axis start, the shape's local origin mapped through the shape's matrix (GetMtrxOfShape); the
    ''' cut point is measured from here.
    ''' </summary>
    Private m_cPtStart As IC_ICAOCommon.ICVector4d
    ''' <summary>
    ''' Axis end, local (0,0,m_dblLen) mapped through the same matrix.
    ''' </summary>
    Private m_cPtEnd As IC_ICAOCommon.ICVector4d
    ''' <summary>
    ''' Unit vector from m_cPtStart toward m_cPtEnd; CalcIntersection measures angles against it and
    ''' moves along it.
    ''' </summary>
    Private m_cPtDir As IC_ICAOCommon.ICVector4d

    Public ReadOnly Property NewElements As System.Array
        Get
            ' Nothing until a cut has completed in this instance.
            Return m_cNewElms 'Gives the new elements
        End Get
    End Property

    ''' <summary>
    ''' Does nothing unless the hook reports a hit element. The hit point is first brought through
    ''' the fastener parent matrix and then handed to CutSteelElement together with the hit part.
    ''' </summary>
    Public Sub StartCutSteelCMD(ByVal pDragDropHook As Object)
        m_objICApp = pDragDropHook.application
        m_objPage = pDragDropHook.page
        ' Each cast is wrapped separately so a failing first attempt still lets the fallback run.
        Try : m_cIZBase = CType(m_objICApp.ZIronCADApp, IC_ICApiIC.IZBaseApp) : Catch ex As Exception : End Try
        Try
            If m_cIZBase Is Nothing Then m_cIZBase = CType(m_objICApp.ZInovateApp, IC_ICApiIC.IZBaseApp)
        Catch ex As Exception
        End Try


        m_cIZSelSteelElm = Nothing
        If (Not pDragDropHook.HitElement Is Nothing) Then
            ' Row-major 4x4 buffer that GetFastenerParent fills; if that call throws, the array
            ' keeps its initial values and is still used.
            Dim dBlockMatx(0 To 15) As Double
            Dim cFstBlockMtx As New IC_ICAOCommon.ICMatrix4d
            Try : Call pDragDropHook.GetFastenerParent(dBlockMatx) : Catch ex As Exception : End Try

            ' The translation row is converted to small distance units here, so it matches the
            ' units of the pick point coordinates.
            cFstBlockMtx = GetMatrix4dFromArray(dBlockMatx, pDragDropHook.Page)
            Dim dPickX As Double = pDragDropHook.HitElement.PickPointX
            Dim dPickY As Double = pDragDropHook.HitElement.PickPointY
            Dim dPickZ As Double = pDragDropHook.HitElement.PickPointZ
            Dim pHitPt As New IC_ICAOCommon.ICVector4d
            pHitPt.SetPosition(dPickX, dPickY, dPickZ)
            ' The pick point is transformed by the parent block matrix before CutSteelElement uses
            ' it.
            pHitPt = cFstBlockMtx.MultiplyByPoint(pHitPt)
            ' The part returned by the hit element is the object that gets cut.
            m_objTShapeSelSteel = pDragDropHook.HitElement.part(True)
            Call CutSteelElement(m_objTShapeSelSteel, pHitPt)
        End If
    End Sub

    ''' <summary>
    ''' Re-derives application, page and base API from the part itself, so the method works without
    ''' the hook. Nothing changes unless isAnIronPROSteel accepts the part's shape.
    ''' </summary>
    Public Sub CutSteelElement(ByVal objTShapeSteel As Object, ByVal cPntSel As IC_ICAOCommon.ICVector4d)
        m_objICApp = objTShapeSteel.application
        m_objPage = objTShapeSteel.instanceshape.page
        Try : m_cIZBase = CType(m_objICApp.ZIronCADApp, IC_ICApiIC.IZBaseApp) : Catch ex As Exception : End Try
        Try
            If m_cIZBase Is Nothing Then m_cIZBase = CType(m_objICApp.ZInovateApp, IC_ICApiIC.IZBaseApp)
        Catch ex As Exception
        End Try

        m_objTShapeSelSteel = objTShapeSteel
        If isAnIronPROSteel(m_objTShapeSelSteel.instanceshape) Then
            m_cIZSelSteelElm = XFormTShapeToIZElement(m_cIZBase.ActiveDoc, m_objTShapeSelSteel)
            Dim strX As String = "", strY As String = "", strZ As String = ""
            Dim strRotX As String = "", strRotY As String = "", strRotZ As String = ""
            Dim strRotAngle As String = ""

            ' Saves the original's position expressions so the first copy can keep the same
            ' parametric placement. The result is True when any of the six coordinate or axis
            ' expressions is non-empty.
            Dim bAriaDefined As Boolean = GetShapePositionExpression(m_objTShapeSelSteel.instanceshape, _
                                                                     strX, strY, strZ, _
                                                                     strRotX, strRotY, strRotZ, _
                                                                     strRotAngle)

            '*******
            'Check the intersection with  other elements.
            '*******
            Dim objShapeSteel As Object = GetIShapeSteel(m_objTShapeSelSteel.instanceshape)
            ' Must run before GetFinalPoints, which places the end point at m_dblLen.
            Call GetSizeBox(objShapeSteel, m_dblW1, m_dblW2, m_dblLen)
            m_cPtStart = New IC_ICAOCommon.ICVector4d
            m_cPtEnd = New IC_ICAOCommon.ICVector4d
            m_cPtDir = New IC_ICAOCommon.ICVector4d
            Call GetFinalPoints(m_objTShapeSelSteel.instanceshape, m_cPtStart, m_cPtEnd)
            ' Direction from start to end; after Normalize only the orientation matters.
            m_cPtDir.SetPositionFromPoints(m_cPtStart.X, m_cPtEnd.X, m_cPtStart.Y, m_cPtEnd.Y, m_cPtStart.Z, m_cPtEnd.Z)
            m_cPtDir.Normalize()
            Dim cPtIntersection As IC_ICAOCommon.ICVector4d
            ' Worked example: start at (0,0,0), axis along X, pick at (600,800,0) gives a distance
            ' of 1000 at about 53.13 degrees, cos 0.6, so the cut lands 600 along the axis.
            cPtIntersection = CalcIntersection(cPntSel)
            Dim dCoord(2) As Double, cElmsIniConnect() As IC_ICApiIC.IZElement = Nothing, cElmsEndConnect() As IC_ICApiIC.IZElement = Nothing
            Dim mathUtil As IC_ICApiIC.IZMathUtility = CType(m_cIZBase, IC_ICApiIC.IZMathUtility)
            'Determinare intorno a quali ferri sono saldati gli oggetti da tagliare.
            'Trasformarli in IZElement.

            Dim cUnitUtil As New ICAOCommon.UnitUtils()
            ' Length, width and pick coordinates are converted from small to large distance units
            ' before going to the ray tests. The cutting geometry below keeps using the
            ' unconverted values.
            Dim dDbl As Object = cUnitUtil.ConvertUnits(m_objPage, m_dblLen, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance, ICAOCommon.UnitUtils.ICUnit.icuLargeDistance)
            Dim dWdt2 As Object = cUnitUtil.ConvertUnits(m_objPage, m_dblW2, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance, ICAOCommon.UnitUtils.ICUnit.icuLargeDistance)
            dCoord(0) = cUnitUtil.ConvertUnits(m_objPage, cPntSel.X, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance, ICAOCommon.UnitUtils.ICUnit.icuLargeDistance)
            dCoord(1) = cUnitUtil.ConvertUnits(m_objPage, cPntSel.Y, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance, ICAOCommon.UnitUtils.ICUnit.icuLargeDistance)
            dCoord(2) = cUnitUtil.ConvertUnits(m_objPage, cPntSel.Z, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance, ICAOCommon.UnitUtils.ICUnit.icuLargeDistance)
            Dim ptSearchIni As IC_ICApiIC.IZMathPoint = mathUtil.CreateMathPoint(dCoord)
            ' Each search gets its own point built from dCoord, because GetElementsConnected
            ' transforms the point in place. With iDir 0
            ' the ray points away from the profile start; with 1 it points away from the end.
            cElmsIniConnect = GetElementsConnected(m_cIZSelSteelElm, ptSearchIni, dWdt2, dDbl, 0)
            cElmsEndConnect = GetElementsConnected(m_cIZSelSteelElm, mathUtil.CreateMathPoint(dCoord), dWdt2, dDbl, 1) 'Save them on Collection
            '*******
            '*******
            'Cut and create the new Part
            '*******
            Dim oZMatx As IC_ICApiIC.ZMathMatrix = New IC_ICApiIC.ZMathMatrix
            Dim cSceneElm As IC_ICApiIC.IZSceneElement = CType(m_cIZSelSteelElm, IC_ICApiIC.IZSceneElement)
            ' The fresh ZMathMatrix is passed as the copy transform. Both copies exist alongside
            ' the original until Remove runs.
            m_cNewElms = cSceneElm.CreateCopies(2, oZMatx)
            Dim objTshapeInit As Object = XformIZElementToTShape(m_objPage, CType(m_cNewElms(0), IC_ICApiIC.IZElement))
            Dim dLenIni As Double = CalcPointDistance(m_cPtStart, cPtIntersection)
            Dim objISteelTmp As Object = GetIShapeSteel(objTshapeInit.instanceshape)
            Dim objSizeBoxTmp As Object = objISteelTmp.Components(IC_ICOMI.EyeShapeComponentTypes.triSizeBox).[Item](1)
            ' Height is the extrusion length, so setting it keeps the piece's start and moves its
            ' end to the cut.
            objSizeBoxTmp.Variable(IC_ICOMI.EyeSizeboxComponentVariables.triHeight).Value = dLenIni
            ' The cut is now this piece's end, so the top draft values are zeroed to stop the
            ' original end treatment from carrying over.
            Call ResetEndTaperReshape(objTshapeInit.instanceshape)
            objTshapeInit.instanceshape.update()

            ' Each steel type refreshes its own steel information; failures there are ignored so
            ' the cut still goes on.
            If isIPROSteel(objTshapeInit.instanceshape) Then
                Try
                    Dim objSteelExt As New IPROSteels(objTshapeInit.instanceshape)
                    Call objSteelExt.updateSteelInformation(objTshapeInit.instanceshape)
                Catch ex As Exception
                End Try
            End If
            If isIPROCustomSteel(objTshapeInit.instanceshape) Then
                Try
                    Dim objSteelExt As New IPROSteelsC.IPROSteelsC(objTshapeInit.instanceshape)
                    Call objSteelExt.updateSteelInformation(objTshapeInit.instanceshape)
                Catch ex As Exception
                End Try
            End If
            ' Only done when the original had expressions; otherwise the copy keeps the placement
            ' it got from CreateCopies.
            If bAriaDefined Then
                Call SetShapePositionExpression(objTshapeInit.instanceshape, _
                                                strX, strY, strZ, _
                                                strRotX, strRotY, strRotZ, strRotAngle)

            End If
            If cElmsIniConnect IsNot Nothing Then
                ' Elements found on the start side are re-pointed from the original to the first
                ' piece.
                SetShapeAttachExpression(cElmsIniConnect, m_objTShapeSelSteel, objTshapeInit, CType(m_cNewElms(1), IC_ICApiIC.IZElement))
            End If

            Dim objTshapeEnd As Object
            Dim dLenEnd As Double
            objTshapeEnd = XformIZElementToTShape(m_objPage, CType(m_cNewElms(1), IC_ICApiIC.IZElement))

            ' Anchor is zeroed before positioning, so the given position puts this piece's local
            ' origin, its start, exactly at the cut point.
            Call SetShapeAnchorPosition(objTshapeEnd.instanceshape, 0, 0, 0)
            Call SetShapePosition(objTshapeEnd.instanceshape, cPtIntersection.X, cPtIntersection.Y, cPtIntersection.Z)
            '*******
            'Set attachments
            '*******
            If cElmsEndConnect IsNot Nothing Then
                ' Elements found on the end side are re-pointed to the second piece.
                SetShapeAttachExpression(cElmsEndConnect, m_objTShapeSelSteel, objTshapeEnd, CType(m_cNewElms(1), IC_ICApiIC.IZElement))
            End If
            ' The second piece spans from the cut to the original end, so its length is that
            ' distance.
            dLenEnd = CalcPointDistance(m_cPtEnd, cPtIntersection)
            objISteelTmp = GetIShapeSteel(objTshapeEnd.instanceshape)
            objSizeBoxTmp = objISteelTmp.Components(IC_ICOMI.EyeShapeComponentTypes.triSizeBox).[Item](1)
            objSizeBoxTmp.Variable(IC_ICOMI.EyeSizeboxComponentVariables.triHeight).Value = dLenEnd
            ' The start is now the cut face, so the bottom draft values are cleared instead of the
            ' top ones.
            Call ResetStartTaperReshape(objTshapeEnd.instanceshape)
            objTshapeEnd.instanceshape.update()
            If isIPROSteel(objTshapeEnd.instanceshape) Then
                Try
                    Dim objSteelExt As New IPROSteels(objTshapeEnd.instanceshape)
                    Call objSteelExt.updateSteelInformation(objTshapeEnd.instanceshape)
                Catch ex As Exception
                End Try
            End If
            If isIPROCustomSteel(objTshapeEnd.instanceshape) Then
                Try
                    Dim objSteelExt As New IPROSteelsC.IPROSteelsC(objTshapeEnd.instanceshape)
                    Call objSteelExt.updateSteelInformation(objTshapeEnd.instanceshape)
                Catch ex As Exception
                End Try
            End If
            '*******
            'Advert that the 3D element is changed.
            '*******
            m_cIZSelSteelElm.Remove()

            ' The original is removed only after both copies are sized, placed and relinked,
            ' because SetShapeAttachExpression still reads its system path. The fields are then
            ' cleared so a later call starts fresh, and the page update refreshes the view.
            m_objTShapeSelSteel = Nothing
            m_cIZSelSteelElm = Nothing
            m_objPage.update()

        End If
    End Sub

    ''' <summary>
    ''' For each connected element whose X position expression starts with FRAME, finds the longest
    ''' Parent path to the old shape contained in it. It then swaps the old shape's system name for
    ''' the new one before "\Attachpt" and before ";". An error on one element is swallowed, and the
    ''' loop moves on to the next.
    ''' </summary>
    Private Sub SetShapeAttachExpression(ByVal cElms() As IC_ICApiIC.IZElement, ByVal objTShapeOld As Object, ByVal objTShapeNew As Object, _
                                         ByVal cIZMasterElm As IC_ICApiIC.IZElement)
        Dim strNewShapeSystemID As String
        strNewShapeSystemID = objTShapeNew.instanceshape.systemname
        ' Index 0 is the old shape's own system name, followed by its parents from nearest
        ' outward.
        Dim strFullSystemPath() As String = GetSystemPathName(objTShapeOld)
        For i As Integer = 0 To cElms.Length - 1
            Try
                Dim cIZElmTmp As IC_ICApiIC.IZElement = cElms(i)
                Dim objTShapeSteel As Object = XformIZElementToTShape(m_objPage, cIZElmTmp)
                If objTShapeSteel IsNot Nothing Then
                    Dim strX As String = "", strY As String = "", strZ As String = ""
                    Dim strRotX As String = "", strRotY As String = "", strRotZ As String = ""
                    Dim strRotAngle As String = ""
                    Dim bAriaDefined As Boolean = GetShapePositionExpression(objTShapeSteel.instanceshape, _
                                                                             strX, strY, strZ, _
                                                                             strRotX, strRotY, strRotZ, _
                                                                             strRotAngle)
                    If bAriaDefined Then
                        ' Only expressions starting with FRAME are rewritten; other placements are
                        ' left untouched.
                        If (strX.StartsWith("FRAME")) Then
                            For j As Integer = 0 To strFullSystemPath.Length - 1
                                Dim strPath As String = ""
                                ' With path [S, A, B] (shape S, parent A, grandparent B), j=0
                                ' builds "Parent\B\A\S", j=1 "Parent\A\S" and j=2 "Parent\S", so
                                ' longer paths are tried first.
                                For z As Integer = strFullSystemPath.Length - 1 - j To 0 Step -1
                                    strPath = strPath & "\" & strFullSystemPath(z)
                                Next z
                                strPath = "Parent" & strPath
                                If strX.Contains(strPath) Then
                                    ' Only references to the old shape's attach point and its
                                    ' ";"-terminated name are renamed; the rest of the expression
                                    ' stays as it was.
                                    strX = strX.Replace(strFullSystemPath(0) & "\Attachpt", strNewShapeSystemID & "\Attachpt")
                                    strX = strX.Replace(strFullSystemPath(0) & ";", strNewShapeSystemID & ";")
                                    ' Every position component receives the same rewritten text as
                                    ' X.
                                    strY = strX
                                    strZ = strX
                                    strRotX = strX
                                    strRotY = strX
                                    strRotZ = strX
                                    strRotAngle = strX
                                    Call SetShapePositionExpression(objTShapeSteel.instanceshape, _
                                                                        strX, strY, strZ, _
                                                                        strRotX, strRotY, strRotZ, strRotAngle)
                                    objTShapeSteel.instanceshape.update()
                                    ' Stops after the first matching path, so each element is
                                    ' rewritten at most once.
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Walks up the parent chain collecting system names, and stops at a parent whose SystemID is 0
    ''' or whose name is empty. It also stops at the first exception, such as reaching an object
    ''' without instanceshape.
    ''' </summary>
    Private Function GetSystemPathName(ByVal objTShape As Object) As String()
        Dim strSystemPathName() As String
        ReDim strSystemPathName(0)
        strSystemPathName(0) = objTShape.instanceshape.systemname
        Dim objParentTShape As Object = objTShape.parent
        Do
            Try
                If objParentTShape.instanceshape.SystemID <> 0 Then
                    ' Grows the array by one, keeping the names collected so far.
                    ReDim Preserve strSystemPathName(strSystemPathName.Length)
                    strSystemPathName(strSystemPathName.Length - 1) = objParentTShape.instanceshape.systemname
                    objParentTShape = objParentTShape.parent
                Else
                    Exit Do
                End If
            Catch ex As Exception
                Exit Do
            End Try
        Loop While objParentTShape.name <> ""
        Return strSystemPathName
    End Function

    ''' <summary>
    ''' Projects the picked point onto the profile axis. The distance from the global start to the
    ''' pick, times the cosine of the angle between that direction and m_cPtDir, is the distance
    ''' moved along the axis from m_cPtStart. When the pick sits exactly on the global start, the
    ''' method returns Nothing.
    ''' </summary>
    Private Function CalcIntersection(ByVal cPtSel As IC_ICAOCommon.ICVector4d) As IC_ICAOCommon.ICVector4d
        Dim cPtIntersection As IC_ICAOCommon.ICVector4d = Nothing
        Dim cPtStartGlb As IC_ICAOCommon.ICVector4d = GetGlobalStartPoint(m_objTShapeSelSteel.instanceshape)
        Dim cPtSelDir As New IC_ICAOCommon.ICVector4d
        cPtSelDir.SetPositionFromPoints(cPtStartGlb.X, cPtSel.X, cPtStartGlb.Y, cPtSel.Y, cPtStartGlb.Z, cPtSel.Z)
        cPtSelDir.Normalize()
        ' The angle is treated as degrees and converted to radians for Math.Cos below.
        Dim dAngleCut As Double = m_cPtDir.AngleBetween(cPtSelDir)
        Dim dLenCalc As Double = CalcPointDistance(cPtStartGlb, cPtSel)
        If (dLenCalc > 0) Then
            Dim dLenPart As Double = dLenCalc * Math.Cos(dAngleCut * Math.PI / 180)
            Dim cPtTmp As New IC_ICAOCommon.ICVector4d
            ' The move starts from m_cPtStart, which comes from the shape's own matrix, while the
            ' angle and distance above use the global start.
            cPtTmp.Copy(m_cPtStart)
            cPtTmp.MoveAlongVector(m_cPtDir, dLenPart)
            cPtIntersection = cPtTmp
        Else
            'Usa oppure non mi importa e allora uguale al cPtIni
        End If
        Return cPtIntersection
    End Function

    ''' <summary>
    ''' Only the Z value from GetShapePosition is used, so the point (0,0,Z) is mapped through the
    ''' shape's global matrix.
    ''' </summary>
    Private Function GetGlobalStartPoint(ByVal objShapeSteel As Object) As IC_ICAOCommon.ICVector4d
        Dim cVecStartGlb As IC_ICAOCommon.ICVector4d
        Dim ISteel As Object = GetIShapeSteel(objShapeSteel)
        Dim dX As Double, dY As Double, dZ As Double
        Call GetShapePosition(ISteel, dX, dY, dZ)
        Dim cMtx2 As IC_ICAOCommon.ICMatrix4d = GetGlobalMtrxOfShape(objShapeSteel)
        cVecStartGlb = New IC_ICAOCommon.ICVector4d
        cVecStartGlb.SetPosition(0, 0, dZ)
        cVecStartGlb = cMtx2.MultiplyByPoint(cVecStartGlb)
        Return cVecStartGlb
    End Function
    ''' <summary>
    ''' Maps the local axis endpoints (0,0,0) and (0,0,m_dblLen) through the shape's matrix,
    ''' replacing the passed vectors with the results.
    ''' </summary>
    Private Sub GetFinalPoints(ByVal objShape As Object, ByRef cVecStart As IC_ICAOCommon.ICVector4d, ByRef cVecEnd As IC_ICAOCommon.ICVector4d)
        Dim cMtx As IC_ICAOCommon.ICMatrix4d = GetMtrxOfShape(objShape)
        cVecStart.SetPosition(0, 0, 0)
        cVecEnd.SetPosition(0, 0, m_dblLen)
        cVecStart = cMtx.MultiplyByPoint(cVecStart)
        cVecEnd = cMtx.MultiplyByPoint(cVecEnd)
    End Sub
    ''' <summary>
    ''' Same as GetFinalPoints but with the shape's global matrix.
    ''' </summary>
    Private Sub GetGlobalFinalPoints(ByVal objShape As Object, ByRef cVecStart As IC_ICAOCommon.ICVector4d, ByRef cVecEnd As IC_ICAOCommon.ICVector4d)
        Dim cMtx As IC_ICAOCommon.ICMatrix4d = GetGlobalMtrxOfShape(objShape)
        cVecStart.SetPosition(0, 0, 0)
        cVecEnd.SetPosition(0, 0, m_dblLen)
        cVecStart = cMtx.MultiplyByPoint(cVecStart)
        cVecEnd = cMtx.MultiplyByPoint(cVecEnd)
    End Sub

    ''' <summary>
    ''' Casts a thick ray from the given point, with its radius set by dSearchRadius, and collects
    ''' the other elements it hits whose hit direction agrees with the ray. Each element is listed
    ''' once, and the result is Nothing when none qualify.
    ''' </summary>
    Private Function GetElementsConnected(ByVal cIZElmMain As IC_ICApiIC.IZElement, ByVal cPtInt As IC_ICApiIC.IZMathPoint, _
                           ByVal dSearchRadius As Double, ByVal dLen As Double, ByVal iDir As Integer) As IC_ICApiIC.IZElement()
        Dim cElmsIzConnect() As IC_ICApiIC.IZElement = Nothing
        Dim cSceneElm As IC_ICApiIC.IZSceneElement = CType(cIZElmMain, IC_ICApiIC.IZSceneElement)
        Dim dPos(2) As Double
        Dim dX As Double, dY As Double, dZ As Double
        Dim mathUtil As IC_ICApiIC.IZMathUtility = CType(m_cIZBase, IC_ICApiIC.IZMathUtility)
        ' The element's translation gives the global start; local (0,0,dLen) mapped through the
        ' same matrix gives the global end.
        Dim transMtx As IC_ICApiIC.IZMathMatrix = cSceneElm.GetTransformToGlobal
        transMtx.GetTranslation(dX, dY, dZ)
        dPos(0) = dX : dPos(1) = dY : dPos(2) = dZ
        Dim cPtiniGlob As IC_ICApiIC.IZMathPoint = mathUtil.CreateMathPoint(dPos)
        dPos(0) = 0 : dPos(1) = 0 : dPos(2) = dLen
        Dim cPtEndGlob As IC_ICApiIC.IZMathPoint = mathUtil.CreateMathPoint(dPos)
        cPtEndGlob.TransformBy(transMtx)
        ' The caller's point is changed in place, which is why each search needs its own point.
        cPtInt.TransformBy(transMtx)
        If iDir = 0 Then
            dPos(0) = cPtInt.X - cPtiniGlob.X
            dPos(1) = cPtInt.Y - cPtiniGlob.Y
            dPos(2) = cPtInt.Z - cPtiniGlob.Z
        Else
            dPos(0) = cPtInt.X - cPtEndGlob.X
            dPos(1) = cPtInt.Y - cPtEndGlob.Y
            dPos(2) = cPtInt.Z - cPtEndGlob.Z
        End If
        ' Normalizes only when the length exceeds 1e-5; a point sitting on the chosen end leaves a
        ' zero direction.
        Dim dSum As Double = (dPos(0) ^ 2 + dPos(1) ^ 2 + dPos(2) ^ 2) ^ 0.5
        If dSum > 0.00001 Then
            dPos(0) = dPos(0) * (1 / dSum)
            dPos(1) = dPos(1) * (1 / dSum)
            dPos(2) = dPos(2) * (1 / dSum)
        End If
        Dim ptVectNorm As IC_ICApiIC.IZMathVector = mathUtil.CreateMathVector(dPos)
        Dim rayTestContext As New IC_ICApiIC.ZRayTestContext()
        Dim rayRes As IC_ICApiIC.IZRayTestResult = Nothing
        Dim rayTestEntityResult As IC_ICApiIC.IZRayTestEntityResult
        Dim sceneDocUtil As IC_ICApiIC.IZSceneDocUtility
        sceneDocUtil = m_cIZBase.ActiveDoc

        ' At most 100 hits are requested.
        rayTestContext.MaxHitNumber = 100
        rayTestContext.RayDirection = ptVectNorm
        rayTestContext.RayPoint = cPtInt
        rayTestContext.RayRadius = dSearchRadius
        rayTestContext.RayTestRequestTypes = 22

        Dim lCount As Long
        Dim cZarray As IC_ICApiIC.IZArray = sceneDocUtil.RayTest(rayTestContext)
        If (Not cZarray Is Nothing) Then
            cZarray.Count(lCount)
            For i As Integer = 0 To lCount - 1
                cZarray.Get(i, rayRes)
                If (Not rayRes Is Nothing) Then
                    rayTestEntityResult = rayRes
                    System.Diagnostics.Debug.Print(rayRes.NormalDirection.X & "  " & rayRes.NormalDirection.Y & "   " & rayRes.NormalDirection.Z)
                    System.Diagnostics.Debug.Print(rayRes.HitElement.Name)
                    ' Hits on the profile being cut are ignored.
                    If Not (cIZElmMain.Id = rayRes.HitElement.Id) Then
                        Dim cIZptGlob As IC_ICApiIC.IZMathPoint = GetGlobalCoordinates(rayRes)
                        Dim dSumDif As Double
                        dSumDif = ((cIZptGlob.X - cPtInt.X) ^ 2 + (cIZptGlob.Y - cPtInt.Y) ^ 2 + (cIZptGlob.Z - cPtInt.Z) ^ 2) ^ 0.5
                        If dSumDif > 0.00001 Then
                            ' The vector from the hit back to the ray point is scaled by 1/dSum;
                            ' it is normalized again below, so only its direction counts. When the
                            ' hit coincides with the ray point, dPos keeps its previous content.
                            dPos(0) = (cPtInt.X - cIZptGlob.X) * (1 / dSum)
                            dPos(1) = (cPtInt.Y - cIZptGlob.Y) * (1 / dSum)
                            dPos(2) = (cPtInt.Z - cIZptGlob.Z) * (1 / dSum)
                        End If
                        Dim cIZMathVect As IC_ICApiIC.IZMathVector = mathUtil.CreateMathVector(dPos)
                        Dim cICVectLinea As New IC_ICAOCommon.ICVector4d
                        Dim cICVectRay As New IC_ICAOCommon.ICVector4d
                        cICVectLinea.SetPosition(ptVectNorm.X, ptVectNorm.Y, ptVectNorm.Z)
                        cICVectRay.SetPosition(cIZMathVect.X, cIZMathVect.Y, cIZMathVect.Z)
                        cICVectRay.Normalize()
                        Dim bSceltaRes As Boolean = False
                        ' A hit is kept when that vector is reported parallel and within 90
                        ' degrees of the ray direction, or reported colinear.
                        If cICVectLinea.GetColinearStatus(cICVectRay) = IC_ICAOCommon.ICVector4d.ICColinearStatus.icParallel Then
                            Dim dAngle As Double = cICVectLinea.AngleBetween(cICVectRay)
                            If dAngle < 90 Then
                                bSceltaRes = True
                            End If
                        End If
                        If cICVectLinea.GetColinearStatus(cICVectRay) = IC_ICAOCommon.ICVector4d.ICColinearStatus.icColinear Then
                            bSceltaRes = True
                        End If
                        If bSceltaRes = True Then
                            ' The first match creates the array; later matches are appended only
                            ' if no entry already has the same Id.
                            If cElmsIzConnect Is Nothing Then
                                ReDim cElmsIzConnect(0)
                                cElmsIzConnect(0) = rayRes.HitElement
                            Else
                                Dim bFound As Boolean = False
                                For j As Integer = 0 To cElmsIzConnect.Length - 1
                                    Dim cTmpElem As IC_ICApiIC.IZElement = cElmsIzConnect(j)
                                    If cTmpElem.Id = rayRes.HitElement.Id Then
                                        bFound = True
                                        Exit For
                                    End If
                                Next
                                If bFound = False Then
                                    ReDim Preserve cElmsIzConnect(cElmsIzConnect.Length)
                                    cElmsIzConnect(cElmsIzConnect.Length - 1) = rayRes.HitElement
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return cElmsIzConnect
    End Function

    ''' <summary>
    ''' Maps the ray hit point through the hit element's transform to global coordinates.
    ''' </summary>
    Private Function GetGlobalCoordinates(ByVal cZrayResult As IC_ICApiIC.IZRayTestResult) As IC_ICApiIC.IZMathPoint
        Dim cSceneElm As IC_ICApiIC.IZSceneElement = CType(cZrayResult.HitElement, IC_ICApiIC.IZSceneElement)
        Dim dPos(2) As Double
        Dim mathUtil As IC_ICApiIC.IZMathUtility = CType(m_cIZBase, IC_ICApiIC.IZMathUtility)
        Dim transMtx As IC_ICApiIC.IZMathMatrix = cSceneElm.GetTransformToGlobal
        dPos(0) = cZrayResult.HitPoint.X : dPos(1) = cZrayResult.HitPoint.Y : dPos(2) = cZrayResult.HitPoint.Z
        Dim pointGlb As IC_ICApiIC.IZMathPoint = mathUtil.CreateMathPoint(dPos)
        pointGlb.TransformBy(transMtx)
        Return pointGlb
    End Function

    ''' <summary>
    ''' Reads the seven expressions of the position component. The rotation angle does not count
    ''' toward the True result, so a shape whose only expression is the angle returns False.
    ''' </summary>
    Private Function GetShapePositionExpression(ByVal shape As Object, _
                                                        ByRef strX As String, ByRef strY As String, ByRef strZ As String, _
                                                        ByRef strRX As String, ByRef strRY As String, ByRef strRZ As String, _
                                                        ByRef strRAngle As String) As Boolean
        Dim bRes As Boolean
        Dim comp As Object 'IComp.ICIComponent
        comp = shape.Components(IC_ICOMI.EyeShapeComponentTypes.triPosition).Item(1)
        strX = comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triX).expression
        strY = comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triY).expression
        strZ = comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triZ).expression
        strRX = comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotX).Expression
        strRY = comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotY).Expression
        strRZ = comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotZ).Expression
        strRAngle = comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotAngle).Expression
        If (strX <> "" Or strY <> "" Or strZ <> "" Or _
            strRX <> "" Or strRY <> "" Or strRZ <> "") Then
            bRes = True
        Else
        End If
        Return bRes
    End Function

    ''' <summary>
    ''' Writes only non-empty expressions; an empty string leaves the existing expression in place.
    ''' </summary>
    Private Sub SetShapePositionExpression(ByVal shape As Object, _
                                                ByVal strX As String, ByVal strY As String, ByVal strZ As String, _
                                                ByVal strRX As String, ByVal strRY As String, ByVal strRZ As String, _
                                                ByVal strRAngle As String)

        Dim comp As Object 'IComp.ICIComponent
        comp = shape.Components(IC_ICOMI.EyeShapeComponentTypes.triPosition).Item(1)
        If strX <> "" Then comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triX).expression = strX
        If strY <> "" Then comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triY).expression = strY
        If strZ <> "" Then comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triZ).expression = strZ
        If strRX <> "" Then comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotX).Expression = strRX
        If strRY <> "" Then comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotY).Expression = strRY
        If strRZ <> "" Then comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotZ).Expression = strRZ
        If strRAngle <> "" Then comp.Variable(IC_ICOMI.EyePositionAndAnchorComponentVariables.triRotAngle).Expression = strRAngle
    End Sub

    ''' <summary>
    ''' Copies the 16 values row by row into a 4x4 matrix, converting only the translation row's X,
    ''' Y and Z from large to small distance units.
    ''' </summary>
    Private Function GetMatrix4dFromArray(ByVal mtx() As Double, ByVal objPage As Object) As IC_ICAOCommon.ICMatrix4d
        Dim mtx4d As IC_ICAOCommon.ICMatrix4d
        Dim mtx2d(0 To 3, 0 To 3) As Double
        Dim cUnitUtil As New ICAOCommon.UnitUtils()
        mtx4d = New IC_ICAOCommon.ICMatrix4d()
        cUnitUtil.Page = objPage
        mtx2d(0, 0) = mtx(0)
        mtx2d(0, 1) = mtx(1)
        mtx2d(0, 2) = mtx(2)
        mtx2d(0, 3) = mtx(3)
        mtx2d(1, 0) = mtx(4)
        mtx2d(1, 1) = mtx(5)
        mtx2d(1, 2) = mtx(6)
        mtx2d(1, 3) = mtx(7)
        mtx2d(2, 0) = mtx(8)
        mtx2d(2, 1) = mtx(9)
        mtx2d(2, 2) = mtx(10)
        mtx2d(2, 3) = mtx(11)

        ' The last element of the row, mtx(15), is copied unchanged.
        mtx2d(3, 0) = cUnitUtil.ConvertUnits(Nothing, mtx(12), ICAOCommon.UnitUtils.ICUnit.icuLargeDistance, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance)
        mtx2d(3, 1) = cUnitUtil.ConvertUnits(Nothing, mtx(13), ICAOCommon.UnitUtils.ICUnit.icuLargeDistance, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance)
        mtx2d(3, 2) = cUnitUtil.ConvertUnits(Nothing, mtx(14), ICAOCommon.UnitUtils.ICUnit.icuLargeDistance, ICAOCommon.UnitUtils.ICUnit.icuSmallDistance)
        mtx2d(3, 3) = mtx(15)
        mtx4d.SetMatrix(mtx2d)
        Return mtx4d
    End Function

    ''' <summary>
    ''' Scans the history shapes for the first unsuppressed extrude with a size box height above 1
    ''' in magnitude. If none matches, it returns the last shape scanned, or Nothing when the
    ''' history has no shapes.
    ''' </summary>
    Private Function GetIShapeSteel(ByVal objShapeSteel As Object) As Object
        'Return TShape of ISteel (ZProfilato or ZProfilatoC)
        ' If the shape is groupped we have only one group with one shape inside,
        ' if the shape is ungrouped we have only one group and the shape inside;
        ' Get the number of the Shape.
        Dim objITmp As Object = Nothing
        Dim iCount As Integer = objShapeSteel.components(IC_ICOMI.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
        For I As Integer = 1 To iCount
            objITmp = objShapeSteel.components(IC_ICOMI.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(I)
            If objITmp.suppressed = False And objITmp.type = IC_ICOMI.EyeShapeTypes.triExtrudeShape Then
                Dim pSizeBox As Object = objITmp.Components(IC_ICOMI.EyeShapeComponentTypes.triSizeBox).Item(1)
                Dim dH As Double = pSizeBox.Variable(IC_ICOMI.EyeSizeboxComponentVariables.triHeight).Value
                ' Extrudes with height 1 or less are skipped.
                If (Math.Abs(dH) > 1) Then
                    Exit For
                End If
            End If
        Next
        Return objITmp
    End Function

    ''' <summary>
    ''' Outputs come back in the order length, width, height.
    ''' </summary>
    Private Sub GetSizeBox(ByVal objISHape As Object, ByRef dl As Double, ByRef dW As Double, ByRef dH As Double)
        Dim pSizeBox As Object
        pSizeBox = objISHape.Components(IC_ICOMI.EyeShapeComponentTypes.triSizeBox).Item(1)
        dl = CDbl(pSizeBox.Variable(IC_ICOMI.EyeSizeboxComponentVariables.triLength).Value)
        dW = CDbl(pSizeBox.Variable(IC_ICOMI.EyeSizeboxComponentVariables.triWidth).Value)
        dH = CDbl(pSizeBox.Variable(IC_ICOMI.EyeSizeboxComponentVariables.triHeight).Value)
    End Sub

    '*************************************
    'Aggiunta reset per estensione dentro un taglio solido di un elemento esterno
    '*************************************
    Private Sub ResetStartTaperReshape(ByVal objPart As Object)
        ' Zeroes the bottom draft plane and its orientation on the sweep component of every shape
        ' GetIShapeSteels returns, updating each shape. It stops at the first Nothing entry.
        Dim objShape As Object = Nothing
        If Not (objPart Is Nothing) Then
            Dim obJComp As Object
            Dim pISteels As ArrayList = GetIShapeSteels(objPart)
            For i As Integer = 0 To pISteels.Count - 1
                objShape = pISteels.Item(i)
                If (objShape Is Nothing) Then
                    Exit Sub
                End If
                obJComp = objShape.Components(IC_ICOMI.EyeShapeComponentTypes.triSweep).[Item](1)
                obJComp.Variable(IC_ICOMI.EyeSolidComponentVariables.triDraftPlaneBottom).Value = 0
                obJComp.Variable(IC_ICOMI.EyeSolidComponentVariables.triDraftPlaneOrientBottom).Value = 0
                objShape.update()
            Next

        End If
    End Sub
    ''' <summary>
    ''' Same as ResetStartTaperReshape but for the top draft values. It does not update each shape;
    ''' the caller updates the instance shape afterwards.
    ''' </summary>
    Private Sub ResetEndTaperReshape(ByVal objPart As Object)
        Dim objShape As Object = Nothing
        If Not (objPart Is Nothing) Then
            Dim obJComp As Object
            Dim pISteels As ArrayList = GetIShapeSteels(objPart)
            For i As Integer = 0 To pISteels.Count - 1
                objShape = pISteels.Item(i)
                If (objShape Is Nothing) Then
                    Exit Sub
                End If
                obJComp = objShape.Components(IC_ICOMI.EyeShapeComponentTypes.triSweep).[Item](1)
                obJComp.Variable(IC_ICOMI.EyeSolidComponentVariables.triDraftPlaneTop).Value = 0
                obJComp.Variable(IC_ICOMI.EyeSolidComponentVariables.triDraftPlaneOrientTop).Value = 0
            Next
        End If
    End Sub
End Class
