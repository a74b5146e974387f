' Trims or extends a steel member so that one of its ends meets a face found by ray-testing the
' active scene. TrimSteelRespectReferenceSteel casts one ray along the steel toward its crossing
' with a reference steel and keeps only hits on that reference. QuickTrimSteel casts two rays from
' the steel's midpoint, one toward each end, and TrimSteelAuto keeps a hit on some other solid
' element near that end. Each path turns the chosen hit point and its global normal into a Face
' and passes it to ExtendSteelToFace, which picks the end, clears its old taper and cut, corrects
' the length and may apply a box cut through ApplyCutToSteel. Points are converted to the ray-test
' units before each test and back to page units afterwards, and exceptions in the ray paths end
' the routine without any report.
Option Explicit On

Imports IACOMMANDMGRLib
Imports IACOMPONENTMGRLib
Imports IACONTAINERMGRLib
Imports interop.ICApiIronCAD
Imports System.Math
Imports IACFLASHMGRLib
Imports IASHAPEMGRLib
Imports IADIMENSIONMGRLib
Imports IAPLANEMGRLib
Imports IAPROPERTYTOOLLib
Imports IAUIMGRLib
Imports IADOCMGRLib
Imports IALIBCACHELib
Imports IALIBDEFMGRLib
Imports IALIBPARTMGRLib
Imports IALIBSIZEMGRLib
Imports IALIBSURFACEMGRLib
Imports IASURFACEMGRLib

Partial Public Class IPRONewTrimExtend

#Region "Private Variables"


#End Region

#Region "Trim Steel Respect Reference Steel"

    ''' <summary>
    ''' Does nothing when CalcIntersection finds no crossing of the two steels' end-point lines.
    ''' Otherwise the steel is extended or trimmed to the nearest face of the reference steel that a
    ''' ray along the steel's own axis hits.
    ''' </summary>
    Private Sub TrimSteelRespectReferenceSteel(ByVal objTShapeSteel As Object, ByVal objTShapeRefSteel As Object)
        Try
            Dim objSteel As Object = objTShapeSteel.instanceshape
            Dim objRefSteel As Object = objTShapeRefSteel.instanceshape
            Dim Point1_Steel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            Dim Point2_Steel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            Call GetFinalPoints(objSteel, Point1_Steel, Point2_Steel)
            Dim Point1_RefSteel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            Dim Point2_RefSteel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            Call GetFinalPoints(objRefSteel, Point1_RefSteel, Point2_RefSteel)
            Dim ptIntersection As ICAOCommon.ICVector4d = CalcIntersection(Point1_RefSteel, Point2_RefSteel, Point1_Steel, Point2_Steel)
            If ptIntersection Is Nothing Then Exit Sub

            Dim planenorm As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            ' The unit axis direction is built from the steel's two end points and becomes the ray
            ' direction, reversed if needed by the swap below.
            planenorm.SetPositionFromPoints(Point1_Steel.X, Point2_Steel.X, Point1_Steel.Y, Point2_Steel.Y, Point1_Steel.Z, Point2_Steel.Z)
            planenorm.Normalize()

            ' Example: dist1 = 2 and dist2 = 5 means Point1 is the nearer end. The origin moves to
            ' Point2, and the negated direction then points back past the crossing.
            Dim dist1 As Double = Utils.CalcPointDistance(ptIntersection, Point1_Steel)
            Dim dist2 As Double = Utils.CalcPointDistance(ptIntersection, Point2_Steel)
            ' The ray starts from whichever end is farther from the intersection and points toward
            ' it, so the direction turns round with the swap.
            If dist1 < dist2 Then
                Point1_Steel = Point2_Steel
                planenorm.SetPosition(-planenorm.X, -planenorm.Y, -planenorm.Z)
            End If

            Dim newray As interop.ICApiIronCAD.ZRayTestContext = New interop.ICApiIronCAD.ZRayTestContext
            Dim raytestresult As IZRayTestResult = Nothing
            Dim raytestentityresult As IZRayTestEntityResult
            Dim pScene As interop.ICApiIronCAD.IZSceneDocUtility = m_cIZBaseApp.ActiveDoc
            Dim mathval(2) As Double
            Dim ZUtils As interop.ICApiIronCAD.IZMathUtility = m_cIZBaseApp
            mathval(0) = planenorm.X
            mathval(1) = planenorm.Y
            mathval(2) = planenorm.Z

            Dim ZVec As interop.ICApiIronCAD.IZMathVector
            ZVec = ZUtils.CreateMathVector(mathval)

            Dim UtilsU As New ICAOCommon.UnitUtils
            ' The ray origin goes from the page units of GetFinalPoints to the system units of the
            ' ray test. The chosen hit is converted back at the bottom of this routine.
            Dim m_dX As Double = UtilsU.ConvertUnits(Me.m_objPage, Point1_Steel.X, ICAOCommon.UnitUtils.ICUnit.Meter, ICAOCommon.UnitUtils.ICUnit.mUnitPage)
            Dim m_dY As Double = UtilsU.ConvertUnits(Me.m_objPage, Point1_Steel.Y, ICAOCommon.UnitUtils.ICUnit.Meter, ICAOCommon.UnitUtils.ICUnit.mUnitPage)
            Dim m_dZ As Double = UtilsU.ConvertUnits(Me.m_objPage, Point1_Steel.Z, ICAOCommon.UnitUtils.ICUnit.Meter, ICAOCommon.UnitUtils.ICUnit.mUnitPage)
            mathval(0) = m_dX
            mathval(1) = m_dY
            mathval(2) = m_dZ
            Dim pPoint As interop.ICApiIronCAD.IZMathPoint
            pPoint = ZUtils.CreateMathPoint(mathval)

            ' The thin ray radius confines hits to the line itself, and at most 100 hits are
            ' returned.
            newray.MaxHitNumber = 100
            newray.RayDirection = ZVec
            newray.RayPoint = pPoint
            newray.RayRadius = 1.0E-07
            newray.RayTestRequestTypes = 66

            ' Hit points and normals come back in the hit element's own frame. The reference
            ' steel's transform to global coordinates moves them into the frame of pPoint before
            ' distances are measured.
            Dim elemSteel As interop.ICApiIronCAD.IZElement = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objTShapeRefSteel)
            Dim sceneelem As interop.ICApiIronCAD.IZSceneElement = elemSteel
            Dim matrelem As interop.ICApiIronCAD.IZMathMatrix
            matrelem = sceneelem.GetTransformToGlobal()

            ' This sentinel distance is far larger than any expected hit, so the first hit on the
            ' reference steel always replaces it.
            Dim startdist As Double = 999999999 * 0.01
            Dim lnoElem As Long


            Dim raytestcol1 As interop.ICApiIronCAD.IZArray = pScene.RayTest(newray)
            If Not raytestcol1 Is Nothing Then
                raytestcol1.Count(lnoElem)
                Dim hitnew As Boolean = False
                Dim pointres As interop.ICApiIronCAD.IZMathPoint = Nothing
                Dim pointres1 As interop.ICApiIronCAD.IZMathPoint = Nothing
                Dim norm As interop.ICApiIronCAD.IZMathVector = Nothing
                Try
                    ' Among the hits, only those on the reference steel count, and the one nearest
                    ' the ray origin wins. HitPoint and NormalDirection are copied before being
                    ' transformed, which leaves the result objects as they were.
                    For i As Integer = 0 To lnoElem - 1
                        raytestcol1.Get(i, raytestresult)
                        If Not raytestresult Is Nothing Then
                            raytestentityresult = raytestresult
                            Debug.Print(raytestresult.NormalDirection.X & "  " & raytestresult.NormalDirection.Y & "   " & raytestresult.NormalDirection.Z)
                            Debug.Print(raytestresult.HitElement.Name)
                            If elemSteel.Id = raytestresult.HitElement.Id Then
                                pointres = raytestresult.HitPoint.Copy
                                pointres.TransformBy(matrelem)
                                Dim dist As Double = Utils.CalcPointDistance(pointres.X, pointres.Y, pointres.Z, pPoint.X, pPoint.Y, pPoint.Z)
                                If dist < startdist Then
                                    startdist = dist
                                    hitnew = True
                                    pointres1 = pointres.Copy
                                    norm = raytestresult.NormalDirection.Copy
                                    norm.TransformBy(matrelem)
                                End If
                            End If
                        End If
                    Next
                    ' When no hit lands on the reference steel, the steel is left untouched.
                    If hitnew = True Then
                        Dim ptTemp As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
                        Dim ptTemp1 As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
                        ptTemp.X = UtilsU.ConvertUnits(Me.m_objPage, pointres1.X, ICAOCommon.UnitUtils.ICUnit.mUnitPage, ICAOCommon.UnitUtils.ICUnit.Meter)
                        ptTemp.Y = UtilsU.ConvertUnits(Me.m_objPage, pointres1.Y, ICAOCommon.UnitUtils.ICUnit.mUnitPage, ICAOCommon.UnitUtils.ICUnit.Meter)
                        ptTemp.Z = UtilsU.ConvertUnits(Me.m_objPage, pointres1.Z, ICAOCommon.UnitUtils.ICUnit.mUnitPage, ICAOCommon.UnitUtils.ICUnit.Meter)
                        ptTemp1.SetPosition(norm.X, norm.Y, norm.Z)
                        ' The Face carries the reference steel's element. ExtendSteelToFace uses
                        ' it for the window-steel interference check.
                        Dim cFace As Face = New Face(ptTemp, ptTemp1, elemSteel)
                        Call ExtendSteelToFace(objTShapeSteel, cFace)
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Quick Trim Steel"
    ''' <summary>
    ''' Trims both ends of a steel against whatever solid lies beyond each end, with no reference
    ''' steel given.
    ''' </summary>
    Public Sub QuickTrimSteel(ByVal objTShapeSteel As Object)
        Try
            Dim objSteel As Object = objTShapeSteel.instanceshape
            Dim ptStart_Steel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            Dim ptEnd_Steel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            Call GetFinalPoints(objSteel, ptStart_Steel, ptEnd_Steel)
            Dim ptcenter_Steel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            ' The midpoint is computed once before either trim. Both rays start from the original
            ' centre, even though the first call may change the steel's length.
            ptcenter_Steel.X = (ptStart_Steel.X + ptEnd_Steel.X) / 2
            ptcenter_Steel.Y = (ptStart_Steel.Y + ptEnd_Steel.Y) / 2
            ptcenter_Steel.Z = (ptStart_Steel.Z + ptEnd_Steel.Z) / 2

            Dim planenorm_startdir As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            planenorm_startdir.SetPositionFromPoints(ptStart_Steel.X, ptEnd_Steel.X, ptStart_Steel.Y, ptEnd_Steel.Y, ptStart_Steel.Z, ptEnd_Steel.Z)
            planenorm_startdir.Normalize()

            Dim planenorm_enddir As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
            planenorm_enddir.SetPositionFromPoints(ptEnd_Steel.X, ptStart_Steel.X, ptEnd_Steel.Y, ptStart_Steel.Y, ptEnd_Steel.Z, ptStart_Steel.Z)
            planenorm_enddir.Normalize()

            ' The first ray runs toward the end point, with that end as its terminal. The second
            ' ray runs the opposite way toward the start point. Each call reaches
            ' ExtendSteelToFace on its own, and that method rereads the end points after any
            ' earlier change.
            Call TrimSteelAuto(objTShapeSteel, ptcenter_Steel, planenorm_startdir, ptEnd_Steel)
            Call TrimSteelAuto(objTShapeSteel, ptcenter_Steel, planenorm_enddir, ptStart_Steel)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Casts a ray from cStartPoint along cDirSteel and extends the steel to the nearest suitable
    ''' face of another element near cPtClosedTerminal. Nothing is done when no hit qualifies.
    ''' </summary>
    Private Sub TrimSteelAuto(ByVal objTShapeSteel As Object, ByVal cStartPoint As ICAOCommon.ICVector4d, ByVal cDirSteel As ICAOCommon.ICVector4d, ByVal cPtClosedTerminal As ICAOCommon.ICVector4d)
        Try
            Dim newray As interop.ICApiIronCAD.ZRayTestContext = New interop.ICApiIronCAD.ZRayTestContext
            Dim raytestresult As IZRayTestResult = Nothing
            Dim raytestentityresult As IZRayTestEntityResult
            Dim ZUtils As interop.ICApiIronCAD.IZMathUtility = m_cIZBaseApp
            Dim pScene As interop.ICApiIronCAD.IZSceneDocUtility = m_cIZBaseApp.ActiveDoc
            Dim doc As interop.ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc

            Dim elemSteel As interop.ICApiIronCAD.IZElement = Utils.XFormTShapeToIZElement(doc, objTShapeSteel)
            Dim sceneelem As interop.ICApiIronCAD.IZSceneElement = elemSteel
            Dim matrelem As interop.ICApiIronCAD.IZMathMatrix
            matrelem = sceneelem.GetTransformToGlobal()
            Dim dir_comp As interop.ICApiIronCAD.ZMathVector = New interop.ICApiIronCAD.ZMathVector
            dir_comp.X = cDirSteel.X
            dir_comp.Y = cDirSteel.Y
            dir_comp.Z = cDirSteel.Z
            Dim pPoint As interop.ICApiIronCAD.ZMathPoint = New interop.ICApiIronCAD.ZMathPoint
            Dim objutils As New IPROUnits(doc)

            ' Ray origin and terminal go from page units to system length units, the units that
            ' ray hits, startdist and minDist are all compared in.
            pPoint.X = objutils.ConvertUnits(Nothing, cStartPoint.X, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            pPoint.Y = objutils.ConvertUnits(Nothing, cStartPoint.Y, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            pPoint.Z = objutils.ConvertUnits(Nothing, cStartPoint.Z, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

            Dim pPointEndTerm As interop.ICApiIronCAD.ZMathPoint = New interop.ICApiIronCAD.ZMathPoint
            pPointEndTerm.X = objutils.ConvertUnits(Nothing, cPtClosedTerminal.X, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            pPointEndTerm.Y = objutils.ConvertUnits(Nothing, cPtClosedTerminal.Y, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            pPointEndTerm.Z = objutils.ConvertUnits(Nothing, cPtClosedTerminal.Z, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)


            newray.MaxHitNumber = 100
            newray.RayDirection = dir_comp
            newray.RayPoint = pPoint
            newray.RayRadius = 1.0E-07
            newray.RayTestRequestTypes = 22


            Dim startdist As Double = 999999999 * 0.01
            Dim lnoElem As Long
            ' The search radius around the terminal is read from the stored "MinDistance" setting,
            ' in millimetres with a default of 3000, and converted to system length units. A hit
            ' farther than this from the terminal is ignored.
            Dim minDist As Double = Val(GetSetting("IronPROXT-Steels", "Dialog", "MinDistance", 3000))
            minDist = objutils.ConvertUnits(Nothing, minDist, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            Dim raytestcol1 As interop.ICApiIronCAD.IZArray = pScene.RayTest(newray)
            If Not raytestcol1 Is Nothing Then
                raytestcol1.Count(lnoElem)
                Dim hitnew As Boolean = False
                Dim pointres As interop.ICApiIronCAD.IZMathPoint = Nothing
                Dim pointres1 As interop.ICApiIronCAD.IZMathPoint = Nothing
                Dim norm As interop.ICApiIronCAD.IZMathVector = Nothing
                Dim elementToCut As interop.ICApiIronCAD.IZElement = Nothing
                Try
                    For i As Integer = 0 To lnoElem - 1
                        raytestcol1.Get(i, raytestresult)
                        If Not raytestresult Is Nothing Then
                            raytestentityresult = raytestresult
                            Debug.Print(raytestresult.NormalDirection.X & "  " & raytestresult.NormalDirection.Y & "   " & raytestresult.NormalDirection.Z)
                            Debug.Print(raytestresult.HitElement.Name)
                            ' Profile and wire elements, including their part forms, are skipped,
                            ' so only other kinds of element can stop the steel.
                            If raytestresult.HitElement.Type = eZElementType.Z_ELEMENT_PROFILE Or
                                raytestresult.HitElement.Type = eZElementType.Z_ELEMENT_PROFILE_PART Or
                                raytestresult.HitElement.Type = eZElementType.Z_ELEMENT_WIRE Or
                                raytestresult.HitElement.Type = eZElementType.Z_ELEMENT_WIRE_PART Then
                                Continue For
                            End If
                            ' Hits on the steel being trimmed are excluded. Each other hit is
                            ' moved to global coordinates with its own element's transform.
                            If raytestresult.HitElement.Id <> elemSteel.Id Then
                                Dim sceneelemresult1 As interop.ICApiIronCAD.IZSceneElement = raytestresult.HitElement
                                Dim matrelem1 As interop.ICApiIronCAD.IZMathMatrix
                                matrelem1 = sceneelemresult1.GetTransformToGlobal()

                                pointres = raytestresult.HitPoint.Copy
                                pointres.TransformBy(matrelem1)
                                Debug.Print(raytestresult.HitElement.Name & "       " & pointres.X * 1000 & "  " & pointres.Y * 1000 & "   " & pointres.Z * 1000)
                                Dim testvec As interop.ICApiIronCAD.ZMathVector = New interop.ICApiIronCAD.ZMathVector
                                testvec.SetPositionFromPoints(pPoint.X, pointres.X, pPoint.Y, pointres.Y, pPoint.Z, pointres.Z)
                                ' A hit is used only if the vector from the ray origin to it
                                ' points the same way as the ray, which drops any hit lying behind
                                ' the origin.
                                If Utils.GetColinearStatus(testvec, dir_comp) = Utils.ICColinearStatus.ICColinearStatus_SameDirection Then
                                    Dim dist As Double = Utils.CalcPointDistance(pointres.X, pointres.Y, pointres.Z, pPoint.X, pPoint.Y, pPoint.Z)
                                    If dist < startdist Then


                                        ' Because startdist and minDist both shrink on each
                                        ' acceptance, a later hit must beat every earlier accepted
                                        ' hit on both measures. For example, with minDist at 3 m,
                                        ' a hit 1 m from the origin but 4 m from the terminal is
                                        ' rejected.
                                        Dim distanceClosedTerminal As Double = Utils.CalcPointDistance(pointres.X, pointres.Y, pointres.Z, pPointEndTerm.X, pPointEndTerm.Y, pPointEndTerm.Z)

                                        ' A hit is accepted only if it lies closer to the terminal
                                        ' than minDist. Each accepted hit then lowers startdist and
                                        ' minDist, so the last accepted hit is both the nearest to
                                        ' the ray origin and within range of the terminal; a nearer
                                        ' hit out of range does not hide it.
                                        If distanceClosedTerminal < minDist Then
                                            startdist = dist
                                            minDist = distanceClosedTerminal
                                            hitnew = True
                                            pointres1 = pointres.Copy
                                            norm = raytestresult.NormalDirection.Copy
                                            norm.TransformBy(matrelem1)
                                            ' The element that was hit is remembered so the Face
                                            ' refers to the solid actually cut against.
                                            elementToCut = sceneelemresult1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If hitnew = True Then
                        Dim ptTemp As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
                        Dim ptTemp1 As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
                        ptTemp.X = objutils.ConvertUnits(Nothing, pointres1.X, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                        ptTemp.Y = objutils.ConvertUnits(Nothing, pointres1.Y, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                        ptTemp.Z = objutils.ConvertUnits(Nothing, pointres1.Z, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                        ptTemp1.SetPosition(norm.X, norm.Y, norm.Z)
                        Dim cFace As Face = New Face(ptTemp, ptTemp1, elementToCut)
                        Call ExtendSteelToFace(objTShapeSteel, cFace)
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Takes a face (point plus normal) and reshapes whichever end of the steel lies nearer the
    ''' face's intersection with the steel's axis. Nothing happens when FindRayPlaneIntersection
    ''' returns Nothing.
    ''' </summary>
    Private Sub ExtendSteelToFace(ByVal objTShapeSteel As Object, ByVal cFace As Face)
        Dim extCenter As ICAOCommon.ICVector4d = cFace.Center
        Dim extDirection As ICAOCommon.ICVector4d = cFace.Direction
        Dim objSteel As Object = objTShapeSteel.instanceshape
        Dim ptStart_Steel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
        Dim ptEnd_Steel As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
        Call GetFinalPoints(objSteel, ptStart_Steel, ptEnd_Steel)

        Dim planenorm As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
        planenorm.SetPositionFromPoints(ptStart_Steel.X, ptEnd_Steel.X, ptStart_Steel.Y, ptEnd_Steel.Y, ptStart_Steel.Z, ptEnd_Steel.Z)
        planenorm.Normalize()

        ' The intersection is taken between the line from the start point along the axis and the
        ' plane through the face centre with the face direction as normal.
        Dim ptIntersection As ICAOCommon.ICVector4d = FindRayPlaneIntersection(ptStart_Steel, planenorm, extCenter, extDirection)
        Dim t1 As Double
        Dim t2 As Double
        Dim t3 As Double
        If Not ptIntersection Is Nothing Then
            Dim extend As Double
            'Taglio le montanti nella direzione del terminale senza cut pi vicino
            Dim isteelobjectSteel As Object = GetIShapeSteel(objSteel)
            GetSizeBox(isteelobjectSteel, t1, t3, t2)
            ' The larger of the first and third size-box values sets the length tolerance.
            ' ApplyCutToSteel uses the same value to size its cut box.
            extend = Math.Max(t1, t3)
            ' GetEndToElaborate returns 0 for the start end, and any other value means the end
            ' end. Only that end's taper is reset, its cut removed and its length changed.
            Dim endElaborate As Integer = GetEndToElaborate(ptIntersection, ptStart_Steel, ptEnd_Steel)

            If endElaborate = 0 Then
                setStartTaperReshape(objSteel, 0, 0)
            Else
                setEndTaperReshape(objSteel, 0, 0)
            End If
            'Apply cut to steel
            Dim stopApplyCut As Boolean = False
            ' The angle between face normal and steel axis is rounded to three decimals and is
            ' compared in degrees. At 0 or 180 the face is square to the axis, so a length change
            ' alone suffices and no cut or tolerance is applied.
            Dim perpVVerify As Double = Math.Round(extDirection.AngleBetween(planenorm), 3)
            If perpVVerify <> 0 And perpVVerify <> 180 Then
                ' For angles strictly between 0 and 180, the remainder is zero only at exactly 90,
                ' where the face runs parallel to the axis and again no cut is made. Example: an
                ' angle of 45 gives tst12 = 45 and remainder 45, so the cut is applied. An angle
                ' of 90 gives 0, so it is skipped.
                Dim tst12 As Double = 180 - perpVVerify - 90
                Dim tst11 As Double = Math.IEEERemainder(tst12, 90)
                If tst11 = 0 Then
                    extend = 0
                    stopApplyCut = True
                End If
            Else
                extend = 0
                stopApplyCut = True
            End If

            ' The previous end cut is removed before the length change, so the new length and cut
            ' do not stack on the old cut.
            RemoveEndCut(objSteel, endElaborate)

            ' For an oblique face, the length is adjusted with a margin of 1.5 times the size-box
            ' extent so the end reaches past the face before the cut trims it back. For a square
            ' or parallel face the margin is zero.
            AdjustSteelLengthWithTolerance(objSteel, endElaborate, ptStart_Steel, ptEnd_Steel, ptIntersection, extend * 1.5)
            If Not stopApplyCut Then
                ApplyCutToSteel(objTShapeSteel, ptIntersection, extDirection, endElaborate)
            End If


            'Apply final cut to wall for window
            Dim nWallObj As Object = XformIZElementToTShape(Me.m_objPage, cFace.IZElement)
            Dim nWall As Object = nWallObj.instanceshape
            ' The final cut applies only when the face belongs to a shape that isIPROWindSteel
            ' accepts. The steel is updated first, so the interference check runs on the reshaped
            ' geometry, and AddFinalCutToWindSteelNew runs only if interference is found.
            Dim isWindSteel As Boolean = isIPROWindSteel(nWall)
            If isWindSteel Then
                objSteel.update()
                Dim ipart As IZPart = XFormTShapeToIZElement(cFace.IZElement.OwningDoc, objTShapeSteel)
                Dim intPerformed As Boolean = False
                ipart.CheckInterference(cFace.IZElement, intPerformed, Nothing)
                If intPerformed Then
                    AddFinalCutToWindSteelNew(objSteel, nWall, endElaborate)
                End If
            End If
            ' Both the steel and its IShape counterpart are refreshed so the scene shows the final
            ' geometry.
            objSteel.update()
            Dim objIsteel As Object = GetIShapeSteel(objSteel)
            If Not objIsteel Is Nothing Then
                objIsteel.update()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Cuts the chosen end of the steel with a box surface lying on the plane through
    ''' cPtIntersection with normal cVecDir. The cut end is then recorded, the connectors on that
    ''' end are removed and the BOM data is refreshed.
    ''' </summary>
    Private Sub ApplyCutToSteel(ByVal objTShapeSteel As Object, ByVal cPtIntersection As ICAOCommon.ICVector4d, ByVal cVecDir As ICAOCommon.ICVector4d, ByVal iEndIndex As Integer)
        Dim objSteel As Object = objTShapeSteel.instanceshape
        Dim t1 As Double
        Dim t2 As Double
        Dim t3 As Double
        Dim isteelobjectSteel As Object = GetIShapeSteel(objSteel)
        GetSizeBox(isteelobjectSteel, t1, t3, t2)
        Dim extend As Double = Math.Max(t1, t3)
        Dim utillunits As New ICAOCommon.UnitUtils
        ' The box size is four times the larger size-box value, converted from metres to page
        ' units, so the box covers the whole section.
        Dim textend As Double = utillunits.ConvertUnits(m_objPage, extend * 4, ICAOCommon.UnitUtils.ICUnit.Meter, ICAOCommon.UnitUtils.ICUnit.mUnitPage)

        ' The plane matrix is built in global coordinates and then converted into the steel's
        ' parent frame, which ApplyCut expects.
        Dim ipromatrixSteel As interop.ICApiIronCAD.IZMathMatrix = GetIZMatrixOfPlane(cPtIntersection, cVecDir)
        Dim steelElem As interop.ICApiIronCAD.IZElement = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objTShapeSteel)
        Dim ipromatrixSteelConverted As interop.ICApiIronCAD.IZMathMatrix = TransformGlobalIZMatrixToSteelParent(steelElem, ipromatrixSteel)
        Dim cutBox As interop.ICApiIronCAD.IZElement = CreateSurface(steelElem, textend)
        SetSurfaceSBox(cutBox, textend)
        ApplyCut(steelElem, cutBox, ipromatrixSteelConverted, iEndIndex)
        ' After cutting, the end index is stored on the shape, and the connectors on that same end
        ' are removed.
        SetCutVariable(objTShapeSteel, iEndIndex)
        RemoveConnectors(steelElem, iEndIndex)

        ' BOM information is rebuilt from the cut steel so the listed data matches its new shape.
        Dim objIpro As IPROSteels = New IPROSteels(steelElem, objSteel)
        objIpro.setBOMInformations(objSteel)

        objSteel.update()

    End Sub

#End Region

#Region "Extension functions"
    ''' <summary>
    ''' Maps a point through the chain of the steel's parents and returns the result in the frame of
    ''' its immediate parent's size box. Each parent's size-box-to-parent transform is collected,
    ''' then the inverses are applied starting from the outermost.
    ''' </summary>
    Private Function convertPointToParent(ByVal objSteelPart As Object, ByVal cIntPoint As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d
        Dim m_PointIni As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d
        m_PointIni.Copy(cIntPoint)
        Dim iShape As ICAOCommon.ICShape = New ICAOCommon.ICShape
        Dim matTransform As ICAOCommon.ICMatrix4d
        Dim m_SceneUtils As ICAOCommon.SceneUtils = New ICAOCommon.SceneUtils
        Dim objParent As Object
        Dim cCon As System.Collections.ArrayList = New System.Collections.ArrayList

        objParent = m_SceneUtils.GetShapeParent(objSteelPart)
        iShape.Shape = objParent
        matTransform = iShape.SizeboxToParentTransform
        cCon.Add(matTransform)

        ' The climb stops at the first parent whose SystemID is 0, and that parent's transform is
        ' also added to the list.
        Do
            If objParent.SystemID <> 0 Then
                objParent = m_SceneUtils.GetShapeParent(objParent)
                iShape.Shape = objParent
            End If
            matTransform = iShape.SizeboxToParentTransform
            cCon.Add(matTransform)
        Loop While objParent.SystemID <> 0
        m_SceneUtils = Nothing
        iShape = Nothing
        ' Walking the list backwards applies the outermost inverse first. Each matrix is inverted
        ' in place, so the collected matrices are used only once.
        For icounter As Integer = cCon.Count - 1 To 0 Step -1
            Dim objMat As ICAOCommon.ICMatrix4d = cCon(icounter)
            objMat.Invert()
            m_PointIni = objMat.MultiplyByPoint(m_PointIni)
        Next

        Return m_PointIni
    End Function
#End Region

End Class
