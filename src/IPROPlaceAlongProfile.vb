' Places copies of a steel part along every curve of a 2D profile, starting at the curve chosen by
' index and wrapping round to the ones before it. The caller's steel is taken to sit on the chosen
' curve. Each other curve gets an unlinked copy whose extrude length becomes the curve's endpoint
' distance, oriented along the curve, turned about its own axis to match the piece before it, and
' shifted by the offset the original has from its curve start. PlaceSteelsOnProfile sets
' m_cIZProfileElement and m_objPage, which GetOffsetPoint, verifyRotation and SetExtension read
' afterwards. Once all pieces exist, every pair whose curve endpoints meet is extended through
' IPRONewTrimExtend.
Imports interop.ICApiIronCAD
Imports IPROSteelsCLS

Public Class IPROPlaceAlongProfile
#Region "IPROPlaceAlongProfile -Membri della classe"
    ''' <summary>
    ''' Page of the steel's application, set by PlaceSteelsOnProfile; SetExtension hands it to the
    ''' trim/extend tool.
    ''' </summary>
    Private m_objPage As Object
    ''' <summary>
    ''' Set first thing in PlaceSteelsOnProfile; GetOffsetPoint and verifyRotation read it without
    ''' checking for Nothing.
    ''' </summary>
    Private m_cIZProfileElement As IZElement 'contiene l'elemento di disegno di riferimento

#End Region
#Region "IPROPlaceAlongProfile -metodi della classe"
    ''' <summary>
    ''' Works in three phases: reorder the curve ids, place one piece per curve with each piece's
    ''' rotation derived from the piece placed just before it, then extend touching pieces.
    ''' Exceptions are rethrown unchanged, so pieces created before a failure stay in the model.
    ''' </summary>
    Public Sub PlaceSteelsOnProfile(cSteel As IPROSteels, cIZProfileElm As IZElement, iElmIndex As Integer)
        m_cIZProfileElement = cIZProfileElm

        m_objPage = cSteel.ShapePart.application.activepage
        Dim cUtilities As New IPROUnits(cIZProfileElm)

        Try
            Dim izpProfile As IZProfile
            izpProfile = cIZProfileElm
            ' A profile with no curves places nothing and extends nothing.
            If izpProfile.GetCurvesCount() <= 0 Then
                Return
            End If
            Dim colCurveIds = izpProfile.GetCurveIds()
            ' iElmIndex must be a valid index into the curve-id array, because the two loops below
            ' fill exactly length slots.
            Dim iCurveIds(colCurveIds.length - 1) As Integer

            'Prendo i curve dal primo selezionato
            Dim iCount As Integer = 0
            ' Rotates the id list so the chosen curve comes first; e.g. ids a,b,c,d with index 2
            ' become c,d,a,b.
            For i As Integer = iElmIndex To colCurveIds.length - 1
                iCurveIds(iCount) = colCurveIds(i)
                iCount += 1
            Next

            For i As Integer = 0 To iElmIndex - 1
                iCurveIds(iCount) = colCurveIds(i)
                iCount += 1
            Next

            Dim cListElm As New List(Of ElemOnProfile)
            Dim cIZElmLnk1 As IZElement = cSteel.IZElementPart
            Dim iZsceneElmLnk As IZSceneElement
            iZsceneElmLnk = cIZElmLnk1

            Dim cIZSceneElm1 As IZSceneElement
            cIZSceneElm1 = cIZElmLnk1

            Dim cIZSceneElmProfile As IZSceneElement = cIZProfileElm

            ' Profile-to-parent transform; every curve frame is combined with it so new pieces
            ' land in the same space as the profile.
            Dim cIZMtrxVecProfile As IZMathMatrix = cIZSceneElmProfile.GetTransformToParent
            Dim izMathUtility As IZMathUtility
            izMathUtility = cIZProfileElm.Application
            ' Computed once from the original steel and reused unchanged for every copy; it needs
            ' m_cIZProfileElement, already set above.
            Dim cIZPtOffset As IZMathVector = GetOffsetPoint(iZsceneElmLnk, iElmIndex)

            'Traccia iniziale
            Dim cIZNormDirStart As New ZMathVector
            ' Z axis of the profile sketch carried into parent space, i.e. the profile plane
            ' normal, the reference for both angle measurements and for verifyRotation's planarity
            ' test.
            cIZNormDirStart.Z = 1
            cIZNormDirStart.TransformBy(cIZMtrxVecProfile)
            Dim dAngRotation As Double = 0

            For i As Integer = 0 To iCurveIds.Length - 1
                If i = 0 Then
                    'Il primo elemento e' il profilato selezionato
                    Dim cIZPoint1, cIZPoint2, cIZVecTgt As Object
                    ' Index 0 is the chosen curve: no copy is made, the existing steel is recorded
                    ' with that curve's endpoints and becomes the "previous" piece for the next
                    ' curve.
                    izpProfile.EvaluateCurve(iCurveIds(i), 0, cIZPoint1, cIZVecTgt)
                    izpProfile.EvaluateCurve(iCurveIds(i), 1, cIZPoint2, cIZVecTgt)

                    Dim ZElmOnPrf As New ElemOnProfile(cIZPoint1, cIZPoint2, cSteel.IZElementPart)
                    cListElm.Add(ZElmOnPrf)
                    cIZSceneElm1 = cSteel.IZElementPart
                Else
                    Dim cIZPoint1, cIZPoint2, cIZVecTgt As Object
                    izpProfile.EvaluateCurve(iCurveIds(i), 0, cIZPoint1, cIZVecTgt)
                    izpProfile.EvaluateCurve(iCurveIds(i), 1, cIZPoint2, cIZVecTgt)
                    ' Straight distance between the curve's endpoints in the sketch XY plane; it
                    ' becomes the copy's extrude length.
                    Dim dDist As Double = Utils.CalcPointDistance(cIZPoint1(0), cIZPoint1(1), 0, cIZPoint2(0), cIZPoint2(1), 0)

                    Dim IZPointOnAxis As New ZMathPoint
                    Dim IZNormYDir As New ZMathVector
                    IZNormYDir.Z = 1
                    Dim cIZPtCurveStart As New ZMathPoint
                    cIZPtCurveStart.X = cIZPoint1(0)
                    cIZPtCurveStart.Y = cIZPoint1(1)
                    Dim cIZVecCurveDir As New ZMathVector
                    cIZVecCurveDir.X = cIZVecTgt(0)
                    cIZVecCurveDir.Y = cIZVecTgt(1)
                    ' Frame mapping the origin and Z axis onto the curve start and tangent. The
                    ' tangent comes from the second EvaluateCurve call (parameter 1), which
                    ' overwrote the first. The steel's extrusion axis therefore follows the curve.
                    Dim cIZMtrxCurve As IZMathMatrix = izMathUtility.CreateMathMatrixTransformPointVectorTo(IZPointOnAxis, IZNormYDir, cIZPtCurveStart, cIZVecCurveDir)
                    Dim cIZMtrxCurveProfile As IZMathMatrix = cIZMtrxCurve.Copy
                    cIZMtrxCurveProfile.MultiplyBy(cIZMtrxVecProfile)

                    If i > 0 Then
                        'Calcolo la distanza che c'è tra la curva considerata e la precedente
                        Dim cIZPoint1OnY, cIZPoint2OnY, cIZVecTgtStart As Object
                        ' Previous curve's endpoint distance, used to put the second test point at
                        ' the far end of the previous piece.
                        izpProfile.EvaluateCurve(iCurveIds(i - 1), 0, cIZPoint1OnY, cIZVecTgtStart)
                        izpProfile.EvaluateCurve(iCurveIds(i - 1), 1, cIZPoint2OnY, cIZVecTgtStart)
                        Dim dDistPrev As Double = Utils.CalcPointDistance(cIZPoint1OnY(0), cIZPoint1OnY(1), 0, cIZPoint2OnY(0), cIZPoint2OnY(1), 0)

                        'Porto la normale nella direzione Y del profilato precedente
                        Dim cIZVecTgtPrev As IZMathVector
                        cIZVecTgtPrev = New ZMathVector
                        cIZVecTgtPrev.X = 0
                        cIZVecTgtPrev.Y = 1
                        cIZVecTgtPrev.Z = 0
                        ' cIZSceneElm1 is the piece placed for the previous curve, so its own
                        ' transform gives its real orientation.
                        Dim cIZMtrxSceneSteel As IZMathMatrix = cIZSceneElm1.GetTransformToParent
                        cIZVecTgtPrev.TransformBy(cIZMtrxSceneSteel)
                        ' Calcolo nel sistema di riferimento del profilato precedente le coordinate del primo punto
                        Dim cIZVecPrevPoint1OnY As IZMathPoint
                        cIZVecPrevPoint1OnY = New ZMathPoint
                        cIZVecPrevPoint1OnY.X = 0.01
                        cIZVecPrevPoint1OnY.Y = 0.08
                        cIZVecPrevPoint1OnY.Z = 0
                        ' The same local section point (X 0.01, Y 0.08) as in verifyRotation's
                        ' test point; the three points must share these X,Y values for the
                        ' planarity test to compare like with like.
                        cIZVecPrevPoint1OnY.TransformBy(cIZMtrxSceneSteel)
                        ' Idem per il secondo punto aggiungendo la lunghezza della curva precedente
                        Dim cIZVecPrevPoint2OnY As IZMathPoint
                        cIZVecPrevPoint2OnY = New ZMathPoint
                        cIZVecPrevPoint2OnY.X = 0.01
                        cIZVecPrevPoint2OnY.Y = 0.08
                        cIZVecPrevPoint2OnY.Z = dDistPrev
                        cIZVecPrevPoint2OnY.TransformBy(cIZMtrxSceneSteel)
                        ' Versore Y della sezione dei tubolari trasformato sulla curva corrente
                        Dim cIZVecY As IZMathVector
                        cIZVecY = New ZMathVector
                        cIZVecY.X = 0
                        cIZVecY.Y = 1
                        cIZVecY.Z = 0
                        ' Section Y axis of the new piece before any roll about its axis.
                        cIZVecY.TransformBy(cIZMtrxCurveProfile)

                        ' Calcolo ora l'angolo che il lato del profilo precedente forma rispetto alla NormaleStart Iniziale
                        Dim dDotProd As Double = cIZNormDirStart.Dot(cIZVecTgtPrev)

                        ' Clamps rounding drift, because Math.Acos returns NaN outside -1..1.
                        If dDotProd > 1 Then dDotProd = 1

                        If dDotProd < -1 Then dDotProd = -1
                        Dim dAngRad As Double = Math.Acos(dDotProd)
                        Dim dAngDeg As Double = dAngRad * (180.0# / Math.PI)
                        ' Ora calcolo l'angolo che il lato forma con cIZVecY
                        dDotProd = cIZNormDirStart.Dot(cIZVecY)
                        If dDotProd > 1 Then dDotProd = 1
                        If dDotProd < -1 Then dDotProd = -1
                        Dim dAngRadY As Double = Math.Acos(dDotProd)
                        Dim dAngDegY As Double = dAngRadY * (180.0# / Math.PI)
                        ' Roll needed is the difference of the two angles to the plane normal;
                        ' e.g. previous Y at 90° and new Y at 60° gives -30, and if no variant of
                        ' -30 passes, the sum 150 is tried next.
                        dAngRotation = dAngDegY - dAngDeg
                        dAngRotation = verifyRotation(cIZVecPrevPoint1OnY, cIZVecPrevPoint2OnY, cIZNormDirStart, cIZPtOffset, cIZMtrxCurveProfile, dAngRotation)
                        ' 999 is verifyRotation's "no candidate passed" value; after both attempts
                        ' fail the piece is placed with no roll.
                        If dAngRotation = 999 Then  ' Non ho trovato la trasformazione Base prendo l'altra
                            dAngRotation = verifyRotation(cIZVecPrevPoint1OnY, cIZVecPrevPoint2OnY, cIZNormDirStart, cIZPtOffset, cIZMtrxCurveProfile, dAngDegY + dAngDeg)
                            If dAngRotation = 999 Then
                                dAngRotation = 0
                            End If
                        End If
                    End If

                    Dim IZMtrxRotationY As IZMathMatrix
                    ' Same construction verifyRotation tested: roll about the local Z axis through
                    ' the origin, combined with the curve frame.
                    IZMtrxRotationY = izMathUtility.CreateRotationMathMatrixAboutAxis(dAngRotation * Math.PI / 180, IZPointOnAxis, IZNormYDir)
                    IZMtrxRotationY.MultiplyBy(cIZMtrxCurveProfile)

                    'Creo una copia del profilato e la scollego dall'originale
                    Dim cIZMtrxLink As New ZMathMatrix
                    ' The matrix passed here is replaced by SetTransformToParent below.
                    Dim colLinks As Object = iZsceneElmLnk.CreateLinks(1, cIZMtrxLink)
                    Dim cIZSceneElmNew As IZSceneElement = colLinks(0)
                    cIZSceneElmNew.Unlink()
                    ' Sets the copy's extrude length before it is positioned.
                    SetSizeboxLength(cIZSceneElmNew, dDist)

                    ' Transforming a copy keeps cIZPtOffset as computed for the next curves.
                    Dim cIZVecOffset As IZMathVector = cIZPtOffset.Copy
                    cIZVecOffset.TransformBy(IZMtrxRotationY)
                    Debug.Print(cIZVecOffset.X & "      " & cIZVecOffset.Y & "       " & cIZVecOffset.Z)
                    Dim IZMtrxTrnslOff As IZMathMatrix = izMathUtility.CreateTranslationMathMatrix(cIZVecOffset)
                    IZMtrxRotationY.MultiplyBy(IZMtrxTrnslOff)
                    ' Final placement is roll, curve frame and profile transform, followed by the
                    ' rotated offset translation.
                    cIZSceneElmNew.SetTransformToParent(IZMtrxRotationY)
                    Dim cIZPart As IZPart = cIZSceneElmNew
                    cIZPart.Update()

                    Dim ZElmOnPrf As New ElemOnProfile(cIZPoint1, cIZPoint2, cIZSceneElmNew)
                    cListElm.Add(ZElmOnPrf)
                    ' The new piece becomes the reference for the next curve's roll angle.
                    cIZSceneElm1 = cIZSceneElmNew
                End If
            Next
            ' Runs only after every piece exists, because connections are searched over the whole
            ' list.
            SetSteelsExtension(cListElm)

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Compares each pair once (j &gt; i), so a closed loop of n curves makes n(n-1)/2 checks. A
    ''' piece can be extended against several neighbours, and every matching pair is passed to
    ''' SetExtension.
    ''' </summary>
    Private Sub SetSteelsExtension(cListElm As List(Of ElemOnProfile))
        For i As Integer = 0 To cListElm.Count - 1
            Dim el1 As ElemOnProfile
            el1 = cListElm.Item(i)
            For j As Integer = i + 1 To cListElm.Count - 1
                Dim el2 As ElemOnProfile
                el2 = cListElm.Item(j)
                ' Both entries of a matching pair are marked processed.
                If VerifyConnection(el1, el2) = True Then
                    ' Applico l'offset
                    SetExtension(el1.ProfileElm, el2.ProfileElm)
                    el2.Elaborated = True
                    el1.Elaborated = True
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' True when any endpoint of the first curve coincides in sketch X and Y with any endpoint of
    ''' the second. Coordinates are sketch-local, so only curves of the same profile can be
    ''' compared.
    ''' </summary>
    Private Function VerifyConnection(cEl1 As ElemOnProfile, cEl2 As ElemOnProfile) As Boolean
        Dim bReturn As Boolean = False
        If IsValEqual(cEl1.PtStart.X, cEl2.PtStart.X) And IsValEqual(cEl1.PtStart.Y, cEl2.PtStart.Y) Then
            Return True
        End If
        If IsValEqual(cEl1.PtEnd.X, cEl2.PtStart.X) And IsValEqual(cEl1.PtEnd.Y, cEl2.PtStart.Y) Then
            Return True
        End If
        If IsValEqual(cEl1.PtStart.X, cEl2.PtEnd.X) And IsValEqual(cEl1.PtStart.Y, cEl2.PtEnd.Y) Then
            Return True
        End If
        If IsValEqual(cEl1.PtEnd.X, cEl2.PtEnd.X) And IsValEqual(cEl1.PtEnd.Y, cEl2.PtEnd.Y) Then
            Return True
        End If
        Return bReturn
    End Function
    ''' <summary>
    ''' Scales both values by 1000 before the 0.0001 test, so the tolerance on the raw values is
    ''' 1e-7; e.g. 0.5 and 0.50000005 give a difference of 0.00005 and count as equal.
    ''' </summary>
    Private Function IsValEqual(dbl1 As Double, dbl2 As Double) As Boolean
        Dim tmpVal As Double = dbl1 * 1000 - dbl2 * 1000

        If Math.Abs(tmpVal) < 0.0001 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Tries ten roll angles in a fixed order. For each, it places a test point on the rolled new
    ''' piece and checks whether that point and the previous piece's two points span a plane
    ''' parallel to the profile plane. The first passing angle is returned, otherwise 999. The
    ''' matrix argument is the curve frame already combined with the profile transform.
    ''' </summary>
    Private Function verifyRotation(cIZVecPrevPoint1OnY As IZMathPoint, cIZVecPrevPoint2OnY As IZMathPoint,
                          cIZNormDir As IZMathVector, cIZPtOffset As IZMathVector, cIZMtrxVecProfile As IZMathMatrix, dAngRotation As Double) As Double
        Const _NOROT As Double = 999
        Dim IZMtrxRotationY As IZMathMatrix
        Dim IZPointOnAxis As IZMathPoint
        Dim IZNormYDir As IZMathVector
        Dim izMathUtility As IZMathUtility
        izMathUtility = m_cIZProfileElement.Application
        Dim dTakeAngle As Double = _NOROT

        IZPointOnAxis = New ZMathPoint
        IZNormYDir = New ZMathVector
        IZNormYDir.Z = 1

        ' Prova ad una Rotazione di dAngRotation
        'ma il lato non va sul piano giusto di disegno

        Debug.Print("Pto1   : " & cIZVecPrevPoint1OnY.X * 1000 & "    " & cIZVecPrevPoint1OnY.Y * 1000 & "    " & cIZVecPrevPoint1OnY.Z * 1000)
        Debug.Print("Pto2   : " & cIZVecPrevPoint2OnY.X * 1000 & "    " & cIZVecPrevPoint2OnY.Y * 1000 & "    " & cIZVecPrevPoint2OnY.Z * 1000)
        Dim cIZPtMidStart As IZMathPoint = New ZMathPoint
        cIZPtMidStart.X = 0.01
        cIZPtMidStart.Y = 0.08
        ' Z = 1 puts the test point along the new piece's axis, away from the plane of the
        ' previous piece's points.
        cIZPtMidStart.Z = 1
        Dim iItemRot As Integer = 0
        Do
            Dim dCurAngle As Double = 0
            ' For dAngRotation 30 the order is 30, -30, 210, -150, 150, -210, 120, -60, 60, -120.
            Select Case iItemRot
                Case 0
                    dCurAngle = dAngRotation
                Case 1
                    dCurAngle = -dAngRotation
                Case 2
                    dCurAngle = dAngRotation + 180
                Case 3
                    dCurAngle = dAngRotation - 180
                Case 4
                    dCurAngle = -dAngRotation + 180
                Case 5
                    dCurAngle = -dAngRotation - 180
                Case 6
                    dCurAngle = dAngRotation + 90
                Case 7
                    dCurAngle = dAngRotation - 90
                Case 8
                    dCurAngle = -dAngRotation + 90
                Case 9
                    dCurAngle = -dAngRotation - 90
            End Select
            ' Any exception while testing one angle only skips that angle.
            Try
                IZMtrxRotationY = izMathUtility.CreateRotationMathMatrixAboutAxis(dCurAngle * Math.PI / 180, IZPointOnAxis, IZNormYDir)
                IZMtrxRotationY.MultiplyBy(cIZMtrxVecProfile)
                ' The steel matrix is built on a copy so the offset is rotated by the rolled frame
                ' before the translation is appended.
                Dim IZMthMtrxSteel As IZMathMatrix = IZMtrxRotationY.Copy

                Dim cIZVecOffset As IZMathVector = cIZPtOffset.Copy
                cIZVecOffset.TransformBy(IZMthMtrxSteel)
                Dim IZMtrxTrnslOff As IZMathMatrix = izMathUtility.CreateTranslationMathMatrix(cIZVecOffset)
                IZMthMtrxSteel.MultiplyBy(IZMtrxTrnslOff)

                Dim cPtTestSec3 As IZMathPoint
                cPtTestSec3 = cIZPtMidStart.Copy
                cPtTestSec3.TransformBy(IZMthMtrxSteel)
                Debug.Print("Pto3   : " & cPtTestSec3.X * 1000 & "    " & cPtTestSec3.Y * 1000 & "    " & cPtTestSec3.Z * 1000)
                Debug.Print("Rot    : " & dCurAngle)
                Dim cIZVecPlNorm As IZMathVector
                ' If the three points were collinear their cross product would be zero, so no
                ' valid plane normal results.
                cIZVecPlNorm = GetPlaneNormal(cIZVecPrevPoint1OnY, cIZVecPrevPoint2OnY, cPtTestSec3)
                Dim cColColin As Utils.ICColinearStatus
                cColColin = Utils.GetColinearStatus(cIZVecPlNorm, cIZNormDir)
                ' Any status other than NotColinear is accepted, so a normal pointing either way
                ' along the profile normal passes.
                If cColColin <> Utils.ICColinearStatus.ICColinearStatus_NotColinear Then
                    dTakeAngle = dCurAngle
                    Exit Do
                End If
            Catch ex As Exception

            End Try

            iItemRot += 1
        Loop While iItemRot <= 9

        Return dTakeAngle

    End Function
    ''' <summary>
    ''' Cross product (P1-P2) × (P1-P3), normalized; its direction follows the point order.
    ''' </summary>
    Private Function GetPlaneNormal(cP1 As IZMathPoint, cP2 As IZMathPoint, cP3 As IZMathPoint) As IZMathVector
        Dim dXVec, dYVec, dZVec As Double


        dXVec = (cP1.Y - cP2.Y) * (cP1.Z - cP3.Z) - (cP1.Z - cP2.Z) * (cP1.Y - cP3.Y)
        dYVec = (cP1.Z - cP2.Z) * (cP1.X - cP3.X) - (cP1.X - cP2.X) * (cP1.Z - cP3.Z)

        dZVec = (cP1.X - cP2.X) * (cP1.Y - cP3.Y) - (cP1.Y - cP2.Y) * (cP1.X - cP3.X)

        Dim cIZVecNormal As IZMathVector
        cIZVecNormal = New ZMathVector()
        cIZVecNormal.X = dXVec
        cIZVecNormal.Y = dYVec
        cIZVecNormal.Z = dZVec
        cIZVecNormal.NormalizeSelf()
        Return cIZVecNormal
    End Function
    ''' <summary>
    ''' Converts both elements to page shapes on m_objPage and asks the trim/extend tool to extend
    ''' them against each other; both need m_objPage and the application of the first steel.
    ''' </summary>
    Private Sub SetExtension(cIZSteel1 As IZElement, cIZSteel2 As IZElement)
        Dim ICTShape1 As Object = Utils.XformIZElementToTShape(m_objPage, cIZSteel1)
        Dim ICTShape2 As Object = Utils.XformIZElementToTShape(m_objPage, cIZSteel2)
        Dim NewTrimExtend As New IPRONewTrimExtend

        NewTrimExtend.ICPage = m_objPage
        NewTrimExtend.IZBaseApp = cIZSteel1.Application

        NewTrimExtend.ExtendSteels(ICTShape1, ICTShape2, True)
    End Sub
    ''' <summary>
    ''' Sets the height of the first unsuppressed extrude feature whose height is positive, then
    ''' stops. If no child matches, the part keeps its length. Errors are rethrown.
    ''' </summary>
    Private Sub SetSizeboxLength(cIZElem As IZElement, dLength As Double)
        Try
            Dim cIZCollElems = cIZElem.GetChildren()
            For i As Integer = 0 To cIZCollElems.length - 1
                Dim _iZElem As IZElement = cIZCollElems(i)
                If Not _iZElem.GetStateStatus(eZElementState.Z_SUPPRESSED) Then
                    If _iZElem.Type = eZElementType.Z_ELEMENT_FEATURE_EXTRUDE Then
                        Dim cIZSizeBox As IZSizeBox = _iZElem
                        If (cIZSizeBox.Height > 0) Then
                            cIZSizeBox.Height = dLength
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Ritorna il punto offset tra il profilo principale e neimpostato come Start dell'elemento
    ''' </summary>
    ''' <returns>Restituisce un offset del punto di riferimento rispetto allo start point</returns>
    Private Function GetOffsetPoint(cIZSteelElm As IZSceneElement, iElmIndex As Integer) As IZMathVector

        ' Takes the steel's global origin minus the chosen curve's start point in global
        ' coordinates, then maps that vector through the inverse of the steel's parent transform.
        ' It reads m_cIZProfileElement and indexes the original, unreordered curve ids, which is
        ' the same curve that comes first after reordering.
        Dim cIZVecOffset As IZMathVector = New ZMathVector
        Dim cIZMatrix As IZMathMatrix
        cIZMatrix = cIZSteelElm.GetTransformToGlobal
        Dim cIZProfile As IZProfile = m_cIZProfileElement
        Dim colIds As Object = cIZProfile.GetCurveIds
        Dim cIZPoint1, cIZPoint2, cIZVecTgt As Object
        cIZProfile.EvaluateCurve(colIds(iElmIndex), 0, cIZPoint1, cIZVecTgt)
        cIZProfile.EvaluateCurve(colIds(iElmIndex), 1, cIZPoint2, cIZVecTgt)

        'Converto in Matrice per operare meglio, trasformo in coordinate globali e sottraggo al punto nella direzione del tubolare

        Dim cIZMtrx As ZMathMatrix = New ZMathMatrix
        Dim cIZSceneProfile As IZSceneElement = CType(m_cIZProfileElement, IZSceneElement)
        Dim cIZMtrxProf As IZMathMatrix = cIZSceneProfile.GetTransformToGlobal
        Dim cPtStartProfile As IZMathPoint = New ZMathPoint
        ' Only sketch X and Y are copied; Z stays at the new point's default before the profile
        ' transform.
        cPtStartProfile.X = cIZPoint1(0)
        cPtStartProfile.Y = cIZPoint1(1)
        cPtStartProfile.TransformBy(cIZMtrxProf)
        Dim iXPoint, iYPoint, iZPoint As Double
        ' Translation part of the steel's global transform, i.e. its origin in global coordinates.
        cIZMatrix.GetTranslation(iXPoint, iYPoint, iZPoint)

        cIZVecOffset.X = iXPoint - cPtStartProfile.X
        cIZVecOffset.Y = iYPoint - cPtStartProfile.Y
        cIZVecOffset.Z = iZPoint - cPtStartProfile.Z

        ' Inverse of the parent transform re-expresses the offset in the steel's own frame, the
        ' frame in which PlaceSteelsOnProfile rotates it again.
        cIZMatrix = cIZSteelElm.GetTransformToParent
        cIZMatrix.Invert()


        cIZVecOffset.TransformBy(cIZMatrix)
        Return cIZVecOffset

    End Function

#End Region
    ''' <summary>
    ''' Record of one placed piece: its curve's start and end in sketch X,Y and the scene element
    ''' placed for it.
    ''' </summary>
    Private Class ElemOnProfile
        Private m_cPtStart As IZMathPoint
        Private m_cPtEnd As IZMathPoint
        Private m_cIZSteel As IZElement
        Private m_bElaborated As Boolean
        ''' <summary>
        ''' oStart and oEnd are the coordinate arrays returned by EvaluateCurve; only indexes 0 and
        ''' 1 are read, so Z is left at the point's default.
        ''' </summary>
        Public Sub New(oStart As Object, oEnd As Object, cIZElm As IZElement)
            m_cPtStart = New ZMathPoint
            m_cPtStart.X = oStart(0)
            m_cPtStart.Y = oStart(1)
            m_cPtEnd = New ZMathPoint
            m_cPtEnd.X = oEnd(0)
            m_cPtEnd.Y = oEnd(1)
            m_cIZSteel = cIZElm
        End Sub
        Public ReadOnly Property ProfileElm As IZElement
            Get
                Return m_cIZSteel
            End Get
        End Property
        Public ReadOnly Property PtStart As IZMathPoint
            Get
                Return m_cPtStart
            End Get
        End Property
        Public ReadOnly Property PtEnd As IZMathPoint
            Get
                Return m_cPtEnd
            End Get
        End Property
        ''' <summary>
        ''' Set by SetSteelsExtension when the piece has been extended against a neighbour.
        ''' </summary>
        Public Property Elaborated As Boolean
            Get
                Return m_bElaborated
            End Get
            Set(value As Boolean)
                m_bElaborated = value
            End Set
        End Property
    End Class
End Class
