Imports ICADAPI = interop.ICApiIronCAD
Imports ICAD = interop.ICApiIronCADEx
Imports ICMDAPI = interop.ICApiMetaData
Imports System.Math

Partial Public Class IPRONewTrimExtend


#Region "Estensione profilati"
    ''' <summary>
    ''' Estend 
    ''' </summary>
    ''' <param name="objTShapeSteel1"></param>
    ''' <param name="objTShapeSteel2"></param>
    ''' <remarks></remarks>
    Public Sub ExtendSteels(ByVal objTShapeSteel1 As Object, ByVal objTShapeSteel2 As Object, ByVal bRemovePreviousCuts As Boolean)

        ' The task ID is created once per instance and reused by later calls.
        If (m_strTaksID = "") Then
            m_strTaksID = Guid.NewGuid.ToString
        End If

        Dim shape1 As Object = objTShapeSteel1.instanceshape
        Dim shape2 As Object = objTShapeSteel2.instanceshape

        Dim cIZSteel1 As ICADAPI.IZElement = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objTShapeSteel1)
        Dim cIZSteel2 As ICADAPI.IZElement = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objTShapeSteel2)

        Dim cStart1 As ICAOCommon.ICVector4d 'start point of first steel
        Dim cEnd1 As ICAOCommon.ICVector4d 'End point of first steel
        Dim cStart2 As ICAOCommon.ICVector4d 'Start point of second steel
        Dim cEnd2 As ICAOCommon.ICVector4d 'End point of second steel
        Dim cIntesect As ICAOCommon.ICVector4d 'Point of intersection
        Dim cFaceIntesect As ICAOCommon.ICVector4d 'Sampled point on line belonging to Steels respective face
        Dim cNormal As ICAOCommon.ICVector4d

        Dim nWhichEndSteel1 As Integer 'which end of the first steel is to be elaborated (0 for start 1 for end)
        Dim nWhichEndSteel2 As Integer 'which end of the second steel is to be elaborated (0 for start 1 for end)

        'remove attachment expression before changing steel's length
        'with the call to synch module, lengths will be set equal to the shape length
        ClearPositionExpression(shape1)
        ClearPositionExpression(shape2)

        Dim objAttachMgr As New IPROAttachmentsMgr
        objAttachMgr.SteelIZElement = cIZSteel1
        objAttachMgr.SteelTShape = objTShapeSteel1
        objAttachMgr.RemoveAttachmentExpressions(Nothing)

        objAttachMgr.SteelIZElement = cIZSteel2
        objAttachMgr.SteelTShape = objTShapeSteel2
        objAttachMgr.RemoveAttachmentExpressions(Nothing)

        cStart1 = New ICAOCommon.ICVector4d
        cEnd1 = New ICAOCommon.ICVector4d
        GetFinalPoints(shape1, cStart1, cEnd1)

        cStart2 = New ICAOCommon.ICVector4d
        cEnd2 = New ICAOCommon.ICVector4d
        GetFinalPoints(shape2, cStart2, cEnd2)

        ' The second steel's line is passed first. On Nothing neither steel is trimmed, but the
        ' position and attachment expressions removed above stay removed.
        cIntesect = CalcIntersection(cStart2, cEnd2, cStart1, cEnd1)

        If cIntesect Is Nothing Then
            Return
        End If

        ' The end points are passed in swapped order, so inside the function steel 2's points
        ' arrive as cStart1/cEnd1. This result can be Nothing.
        cFaceIntesect = CalcFaceIntersection(cStart2, cEnd2, cStart1, cEnd1, cIntesect, cIZSteel1, cIZSteel2)
        cNormal = CalcNormal(cStart2, cEnd2, cStart1, cEnd1, cIntesect)

        If Utils.isIPROTubeSteel(objTShapeSteel1.instanceshape) Then
            ' For a tube as steel 1, the face-intersection point above is replaced by the bisector
            ' point.
            cFaceIntesect = CalcBisector(cStart2, cEnd2, cStart1, cEnd1, cIntesect)
        End If

        nWhichEndSteel1 = GetEndToElaborate(cIntesect, cStart1, cEnd1)
        nWhichEndSteel2 = GetEndToElaborate(cIntesect, cStart2, cEnd2)

        ' Only the ends being joined lose their taper. This happens before GetSizeBox reads the
        ' box.
        If nWhichEndSteel1 = 0 Then
            setStartTaperReshape(shape1, 0, 0)
        Else
            setEndTaperReshape(shape1, 0, 0)
        End If
        If nWhichEndSteel2 = 0 Then
            setStartTaperReshape(shape2, 0, 0)
        Else
            setEndTaperReshape(shape2, 0, 0)
        End If

        ' Only the cuts on the two joined ends are removed. Cuts on the other ends are kept.
        If bRemovePreviousCuts Then
            RemoveEndCut(shape1, nWhichEndSteel1)
            RemoveEndCut(shape2, nWhichEndSteel2)
        End If

        'define  tapers to 0 in order to computer the sizeboxFaces, i need the steel not tapered
        'set the start taper reshape to 0 in order to be able to calculate the faces of the sizebox
        'the starttaper reshape interfere and generate a subsequent changing inside the sizebox calculation

        Dim objIshapeSteel As Object = GetIShapeSteel(shape1)

        Dim dBoxDimX As Double
        Dim dBoxDimY As Double
        Dim dBoxDimZ As Double
        'recall in order to define faces before expanding steel
        GetSizeBox(objIshapeSteel, dBoxDimX, dBoxDimY, dBoxDimZ)

        ' Only steel 1's box sets the wedge, and the same wedge is used for both steels. For a 200
        ' x 100 box the wedge is 200, so 400 goes to AdjustSteelLength and 800 mm is the surface
        ' height below.
        Dim dWedgeLenght As Double = Max(dBoxDimX, dBoxDimY)

        ' The lengths change only after GetSizeBox, so the box is read from the untrimmed,
        ' untapered steel.
        AdjustSteelLength(shape1, nWhichEndSteel1, cStart1, cEnd1, cIntesect, 2 * dWedgeLenght)
        AdjustSteelLength(shape2, nWhichEndSteel2, cStart2, cEnd2, cIntesect, 2 * dWedgeLenght)

        ' One global cut plane is shared by both steels. It is mapped into each steel's parent
        ' frame before cutting.
        Dim cMatrix As ICADAPI.IZMathMatrix = CalcCutPlaneIZMatrix(cIntesect, cNormal, cFaceIntesect)
        Dim blnMirror As Boolean

        ' Exactly one of the two cut matrices is mirrored about its XY plane: steel 1's when the
        ' joined ends differ, steel 2's when they match. This keeps the two steels on opposite
        ' sides of the shared plane.
        blnMirror = False
        If nWhichEndSteel1 = nWhichEndSteel2 Then
            blnMirror = True
        End If

        Dim cIpro As New ICAOCommon.UnitUtils
        Dim dblHeight As Double
        dblHeight = cIpro.ConvertUnits(m_objPage, dWedgeLenght * 4, ICAOCommon.UnitUtils.ICUnit.cmm, ICAOCommon.UnitUtils.ICUnit.cin)


        Dim cMatrix1 As ICADAPI.IZMathMatrix
        cMatrix1 = TransformGlobalIZMatrixToSteelParent(cIZSteel1, cMatrix)
        If Not blnMirror Then
            cMatrix1.MirrorAboutXYPlane()
        End If

        ' Each steel gets its own cutting surface of the same height.
        Dim cIZSurface As ICADAPI.IZElement = CreateSurface(cIZSteel1, dblHeight)

        ApplyCut(cIZSteel1, cIZSurface, cMatrix1, nWhichEndSteel1)
        SetCutVariable(objTShapeSteel1, nWhichEndSteel1)

        RemoveConnectors(cIZSteel1, nWhichEndSteel1)

        'these information are to be defined also whether this is the second steel of the connection, since different information are to be set anyway on the geometry changed

        Dim objIPROSteel As New IPROSteels(cIZSteel1, shape1)
        objIPROSteel.setBOMInformations(shape1)

        ''''''''criticità non riesce ad aggiornare le dimensioni
        shape1.update()


        ' The flag is the reverse of steel 1's, so steel 2 is mirrored only when both steels are
        ' joined at the same end.
        blnMirror = False
        If Not (nWhichEndSteel1 = nWhichEndSteel2) Then
            blnMirror = True
        End If

        Dim cMatrix2 As ICADAPI.IZMathMatrix
        cMatrix2 = TransformGlobalIZMatrixToSteelParent(cIZSteel2, cMatrix)
        If Not (blnMirror) Then
            cMatrix2.MirrorAboutXYPlane()
        End If

        cIZSurface = CreateSurface(cIZSteel2, dblHeight)
        ApplyCut(cIZSteel2, cIZSurface, cMatrix2, nWhichEndSteel2)

        SetCutVariable(objTShapeSteel2, nWhichEndSteel2)
        RemoveConnectors(cIZSteel2, nWhichEndSteel2)


        'these information are to be defined also whether this is the second steel of the connection, since different information are to be set anyway on the geometry changed
        Dim objIPROSteel2 As New IPROSteels(cIZSteel2, shape2)
        objIPROSteel2.setBOMInformations(shape2)

        ''''''criticità non riesce ad aggiornare le dimensioni
        shape2.update()

    End Sub

    'Return the lateral face that are more near to the 2 point of intesection on the 2 lines
    '1) intersect the 2 lines witch have the 2 vectors in input.
    '2) intersect the Z plane ot one of the 2 SteelSizeBox
    '3) find the face id that are near to the result of step 2
    '4) return the point from step 1.
    Private Function CalcFaceIntersection(ByVal cStart1 As ICAOCommon.ICVector4d, ByVal cEnd1 As ICAOCommon.ICVector4d, _
            ByVal cStart2 As ICAOCommon.ICVector4d, ByVal cEnd2 As ICAOCommon.ICVector4d, _
            ByVal cIntesect As ICAOCommon.ICVector4d, _
            ByVal cIZSteel1 As ICADAPI.IZElement, ByVal cIZSteel2 As ICADAPI.IZElement) As ICAOCommon.ICVector4d

        Dim Vettore1 As New ICAOCommon.ICVector4d
        Dim Vettore2 As New ICAOCommon.ICVector4d

        Vettore1.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        Vettore1.Normalize()
        Vettore2.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        Vettore2.Normalize()

        Dim Punto1Rotazione As New ICAOCommon.ICVector4d
        Dim NormaleRotazione As New ICAOCommon.ICVector4d

        Punto1Rotazione.SetPosition(0, 0, 0)
        NormaleRotazione.SetPosition(0, 0, 1)

        Dim WorksVector As ICAOCommon.ICVector4d

        WorksVector = Vettore1.Cross(Vettore2)
        WorksVector.Normalize()

        Dim Matrice As New ICAOCommon.ICMatrix4d
        ' Maps the origin and the Z axis onto the start point and the normal of the plane holding
        ' both lines. Inverting it below gives a frame where that plane is flat, so the
        ' intersection can be solved in X and Y. For parallel steels the cross product is zero.
        Matrice.SetRotationFromPtAndVecToPtAndVec(Punto1Rotazione, NormaleRotazione, cStart2, WorksVector)

        'Set the output matrix to the reverse direction
        Matrice.Invert()

        Dim cIPROSteel1SizeboxFaces As New IPROSteelSizeboxFaces(cIZSteel1)
        cIPROSteel1SizeboxFaces.CalculateBoundingBoxFaces()
        Dim cIPROSteel2SizeboxFaces As New IPROSteelSizeboxFaces(cIZSteel2)
        cIPROSteel2SizeboxFaces.CalculateBoundingBoxFaces()

        Dim nFace1 As Integer = -1, nFace2 As Integer = -1

        Dim dMinDist As Double = cIPROSteel1SizeboxFaces.GetMininalFaceDist(cIPROSteel2SizeboxFaces.LateralSteelFaces, nFace1, nFace2)

        ' GetMininalFaceDist leaves an index at -1 when no face pair is found, and the function
        ' then returns Nothing.
        If (nFace1 >= 0 And nFace2 >= 0) Then
            'At least we have found the right face

            'The bound points of the two faces
            Dim p1 As New ICAOCommon.ICVector4d
            Dim p2 As New ICAOCommon.ICVector4d
            Dim p3 As New ICAOCommon.ICVector4d
            Dim p2_2 As New ICAOCommon.ICVector4d

            p1.Copy(cIPROSteel1SizeboxFaces.LateralSteelFaces(nFace1).BoundPoint1)
            p2.Copy(cIPROSteel2SizeboxFaces.LateralSteelFaces(nFace2).BoundPoint1)
            p3.Copy(cIPROSteel1SizeboxFaces.LateralSteelFaces(nFace1).BoundPoint2)
            p2_2.Copy(cIPROSteel2SizeboxFaces.LateralSteelFaces(nFace2).BoundPoint2)

            'Rotate the points
            p1 = Matrice.MultiplyByPoint(p1)
            p2 = Matrice.MultiplyByPoint(p2)
            p3 = Matrice.MultiplyByPoint(p3)
            p2_2 = Matrice.MultiplyByPoint(p2_2)

            ' Intersection of two 2D lines in the rotated XY plane. Example: p1 (0,0), p3 (0,10),
            ' p2 (-5,5), p2_2 (5,5) gives a Denominatore of 100 and a Numeratore1 of 50. So pa1 is
            ' 0.5 and the point is (0,5).
            Dim Denominatore As Double = (p3.Y - p1.Y) * (p2_2.X - p2.X) - (p3.X - p1.X) * (p2_2.Y - p2.Y)
            Dim Numeratore1 As Double = (p3.X - p1.X) * (p2.Y - p1.Y) - (p3.Y - p1.Y) * (p2.X - p1.X)
            Dim Numeratore2 As Double = (p2_2.X - p2.X) * (p2.Y - p1.Y) - (p2_2.Y - p2.Y) * (p2.X - p1.X)

            ' A zero denominator means the two face edges are parallel or collinear. Both cases
            ' give Nothing.
            If Denominatore = 0 Then
                If Numeratore1 = 0 AndAlso Numeratore2 = 0 Then
                    Return Nothing
                Else
                    Return Nothing
                End If
            Else

                Try
                    Dim pa1 As Double
                    Dim pa2 As Double
                    pa1 = Numeratore1 / Denominatore
                    pa2 = Numeratore2 / Denominatore

                    Dim Intersezione As New ICAOCommon.ICVector4d
                    Intersezione.X = p2.X + pa1 * (p2_2.X - p2.X)
                    Intersezione.Y = p2.Y + pa1 * (p2_2.Y - p2.Y)
                    ' Z comes from p1, so the result lies at the height of steel 1's face bound
                    ' point in the rotated frame.
                    Intersezione.Z = p1.Z

                    'Rotate the point for the output
                    Matrice.Invert()
                    Intersezione = Matrice.MultiplyByPoint(Intersezione)

                    Return Intersezione
                Catch ex As Exception
                    Return Nothing
                End Try

            End If
        Else
            'We have a problem
        End If
        Return Nothing


    End Function

    ''' <summary>
    ''' Estend the first profile to respect the position of the second reference steel
    ''' </summary>
    ''' <param name="objTShapeSteel">Steel that will be extended</param>
    ''' <param name="objTShapeRefSteel">Reference steel</param>
    ''' <remarks></remarks>
    ''' 
    Private Sub ExtendSteelRespectReferenceSteel(ByVal objTShapeSteel As Object, ByVal objTShapeRefSteel As Object)
        Dim shape1 As Object = objTShapeSteel.instanceshape
        Dim shape2 As Object = objTShapeRefSteel.instanceshape

        ' Only the extended steel loses its attachment expressions. The reference steel is not
        ' changed.
        Dim cIZSteel1 As ICADAPI.IZElement = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objTShapeSteel)

        Dim objAttachMgr As New IPROAttachmentsMgr
        objAttachMgr.SteelIZElement = cIZSteel1
        objAttachMgr.SteelTShape = objTShapeSteel
        objAttachMgr.RemoveAttachmentExpressions(Nothing)

        Dim cStart1 As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d    'start point of first steel
        Dim cEnd1 As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d      'End point of first steel
        Dim cStart2 As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d    'Start point of second steel
        Dim cEnd2 As ICAOCommon.ICVector4d = New ICAOCommon.ICVector4d      'End point of second steel
        Dim cIntesect As ICAOCommon.ICVector4d      'Point of intersection

        GetFinalPoints(shape1, cStart1, cEnd1)

        GetFinalPoints(shape2, cStart2, cEnd2)

        cIntesect = CalcIntersection(cStart2, cEnd2, cStart1, cEnd1)

        ' The attachment expressions removed above stay removed when there is no intersection.
        If cIntesect Is Nothing Then
            Return
        End If

        Dim NewEndPoint As New ICAOCommon.ICVector4d
        'Setup the match end of the shape to the intersection point
        NewEndPoint.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        NewEndPoint.Normalize()

        ' This tests the steel being extended, not the reference steel.
        Dim bTypeWind1 As Boolean = Utils.isIPROWindSteel(shape1)


        Dim cIZSteel As ICADAPI.IZElement
        cIZSteel = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objTShapeRefSteel)

        'get the steelbody
        Dim SteelSceneElement As ICADAPI.IZSceneElement = cIZSteel
        Dim SteelTransform As ICADAPI.IZMathMatrix
        SteelTransform = SteelSceneElement.GetTransformToGlobal()

        Dim Steelpart As ICADAPI.IZPart = cIZSteel
        Dim SteelBody As ICADAPI.IZBody = Steelpart.GetBody(True)

        Dim cBodyFaces As ICADAPI.IZBodyFace = SteelBody

        Dim lngFaceIds As Object = SteelBody.GetFaceIds()

        Dim nFace As Integer = -1
        ' These are sentinel distances that any real hit replaces. If no planar face is hit,
        ' blnFoundIntersection stays False and the steel is left as it is.
        Dim nFaceYesterday As Double = 10000000000000000
        Dim nFaceAfterYesterday As Double = 10000000000000000
        Dim FinalPoint As New ICAOCommon.ICVector4d
        Dim BeforeFinalPoint As New ICAOCommon.ICVector4d
        Dim blnFoundIntersection As Boolean

        Dim nf As Integer
        Dim nfMax As Integer = lngFaceIds.length - 1
        For nf = 0 To nfMax
            If cBodyFaces(lngFaceIds(nf)) = ICADAPI.eZSurfaceType.Z_SURFACE_PLANE Then

                Dim pPoint As ICADAPI.ZMathPoint = Nothing
                Dim pNorm As ICADAPI.ZMathVector = Nothing

                cBodyFaces.GetFaceMidInfo(lngFaceIds(nf), pPoint, pNorm)

                Debug.Print(lngFaceIds(nf) & "  :   " & pNorm.X & "   " & pNorm.Y & "    " & pNorm.Z)
                ' The normal is still in the reference steel's local frame here. Only faces with
                ' no local Z component, after rounding to 3 decimals, are kept.
                If (Math.Round(pNorm.Z, 3) <> 0) Then
                    Continue For
                End If

                'trasformo il punto e il vettore normale in globale
                pNorm.TransformBy(SteelTransform)
                pPoint.TransformBy(SteelTransform)

                'trasformo il punto in mm
                Dim ptMid As New ICAOCommon.ICVector4d
                Dim vecNorm As New ICAOCommon.ICVector4d
                Dim cIpro As New ICAOCommon.UnitUtils

                ptMid.X = cIpro.ConvertUnits(m_objPage, pPoint.X, ICAOCommon.UnitUtils.ICUnit.cin, ICAOCommon.UnitUtils.ICUnit.cmm)
                ptMid.Y = cIpro.ConvertUnits(m_objPage, pPoint.Y, ICAOCommon.UnitUtils.ICUnit.cin, ICAOCommon.UnitUtils.ICUnit.cmm)
                ptMid.Z = cIpro.ConvertUnits(m_objPage, pPoint.Z, ICAOCommon.UnitUtils.ICUnit.cin, ICAOCommon.UnitUtils.ICUnit.cmm)

                vecNorm.SetPosition(pNorm.X, pNorm.Y, pNorm.Z)

                Dim FacePoint As ICAOCommon.ICVector4d       'Point of intersection between starting vector and middle point of face plane

                FacePoint = FindRayPlaneIntersection(cStart1, NewEndPoint, ptMid, vecNorm)

                If Not FacePoint Is Nothing Then
                    ' Wind case: the face hit closest to the centre-line intersection wins. On an
                    ' exact tie, the one closer to the extended steel's start wins.
                    If bTypeWind1 Then
                        'The reference steel is a ipro wind bar so we detect the face that nearest this steel
                        Dim dCurDistance As Double = Utils.CalcPointDistance(cIntesect, FacePoint)
                        If dCurDistance < nFaceYesterday Then
                            nFaceYesterday = dCurDistance
                            nFaceAfterYesterday = Utils.CalcPointDistance(FacePoint, cStart1)
                            blnFoundIntersection = True

                            FinalPoint.SetPosition(FacePoint.X, FacePoint.Y, FacePoint.Z)
                            ' This holds the winning face normal, not a point. Later code uses it
                            ' as a plane normal and for the angle.
                            BeforeFinalPoint.SetPosition(vecNorm.X, vecNorm.Y, vecNorm.Z)

                        ElseIf dCurDistance = nFaceYesterday Then
                            Dim DistancePoints As Double = Utils.CalcPointDistance(FacePoint, cStart1)

                            If nFaceAfterYesterday > DistancePoints Then
                                nFaceAfterYesterday = DistancePoints
                                blnFoundIntersection = True

                                FinalPoint.SetPosition(FacePoint.X, FacePoint.Y, FacePoint.Z)
                                BeforeFinalPoint.SetPosition(vecNorm.X, vecNorm.Y, vecNorm.Z)

                            End If
                        End If
                    Else
                        'The reference steel is a generic so we detect the face that nearest this steel
                        Dim DistancePoints As Double = Utils.CalcPointDistance(FacePoint, cStart1)

                        If nFaceYesterday > DistancePoints Then
                            nFaceYesterday = DistancePoints
                            blnFoundIntersection = True

                            FinalPoint.SetPosition(FacePoint.X, FacePoint.Y, FacePoint.Z)
                            BeforeFinalPoint.SetPosition(vecNorm.X, vecNorm.Y, vecNorm.Z)

                        End If
                    End If
                End If

            End If
        Next nf

        Dim dBoxDimX As Double
        Dim dBoxDimY As Double
        Dim dBoxDimZ As Double
        If blnFoundIntersection Then
            Dim objIshapeSteel As Object = GetIShapeSteel(shape1)
            GetSizeBox(objIshapeSteel, dBoxDimX, dBoxDimY, dBoxDimZ)
            Dim dWedgeLenght As Double = Max(dBoxDimX, dBoxDimY)


            Dim nWhichEndSteel1 As Integer 'which end of the first steel is to be elaborated (0 for start 1 for end)

            ' The end is chosen from the face point, not from the centre-line intersection.
            nWhichEndSteel1 = GetEndToElaborate(FinalPoint, cStart1, cEnd1)

            'set the tapers to 0 in order to have the steel without it shape reference and teh calculation of the insizebox return the right values
            If nWhichEndSteel1 = 0 Then
                setStartTaperReshape(shape1, 0, 0)
            Else
                setEndTaperReshape(shape1, 0, 0)
            End If

            Dim bNoWeld As Boolean = False

            ' Angle between the chosen face normal and the steel axis, compared in degrees. At 0
            ' or 180 the axis meets the face square, so no wedge and no cut. A value of 90 also
            ' gives a dRotAngle of 0 and no cut. For example, 30 gives dRotAngle 60, and the
            ' remainder -30 is not 0, so the cut is kept. All of these tests are exact equalities.
            Dim dAngle As Double = BeforeFinalPoint.AngleBetween(NewEndPoint)
            If Not (dAngle = 0) And Not (dAngle = 180) Then
                Dim dRotAngle As Double = 180 - dAngle - 90
                If (Math.IEEERemainder(dRotAngle, 90) = 0) Then
                    dWedgeLenght = 0
                    bNoWeld = True
                End If
            Else
                dWedgeLenght = 0
                bNoWeld = True
            End If

            If Not bTypeWind1 Then
                ' The extension allowance is 1.5 times the wedge, or 0 when no cut is needed. The
                ' old end cut is removed before the new one is applied.
                AdjustSteelLengthWithTolerance(shape1, nWhichEndSteel1, cStart1, cEnd1, FinalPoint, dWedgeLenght * 1.5)
                RemoveEndCut(shape1, nWhichEndSteel1)
                If Not bNoWeld Then
                    ApplyCutToSteel(objTShapeSteel, FinalPoint, BeforeFinalPoint, nWhichEndSteel1)
                End If

                ''''''criticità non riesce ad aggiornare le dimensioni
                shape1.update()
            Else
                'Estensione della windsteel

                Dim nSteelType1 As Integer = Utils.GetSteelType(shape1)
                Dim nSteelType2 As Integer = Utils.GetSteelType(shape2)

                Dim vec1Start As New ICAOCommon.ICVector4d
                Dim vec1End As New ICAOCommon.ICVector4d
                Dim vec1 As New ICAOCommon.ICVector4d

                ' End points are read again after the taper reset above.
                GetFinalPoints(shape1, vec1Start, vec1End)

                vec1.SetPositionFromPoints(vec1Start.X, vec1End.X, vec1Start.Y, vec1End.Y, vec1Start.Z, vec1End.Z)
                vec1.Normalize()

                Dim InterPoint As ICAOCommon.ICVector4d

                ' Plane through the chosen face point with that face's normal.
                InterPoint = FindRayPlaneIntersection(vec1Start, vec1, FinalPoint, BeforeFinalPoint)

                If Not InterPoint Is Nothing Then
                    Dim nRefEndSteel As Integer = GetEndToElaborate(InterPoint, vec1Start, vec1End)

                    Dim cIZSteep1 As ICADAPI.IZElement
                    cIZSteep1 = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, objTShapeSteel)

                    ' For steels of different types, the steel is extended by a fixed allowance.
                    ' The allowance is 2 in unit 1, converted to mm and rounded to a whole number
                    ' by CInt. The end cut is then shaped from the reference steel's section.
                    If nSteelType2 <> nSteelType1 Then

                        Dim cIpro As New ICAOCommon.UnitUtils
                        Dim dWedge As Integer = CInt(cIpro.ConvertUnits(m_objPage, 2, CType(1, ICAOCommon.UnitUtils.ICUnit), ICAOCommon.UnitUtils.ICUnit.cmm))

                        AdjustSteelLength(shape1, nRefEndSteel, cStart1, cEnd1, InterPoint, dWedge)

                        Dim shape2Sezionata As Object = GetIShapeSteel(shape2)
                        AddFinalCutToWindSteel(shape1, shape2Sezionata, nRefEndSteel)

                        RemoveConnectors(cIZSteep1, nRefEndSteel)
                    Else
                        ' For steels of the same type, the steel is extended exactly to the plane,
                        ' and the cut is made without the reference section.
                        AdjustSteelLength(shape1, nRefEndSteel, cStart1, cEnd1, InterPoint, 0)

                        AddFinalCutToWindSteel(shape1, nRefEndSteel)
                        RemoveConnectors(cIZSteep1, nRefEndSteel)
                    End If
                End If
            End If

        End If
    End Sub
#End Region
End Class
