' Places one copy of an input steel profile on each edge of a sweepable wire, then joins the
' neighbouring copies. PlaceSteelsOnWire is the entry point. It stores the wire and the active
' page in fields that the helpers read, so it must run before them. For each edge except the one
' at iWireIndex, it links a copy of the input part, unlinks it, sets its extrude height to the
' edge length and places it with a matrix built from the edge end point and direction. That matrix
' is turned about the local axis by an angle that verifyRotation picks from candidate angles,
' judged against the previously placed piece. The input part fills the slot of the edge at
' iWireIndex, and SetSteelsExtension then extends each consecutive pair of pieces, plus the
' last/first pair when the wire is closed.
Imports interop
Imports interop.ICApiIronCAD
Imports ICAOCommon

''' <summary>
''' Keeps state only in the two fields below, and every PlaceSteelsOnWire call overwrites both. The
''' same instance can therefore be reused for another wire, provided the calls are not interleaved.
''' </summary>
Public Class GARSAVIKPlaceAlongWire

    ''' <summary>
    ''' Late-bound page object taken from the steel's application at the start of PlaceSteelsOnWire.
    ''' SetExtension uses it both to convert elements into shapes and as the page for the extend
    ''' command.
    ''' </summary>
    Private m_objPage As Object
    ''' <summary>
    ''' The wire whose edges drive the placement. Its Application object serves as the math utility,
    ''' and its transforms are read by verifyRotation, IsWireClosed and the other helpers, which
    ''' fail with a null reference if it has not been set.
    ''' </summary>
    Private m_cIZWireElement As IZElement
    '-------------------------------------------------------------------------------
    'PlaceSteelOnWire
    'This is the main function
    'Place all incoming Profiles on wire
    'The operation is started on first profile along sweep direction
    '-------------------------------------------------------------------------------
    Public Sub PlaceSteelsOnWire(ByVal cSteel As IPROSteels, ByVal cIZWireElm As IZElement, _
                                 ByVal iWireIndex As Integer)

        ' The field is assigned first because GetDeltaXRotation and verifyRotation read it during
        ' this call.
        m_cIZWireElement = cIZWireElm

        ' Resolved through late binding, so a missing member surfaces only at run time as an
        ' exception, which the Try below rethrows.
        m_objPage = cSteel.ShapePart.application.activepage
        ' The Catch only rethrows, so any failure reaches the caller. Copies already created and
        ' updated before the failure stay in the scene.
        Try
            ' Implicit COM interface cast. It throws if the element passed in is not a wire.
            Dim cIZWire As IZWire = m_cIZWireElement

            ' A wire that cannot serve as a sweep path ends the call quietly: nothing is copied,
            ' extended or reported.
            If cIZWire.ValidForSweepPath = False Then Exit Sub

            Dim dRotation As Double = GetDeltaXRotation(cSteel.IZElementPart, cIZWireElm, iWireIndex)

            ' The wire's Application object is used through its math-utility interface to build
            ' the points, vectors and matrices below.
            Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZWireElement.Application
            Dim dAngleRotation As Double

            Dim cBody As IZBody = cIZWire.GetBody(True)
            Dim edges As IZArray = cBody.GetEdges
            ' Starts at -1 and is filled ByRef by Count. An edgeless body gives 0, so the array is
            ' empty and the loop body never runs.
            Dim SteelDim As Integer = -1
            edges.Count(SteelDim)
            ' One slot per edge, indexed by edge position. SetSteelsExtension depends on this
            ' order to pair neighbouring pieces.
            Dim cIZSteels(SteelDim - 1) As IZElement


            Dim cIZSweepElm As IZElement
            Dim cIZSweepCopyElm As IZSceneElement

            cIZSweepElm = cSteel.IZElementPart
            ' Every copy is linked from this element, which is always the input part, never from
            ' an earlier copy.
            Dim cIZSceneElGPart As IZSceneElement = cIZSweepElm
            ' Tracks the most recently placed piece. Its transform supplies the reference axis and
            ' points for the next edge's angle, and it starts as the input part for edges placed
            ' before iWireIndex.
            Dim cIZSceneSweepParent As IZSceneElement = cIZSweepElm


            ' Edges are visited in the body's order, and each index is both the edge used here and
            ' the slot filled in cIZSteels.
            For ix As Integer = 0 To SteelDim - 1
                Dim curve As IZEdgeCurve = Nothing

                edges.Get(ix, curve)

                ' Reset on every pass, so edge 0 (which has no previous edge) and any edge where
                ' no candidate angle passes are placed with zero rotation.
                dAngleRotation = 0

                ' The edge at iWireIndex gets no copy; the Else branch puts the input part itself
                ' in that slot.
                If ix <> iWireIndex Then

                    Dim dStart As Double = 0
                    Dim dEnd As Double = 0
                    Dim dLen As Double = 0

                    curve.GetParameterRange(dStart, dEnd)
                    ' The length over the full parameter range becomes the extrude height of this
                    ' edge's copy.
                    curve.GetLength(dStart, dEnd, dLen)

                    Dim cIZMPp1 As IZMathPoint = Nothing
                    Dim cIZMPp2 As IZMathPoint = Nothing
                    Dim cIZMVn1 As IZMathVector = Nothing
                    Dim cIZMVTy1 As IZMathVector = Nothing

                    ' Both Evaluate calls write into the same vector variables, so after the
                    ' second call cIZMVn1 holds the first vector output at the end parameter. That
                    ' end-point vector is what the placement below aligns to.
                    curve.Evaluate(dStart, cIZMPp1, cIZMVn1, cIZMVTy1)
                    curve.Evaluate(dEnd, cIZMPp2, cIZMVn1, cIZMVTy1)


                    Dim cIZSceneWirePart As IZSceneElement = m_cIZWireElement
                    ' The wire's own transform. Geometry read from the edge is local to the wire,
                    ' and combining with this matrix brings results into the wire's parent space.
                    Dim cIZMatrix1 As IZMathMatrix = cIZSceneWirePart.GetTransformToParent
                    Dim aData(2) As Double
                    ' The point is created while aData is still all zeros, and the same array is
                    ' then changed to give the vector (0, 0, -1).
                    Dim cIZMPVec As IZMathPoint = cIZMath.CreateMathPoint(aData)
                    aData(2) = -1
                    Dim cIZVLYV As IZMathVector = cIZMath.CreateMathVector(aData)
                    ' Matrix B maps the local origin onto the edge's end point and the local (0,
                    ' 0, -1) axis onto the end-point vector. The piece's extrude axis thus follows
                    ' the edge.
                    Dim cIZMatrB As IZMathMatrix = cIZMath.CreateMathMatrixTransformPointVectorTo _
                                                            (cIZMPVec, cIZVLYV, cIZMPp2, cIZMVn1)


                    ' Matrix B is copied so it stays unchanged. It is still needed for the rotated
                    ' placement and is passed to verifyRotation.
                    Dim cIZMatrA As IZMathMatrix = cIZMatrB.Copy
                    cIZMatrA.MultiplyBy(cIZMatrix1)



                    'Angle calculation
                    If ix > 0 Then

                        ' Runs only when a previous edge exists; it derives how far the new piece
                        ' must turn about its axis to match the previous piece's orientation.
                        Dim cEdgeCurve0 As IZEdgeCurve = Nothing
                        Dim cIZMPp1Pr As IZMathPoint = Nothing
                        Dim cIZMVn1Pr As IZMathVector = Nothing

                        Dim dLenPr As Double

                        ' The previous edge in body order. When that edge is the one at
                        ' iWireIndex, the matching previous piece is the input part.
                        edges.Get(ix - 1, cEdgeCurve0)


                        ' dStart and dEnd are reused, so from here on they describe the previous
                        ' edge. dLenPr becomes the far Z coordinate of the second reference point.
                        cEdgeCurve0.GetParameterRange(dStart, dEnd)
                        cEdgeCurve0.GetLength(dStart, dEnd, dLenPr)
                        cEdgeCurve0.Evaluate(dEnd, cIZMPp1Pr, cIZMVn1Pr, cIZMVTy1)


                        ' The cross product of the two edge directions is perpendicular to both,
                        ' giving the normal of the plane that holds the corner. Parallel edges
                        ' give a zero vector.
                        Dim cIZVLXM2 As IZMathVector = cIZMVn1.Cross(cIZMVn1Pr)
                        cIZVLXM2.NormalizeSelf()

                        ' Moved into the wire's parent space so it can be compared with axes of
                        ' pieces placed there.
                        cIZVLXM2.TransformBy(cIZMatrix1)

                        ' The previous piece's local Y axis, expressed in its parent space through
                        ' its transform to parent.
                        Dim cIZVLX As ICApiIronCAD.ZMathVector
                        cIZVLX = New ICApiIronCAD.ZMathVector
                        cIZVLX.X = 0
                        cIZVLX.Y = 1
                        cIZVLX.Z = 0

                        Dim cIZMtrxSp As IZMathMatrix
                        cIZMtrxSp = cIZSceneSweepParent.GetTransformToParent
                        cIZVLX.TransformBy(cIZMtrxSp)



                        ' Two points on a line parallel to the previous piece's local Z axis, one
                        ' at Z 0 and one at Z equal to the previous edge's length, both moved into
                        ' parent space. verifyRotation uses them to define a plane.
                        Dim cIZMP As ICApiIronCAD.ZMathPoint
                        cIZMP = New ICApiIronCAD.ZMathPoint
                        cIZMP.X = 0.1
                        cIZMP.Y = 0.05
                        cIZMP.Z = 0


                        cIZMP.TransformBy(cIZMtrxSp)

                        Dim cIZMPz2 As ICApiIronCAD.ZMathPoint
                        cIZMPz2 = New ICApiIronCAD.ZMathPoint
                        cIZMPz2.X = 0.1
                        cIZMPz2.Y = 0.05
                        cIZMPz2.Z = dLenPr
                        cIZMPz2.TransformBy(cIZMtrxSp)


                        ' The local Y axis of the new piece as it would sit without any rotation,
                        ' found through matrix A.
                        Dim cIZVLY As ICApiIronCAD.ZMathVector
                        cIZVLY = New ICApiIronCAD.ZMathVector
                        cIZVLY.X = 0
                        cIZVLY.Y = 1
                        cIZVLY.Z = 0

                        cIZVLY.TransformBy(cIZMatrA)

                        Dim dAngRad As Double
                        Dim dAngDeg As Double
                        Dim dAngRadV As Double
                        Dim dAngDegV As Double

                        Dim dCos As Double

                        ' Dot product of unit vectors, so it is the cosine of the angle between
                        ' the corner normal and the previous piece's Y axis.
                        dCos = cIZVLXM2.Dot(cIZVLX)

                        ' Rounding can push the dot product slightly outside [-1, 1], and
                        ' Math.Acos returns NaN there. Clamping keeps the angle valid.
                        If dCos > 1 Then
                            dCos = 1
                        End If
                        If dCos < -1 Then
                            dCos = -1
                        End If

                        dAngRad = Math.Acos(dCos)
                        dAngDeg = dAngRad * 180 / Math.PI

                        ' The same measurement for the new, unrotated piece's Y axis, clamped for
                        ' the same reason.
                        dCos = cIZVLXM2.Dot(cIZVLY)

                        If dCos > 1 Then
                            dCos = 1
                        End If
                        If dCos < -1 Then
                            dCos = -1
                        End If

                        dAngRadV = Math.Acos(dCos)
                        dAngDegV = dAngRadV * 180 / Math.PI

                        ' Candidate turn is the difference of the two angles. Example: normal 30°
                        ' from the previous Y and 75° from the new Y gives 75 - 30 = 45°.
                        dAngleRotation = dAngDegV - dAngDeg


                        ' Returns the first sign or quarter-turn variant of the candidate that
                        ' passes the plane test, or 999 when none passes.
                        dAngleRotation = verifyRotation(cIZMP, cIZMPz2, cIZVLXM2, cIZMatrB, cIZMatrix1, dAngleRotation)

                        ' 999 cannot be a real candidate: both angles lie in 0–180, so every
                        ' variant stays within ±540. On failure the sum is tried (105° in the
                        ' example), and then 0.
                        If dAngleRotation = 999 Then
                            dAngleRotation = verifyRotation(cIZMP, cIZMPz2, cIZVLXM2, cIZMatrB, cIZMatrix1, dAngDegV + dAngDeg)
                            If dAngleRotation = 999 Then
                                dAngleRotation = 0
                            End If
                        End If

                    End If


                    Dim cIZMtrxR As IZMathMatrix
                    ' Rotation about the same local (0, 0, -1) axis that B aligns with the edge,
                    ' with the angle converted from degrees to radians. Combining it with B turns
                    ' the profile about its own extrude axis before it is placed.
                    cIZMtrxR = cIZMath.CreateRotationMathMatrixAboutAxis(dAngleRotation * Math.PI / 180, cIZMPVec, cIZVLYV)
                    cIZMtrxR.MultiplyBy(cIZMatrB)


                    Dim cIZMatrRes As IZMathMatrix

                    ' Final placement: the rotated local frame combined with the wire's transform,
                    ' matching the matrix that verifyRotation tested.
                    cIZMatrRes = cIZMtrxR.Copy
                    cIZMatrRes.MultiplyBy(cIZMatrix1)

                    Dim cIZLinkCopy As Object
                    Dim cIZLinkOPart As ICApiIronCAD.IZPart
                    Dim cIZMatrix As ICApiIronCAD.ZMathMatrix
                    ' Only passed to CreateLinks; the real placement is applied later with
                    ' SetTransformToParent.
                    cIZMatrix = New ICApiIronCAD.ZMathMatrix

                    ' Asks for one linked copy of the input part. The call returns an array, whose
                    ' first element is the new copy.
                    cIZLinkCopy = cIZSceneElGPart.CreateLinks(1, cIZMatrix)

                    cIZSweepCopyElm = cIZLinkCopy(0)
                    ' Detaches the copy from the input part before it is resized and moved, so its
                    ' own size box can be changed.
                    cIZSweepCopyElm.Unlink()

                    ' Sets the copy's extrude height to this edge's length.
                    SetSizeboxLength(cIZSweepCopyElm, dLen)

                    ' SetTransformToParent takes the concrete matrix class, hence the explicit
                    ' CType from the interface.
                    cIZSweepCopyElm.SetTransformToParent(CType(cIZMatrRes, ICApiIronCAD.ZMathMatrix))
                    cIZLinkOPart = cIZSweepCopyElm
                    ' Regenerates the part after its size and transform have changed.
                    cIZLinkOPart.Update()

                    cIZSteels(ix) = cIZSweepCopyElm

                    ' The new copy becomes the reference frame for the next edge's angle
                    ' calculation.
                    cIZSceneSweepParent = cIZSweepCopyElm

                Else
                    ' The input part is used unchanged for its own edge and becomes the reference
                    ' for the following edge.
                    cIZSceneSweepParent = cSteel.IZElementPart
                    cIZSteels(ix) = cSteel.IZElementPart
                End If

            Next
            ' Runs only after every slot is filled, because each extension needs both neighbouring
            ' pieces to exist.
            SetSteelsExtension(cIZSteels)

        Catch ex As Exception

            ' A bare Throw keeps the original exception and its stack trace.
            Throw

        End Try

    End Sub


    '-------------------------------------------------------------------------------
    'Verify which Rotation value gives projected point on plane
    '-------------------------------------------------------------------------------
    Private Function verifyRotation(ByVal cIZVecPrevPoint1OnY As IZMathPoint, _
                                        ByVal cIZVecPrevPoint2OnY As IZMathPoint, _
                                        ByVal cIZNormDir As IZMathVector, _
                                        ByVal cIZMtrxVec As IZMathMatrix, _
                                        ByVal cIZMtrxWire As IZMathMatrix, _
                                        ByVal dAngRotation As Double) As Double

        ' Reads the field, so PlaceSteelsOnWire must already have set the wire.
        Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZWireElement.Application
        Dim cIZMP As ICApiIronCAD.ZMathPoint
        ' A point with no coordinates set, used as the origin of the rotation axis, as the
        ' zero-filled point is in PlaceSteelsOnWire.
        cIZMP = New ICApiIronCAD.ZMathPoint


        Dim cIZVLZ As ICApiIronCAD.ZMathVector
        cIZVLZ = New ICApiIronCAD.ZMathVector
        ' The axis is (0, 0, -1) in the piece's local frame, the same axis used for the final
        ' rotation.
        cIZVLZ.Z = -1
        Dim dAngRotCurr As Double
        ' Sentinel returned when no candidate passes; PlaceSteelsOnWire checks for exactly this
        ' value.
        dAngRotCurr = 999

        Dim cIZMPz2 As ICApiIronCAD.ZMathPoint
        cIZMPz2 = New ICApiIronCAD.ZMathPoint
        ' Test point in the candidate piece's local frame. Its transformed position becomes the
        ' third point of the plane.
        cIZMPz2.X = 0.1
        cIZMPz2.Y = 0.05
        cIZMPz2.Z = 0.1


        Dim iCurr As Integer
        ' Ten candidates, tried in order, and the first to pass wins. For 45 the order is 45, -45,
        ' 225, -135, 135, -225, 135, -45, 45, -135, so earlier entries take priority over repeats.
        For iCurr = 0 To 9

            Dim dAngApp As Double = 0

            Select Case iCurr
                Case 0
                    dAngApp = dAngRotation
                Case 1
                    dAngApp = -dAngRotation
                Case 2
                    dAngApp = dAngRotation + 180
                Case 3
                    dAngApp = dAngRotation - 180
                Case 4
                    dAngApp = -dAngRotation + 180
                Case 5
                    dAngApp = -dAngRotation - 180
                Case 6
                    dAngApp = dAngRotation + 90
                Case 7
                    dAngApp = dAngRotation - 90
                Case 8
                    dAngApp = -dAngRotation + 90
                Case 9
                    dAngApp = -dAngRotation - 90
            End Select

            Try
                Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
                Dim cIZMtrxXY1 As IZMathMatrix

                ' Built the same way as the final placement: rotation about the local axis,
                ' combined with the placement matrix, then with the wire's transform.
                cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis(dAngApp * Math.PI / 180, cIZMP, cIZVLZ)
                cIZMPz1.MultiplyBy(cIZMtrxVec)


                cIZMtrxXY1 = cIZMPz1.Copy
                cIZMtrxXY1.MultiplyBy(cIZMtrxWire)

                Dim ptXY3 As IZMathPoint
                ' Copying keeps the template point unchanged for the next candidate.
                ptXY3 = cIZMPz2.Copy
                ptXY3.TransformBy(cIZMtrxXY1)
                ' Debug.Print is compiled only into debug builds. Coordinates are printed
                ' multiplied by 1000.
                System.Diagnostics.Debug.Print("Pto3   :" & CStr(ptXY3.X * 1000) & _
                                                         "    " & CStr(ptXY3.Y * 1000) & _
                                                         "    " & CStr(ptXY3.Z * 1000))

                'The two points must lie ON the edge and the third one NOT on the edge
                Dim cIZNormPlane As IZMathVector
                ' The plane through the two reference points on the previous piece and the
                ' candidate's transformed test point.
                cIZNormPlane = GetPlaneNormal(cIZVecPrevPoint1OnY, cIZVecPrevPoint2OnY, ptXY3)

                ' The candidate is accepted when Utils reports a nonzero colinear status between
                ' this plane's normal and the corner normal. A candidate that throws falls into
                ' the empty Catch and the next one is tried.
                If Utils.GetColinearStatus(cIZNormPlane, cIZNormDir) <> 0 Then
                    dAngRotCurr = dAngApp
                    Exit For
                End If

            Catch ex As Exception

            End Try
        Next

        ' Either the first accepted angle, in degrees, or 999.
        Return dAngRotCurr

    End Function


    Private Function GetPlaneNormal(ByVal cP1 As ICApiIronCAD.IZMathPoint, _
                                ByVal cP2 As ICApiIronCAD.IZMathPoint, _
                                ByVal cP3 As ICApiIronCAD.IZMathPoint) As IZMathVector

        ' The three terms are the cross product of (P1 - P2) and (P1 - P3). Example: P1 (0,0,0),
        ' P2 (1,0,0), P3 (0,1,0) give (0, 0, 1). Three points on one line give a zero vector.
        Dim dTerm1 As Double
        Dim dTerm2 As Double
        Dim dTerm3 As Double

        dTerm1 = ((cP1.Y - cP2.Y) * (cP1.Z - cP3.Z)) - ((cP1.Z - cP2.Z) * (cP1.Y - cP3.Y))
        dTerm2 = ((cP1.Z - cP2.Z) * (cP1.X - cP3.X)) - ((cP1.X - cP2.X) * (cP1.Z - cP3.Z))
        dTerm3 = ((cP1.X - cP2.X) * (cP1.Y - cP3.Y)) - ((cP1.Y - cP2.Y) * (cP1.X - cP3.X))

        ' The result is built on the function's own name and normalized in place before being
        ' returned.
        GetPlaneNormal = New ICApiIronCAD.ZMathVector
        GetPlaneNormal.X = dTerm1
        GetPlaneNormal.Y = dTerm2
        GetPlaneNormal.Z = dTerm3
        GetPlaneNormal.NormalizeSelf()

    End Function


    '-------------------------------------------------------------------------------
    'Verify which Rotation value gives projected point less distant from previous point
    '-------------------------------------------------------------------------------
    Private Function verifyRotationDist(ByVal cIZVecPrevPointOnY As IZMathPoint, _
                                        ByVal cIZMtrxVec As IZMathMatrix, _
                                        ByVal cIZMtrxWire As IZMathMatrix, _
                                        ByVal dAngRotation As Double) As Double

        ' Reads the field, so the wire must already be set.
        Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZWireElement.Application
        Dim cIZMP As ICApiIronCAD.ZMathPoint
        cIZMP = New ICApiIronCAD.ZMathPoint

        Dim cIZVLZ As ICApiIronCAD.ZMathVector
        cIZVLZ = New ICApiIronCAD.ZMathVector
        ' Rotation axis (0, 0, -1) about a fresh point, as in verifyRotation.
        cIZVLZ.Z = -1
        Dim dAngRotCurr As Double
        Dim dDist As Double
        ' 999999 acts as infinity, so the first candidate that computes a distance below it is
        ' taken.
        dDist = 999999
        Dim dDistCurr As Double = dDist

        ' If every candidate throws, the input angle is returned unchanged.
        dAngRotCurr = dAngRotation
        Dim cIZMPz2 As ICApiIronCAD.ZMathPoint
        cIZMPz2 = New ICApiIronCAD.ZMathPoint
        cIZMPz2.X = 0
        ' Test point 0.03 along local Y. Its transformed position is compared with the previous
        ' point.
        cIZMPz2.Y = 30 / 1000
        cIZMPz2.Z = 0


        '1) dAngRotation
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            ' Each block builds the same rotated placement as verifyRotation for one candidate
            ' angle and measures how far the test point lands from cIZVecPrevPointOnY.
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis(dAngRotation * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            ' Distance scaled by 1000 and used only for comparison between candidates.
            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                            ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            ' Strict less-than, so on a tie the earlier candidate is kept.
            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = dAngRotation
            End If
        Catch ex As Exception

        End Try

        '2) -dAngRotation
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            ' Second candidate: the negated angle.
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis(-dAngRotation * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                            ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = -dAngRotation
            End If

        Catch ex As Exception

        End Try

        '3) dAngRotation + 180
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            ' Third candidate: a half turn added.
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis((dAngRotation + 180) * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                            ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = dAngRotation + 180
            End If

        Catch ex As Exception

        End Try

        '4) -dAngRotation + 180
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            ' Fourth candidate: negated angle plus a half turn. The fifth block computes the same
            ' number, so with the strict comparison it never replaces this one.
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis((-dAngRotation + 180) * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                            ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = -dAngRotation + 180
            End If

        Catch ex As Exception

        End Try

        '5) 180 - dAngRotation
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis((180 - dAngRotation) * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                           ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = 180 - dAngRotation
            End If

        Catch ex As Exception

        End Try

        '6) 180 + dAngRotation
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            ' Sixth candidate equals the third numerically, so it can only tie and never wins.
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis((180 + dAngRotation) * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                            ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = 180 + dAngRotation
            End If

        Catch ex As Exception

        End Try

        '7) -180 - dAngRotation
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            ' Seventh candidate: negated angle minus a half turn.
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis((-180 - dAngRotation) * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                            ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = -180 - dAngRotation
            End If

        Catch ex As Exception

        End Try

        '8) -180 + dAngRotation
        Try
            Dim cIZMPz1 As ICApiIronCAD.IZMathMatrix
            ' Eighth candidate: the angle minus a half turn.
            cIZMPz1 = cIZMath.CreateRotationMathMatrixAboutAxis((-180 + dAngRotation) * Math.PI / 180, cIZMP, cIZVLZ)
            cIZMPz1.MultiplyBy(cIZMtrxVec)


            Dim cIZMtrxXY1 As IZMathMatrix
            cIZMtrxXY1 = cIZMPz1.Copy
            cIZMtrxXY1.MultiplyBy(cIZMtrxWire)


            Dim ptXY3 As IZMathPoint
            ptXY3 = cIZMPz2.Copy
            ptXY3.TransformBy(cIZMtrxXY1)
            System.Diagnostics.Debug.Print("POSY  Current:" + CStr(ptXY3.X * 1000) + "   " + CStr(ptXY3.Y * 1000) & "    " & CStr(ptXY3.Z * 1000))


            dDistCurr = Utils.CalcPointDistance(cIZVecPrevPointOnY.X, cIZVecPrevPointOnY.Y, cIZVecPrevPointOnY.Z, _
                                                                            ptXY3.X, ptXY3.Y, ptXY3.Z) * 1000

            If dDistCurr < dDist Then
                dDist = dDistCurr
                dAngRotCurr = -180 + dAngRotation
            End If

        Catch ex As Exception

        End Try


        ' The angle with the nearest test point, or the input angle if nothing was measured.
        verifyRotationDist = dAngRotCurr

    End Function


    '-------------------------------------------------------------------------------
    'Calculate the rotation of the input profile ONLY ON Global X direction
    '-------------------------------------------------------------------------------
    Private Function GetDeltaXRotation(ByVal cIZSteelElm As IZElement, ByVal cIZWireElm As IZElement, _
                                        ByVal iWireIndex As Integer) As Double


        ' Measures the angle between the wire edge's frame X axis and the steel's X axis, both in
        ' parent space.
        Dim cIZWire As IZWire = cIZWireElm

        Dim cBody As IZBody = cIZWire.GetBody(True)
        Dim edges As IZArray = cBody.GetEdges

        Dim curve As IZEdgeCurve = Nothing


        ' Only the edge at iWireIndex is read; it is evaluated at its start parameter, unlike
        ' PlaceSteelsOnWire, which uses the end.
        edges.Get(iWireIndex, curve)
        Dim dStart As Double = 0
        Dim dEnd As Double = 0

        curve.GetParameterRange(dStart, dEnd)

        Dim cIZMPp1 As IZMathPoint = Nothing
        Dim cIZMPp2 As IZMathPoint = Nothing
        Dim cIZMVn1 As IZMathVector = Nothing
        Dim cIZMVy1 As IZMathVector = Nothing


        curve.Evaluate(dStart, cIZMPp1, cIZMVn1, cIZMVy1)

        Dim cIZMatrB As ICApiIronCAD.ZMathMatrix
        ' Replaced below by the matrix the math utility returns.
        cIZMatrB = New ICApiIronCAD.ZMathMatrix

        Dim cIZSceneWirePart As IZSceneElement = cIZWireElm
        Dim cIZMatrix1 As IZMathMatrix = cIZSceneWirePart.GetTransformToParent
        ' Sets the shared field to the same wire that PlaceSteelsOnWire stored.
        m_cIZWireElement = cIZWireElm
        Dim aData(2) As Double
        Dim cIZMath As ICApiIronCAD.IZMathUtility = cIZWireElm.Application

        Dim cIZMPVec As IZMathPoint = cIZMath.CreateMathPoint(aData)
        ' Here the local axis is (0, 0, +1), whereas PlaceSteelsOnWire uses (0, 0, -1).
        aData(2) = 1
        Dim cIZVLYV As IZMathVector = cIZMath.CreateMathVector(aData)
        ' Maps the origin onto the edge's start point and local +Z onto the start vector, then
        ' combines the result with the wire transform.
        cIZMatrB = cIZMath.CreateMathMatrixTransformPointVectorTo _
                                                (cIZMPVec, cIZVLYV, cIZMPp1, cIZMVn1)
        cIZMatrB.MultiplyBy(cIZMatrix1)


        Dim cIZVLX As ICApiIronCAD.ZMathVector
        cIZVLX = New ICApiIronCAD.ZMathVector
        cIZVLX.X = 1
        cIZVLX.Y = 0
        cIZVLX.Z = 0

        ' The local X axis as placed on the wire edge.
        cIZVLX.TransformBy(cIZMatrB)

        'Global X Direction  : 1 0 0
        Dim cIZVLXC As ICApiIronCAD.ZMathVector
        ' The steel's local X axis, brought into its parent space by its transform to parent.
        cIZVLXC = New ICApiIronCAD.ZMathVector
        cIZVLXC.X = 1
        cIZVLXC.Y = 0
        cIZVLXC.Z = 0

        Dim cIZSceneSteelPart As IZSceneElement = cIZSteelElm
        Dim cIZMatrixSteelGlZr As IZMathMatrix
        cIZMatrixSteelGlZr = cIZSceneSteelPart.GetTransformToParent
        cIZVLXC.TransformBy(cIZMatrixSteelGlZr)

        'Calculate Angle between 2 directions
        Dim cVecI As ICVector4d = New ICVector4d
        ' Angle between the two X directions, in whatever unit AngleBetween returns.
        Dim cVeci1 As ICVector4d = New ICVector4d
        cVecI.SetPosition(cIZVLX.X, cIZVLX.Y, cIZVLX.Z)
        cVeci1.SetPosition(cIZVLXC.X, cIZVLXC.Y, cIZVLXC.Z)

        Dim dAng As Double

        dAng = cVecI.AngleBetween(cVeci1)

        GetDeltaXRotation = dAng

    End Function


    '-------------------------------------------------------------------------------
    'Calculate the smallest angle beetween profile direction and sweep direction
    'at current LOCAL X axis - CURRENT THICKNESS DIRECTION
    '-------------------------------------------------------------------------------
    Private Function CalcSteelAngleRespectSweep(ByVal cIZSteelElm As IZElement, _
                                            ByVal cIZSweepElm As IZElement, _
                                                ByVal cIZSweepBody As IZBody, _
                                               ByVal cEdgeCurve As IZEdgeCurve, _
                                                ByRef iDirStatus As ICVector4d.ICColinearStatus) As Double
        ' Reads the field, so the wire must already be set.
        Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZWireElement.Application
        Dim aData(2) As Double
        ' aData is (0, -1, 0). It supplies the local Y direction measured below, and also the
        ' starting value of the midpoint, whose coordinates are then overwritten.
        aData(1) = -1

        Dim cEdgeStartParam As Double = 0
        Dim cEdgeEndParam As Double = 0
        Dim cEdgeCurveLen As Double = 0

        cEdgeCurve.GetParameterRange(cEdgeStartParam, cEdgeEndParam)
        cEdgeCurve.GetLength(cEdgeStartParam, cEdgeEndParam, cEdgeCurveLen)


        Dim cIZMPp1 As IZMathPoint = Nothing
        Dim cIZMPp2 As IZMathPoint = Nothing
        Dim cIZMVn1 As IZMathVector = Nothing
        Dim cIZMVy1 As IZMathVector = Nothing


        cEdgeCurve.Evaluate(cEdgeStartParam, cIZMPp1, cIZMVn1, cIZMVy1)
        ' The end evaluation writes only into cIZMVy1, so cIZMVn1 keeps the start vector that
        ' matrix B uses.
        cEdgeCurve.Evaluate(cEdgeEndParam, cIZMPp2, cIZMVy1, cIZMVy1)


        Dim cIZSceneWirePart As IZSceneElement = m_cIZWireElement
        Dim cIZMatrix1 As IZMathMatrix = cIZSceneWirePart.GetTransformToParent


        Dim aDataVec(2) As Double
        Dim cIZMPVec As IZMathPoint = cIZMath.CreateMathPoint(aDataVec)
        aDataVec(2) = 1
        Dim cIZVLYV As IZMathVector = cIZMath.CreateMathVector(aDataVec)

        Dim cIZMatrB As IZMathMatrix = cIZMath.CreateMathMatrixTransformPointVectorTo _
                                                (cIZMPVec, cIZVLYV, cIZMPp1, cIZMVn1)

        Dim cIZMatrA As IZMathMatrix = cIZMatrB.Copy

        cIZMatrA.MultiplyBy(cIZMatrix1)

        Dim cIZVecLocY As IZMathVector
        cIZVecLocY = cIZMath.CreateMathVector(aData)
        Dim cPtMid As IZMathPoint
        cPtMid = cIZMath.CreateMathPoint(aData)

        ' Midpoint of the straight chord between the edge's start and end points, not a point on
        ' the curve.
        cPtMid.X = (cIZMPp1.X + cIZMPp2.X) / 2
        cPtMid.Y = (cIZMPp1.Y + cIZMPp2.Y) / 2
        cPtMid.Z = (cIZMPp1.Z + cIZMPp2.Z) / 2

        Dim cIZMtrxGr As IZMathMatrix

        cIZMtrxGr = cIZSceneWirePart.GetTransformToGlobal
        ' The midpoint is taken into global space through the wire, then back into the sweep
        ' part's space through the inverted sweep transform.
        cPtMid.TransformBy(cIZMtrxGr)

        Dim cIZSceneSweepPr As IZSceneElement = CType(cIZSweepElm, IZSceneElement)
        Dim cIZMtrxSp As IZMathMatrix
        cIZMtrxSp = cIZSceneSweepPr.GetTransformToParent
        cIZMtrxSp.Invert()
        cPtMid.TransformBy(cIZMtrxSp)


        Dim cSweepFacePoint As IZMathPoint = Nothing
        Dim cIZMVn As IZMathVector = Nothing
        Dim dParV As Double
        Dim eIZEntityType As eZEntityType
        Dim lface As Integer

        cSweepFacePoint = Nothing
        cIZMVn = Nothing
        ' Finds the sweep body entity nearest the midpoint. Only the face index lface is kept,
        ' because the point and normal are replaced on the next call.
        cIZSweepBody.FindClosestToPoint(cPtMid, dParV, cSweepFacePoint, eIZEntityType, lface, cIZMVn)


        Dim cIZBodyFace As IZBodyFace = CType(cIZSweepBody, IZBodyFace)
        ' Replaces the point and normal with those at the middle of that face.
        cIZBodyFace.GetFaceMidInfo(lface, cSweepFacePoint, cIZMVn)


        Dim cIZMtrxGl As IZMathMatrix = cIZSceneSweepPr.GetTransformToGlobal

        ' The face normal is moved into global space.
        cIZMVn.TransformBy(cIZMtrxGl)

        Dim cIZElementPrevStp As IZElement
        cIZElementPrevStp = cIZSteelElm.GetParent()
        Dim cIZSceneElementParent As IZSceneElement

        cIZSceneElementParent = cIZElementPrevStp
        Dim cIZMtrxParentGl As IZMathMatrix

        ' The steel's position transform is combined with its parent's global transform to take
        ' its local Y into global space, and then into the sweep's space by the inverted matrix.
        cIZMtrxParentGl = cIZSceneElementParent.GetTransformToGlobal


        Dim cIZSceneSteelElControl As IZSceneElement
        Dim cIZMtrxPosTransform As IZMathMatrix

        cIZSceneSteelElControl = CType(cIZSteelElm, IZSceneElement)
        cIZMtrxPosTransform = cIZSceneSteelElControl.GetPositionTransform

        cIZMtrxPosTransform.MultiplyBy(cIZMtrxParentGl)

        cIZVecLocY.TransformBy(cIZMtrxPosTransform)
        cIZVecLocY.TransformBy(cIZMtrxSp)


        Dim cVec0 As ICVector4d = New ICVector4d
        Dim cVec1 As ICVector4d = New ICVector4d

        cVec0.SetPosition(cIZVecLocY.X, cIZVecLocY.Y, cIZVecLocY.Z)
        cVec1.SetPosition(cIZMVn.X, cIZMVn.Y, cIZMVn.Z)
        Dim dAng As Double

        ' Angle between the face normal and the steel's local Y, in the unit AngleBetween returns.
        dAng = cVec1.AngleBetween(cVec0)

        Dim cVec2 As ICVector4d

        ' Projecting Y onto the normal leaves a unit vector along or against the normal. Its
        ' colinear status is returned through iDirStatus and tells on which side Y points.
        cVec2 = Me.ProjectVector(cVec0, cVec1)

        iDirStatus = cVec2.GetColinearStatus(cVec1)

        System.Diagnostics.Debug.Print(CType(cVec2.GetColinearStatus(cVec1), Integer))

        CalcSteelAngleRespectSweep = dAng


    End Function


    Private Function ProjectVector(ByVal cVec1 As ICVector4d, ByVal cVec2 As ICVector4d) As ICVector4d

        ' Scalar projection factor. Example: cVec1 (1, 1, 0) onto cVec2 (2, 0, 0) gives 2 / 4 =
        ' 0.5, scaled to (1, 0, 0), then normalized to (1, 0, 0). Perpendicular inputs give a zero
        ' vector; a zero cVec2 gives 0/0, which is NaN for Double.
        Dim cNum As Double = cVec1.Dot(cVec2) / cVec2.Dot(cVec2)
        Dim result As ICVector4d = New ICVector4d
        result.SetPosition(cVec2.X * cNum, cVec2.Y * cNum, cVec2.Z * cNum)
        result.Normalize()
        Return result

    End Function


    '-------------------------------------------------------------------------------
    'Calculate the  angle respect sweep
    'at current LOCAL X axis - NO DIRECTION - NEEDED FOR PLACE ALONG WIRE
    '-------------------------------------------------------------------------------
    Private Function CalcAngleRespectSweep(ByVal cIZSweepElm As IZElement, _
                                           ByVal cIZSweepBody As IZBody, _
                                           ByVal cEdgeCurve As IZEdgeCurve) As Double
        ' Same steps as CalcSteelAngleRespectSweep, but the Y axis comes from the edge placement
        ' matrix A rather than from a steel part, and no direction status is returned.
        Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZWireElement.Application
        Dim aData(2) As Double
        aData(1) = -1

        Dim cEdgeStartParam As Double = 0
        Dim cEdgeEndParam As Double = 0
        Dim cEdgeCurveLen As Double = 0

        cEdgeCurve.GetParameterRange(cEdgeStartParam, cEdgeEndParam)
        cEdgeCurve.GetLength(cEdgeStartParam, cEdgeEndParam, cEdgeCurveLen)


        Dim cIZMPp1 As IZMathPoint = Nothing
        Dim cIZMPp2 As IZMathPoint = Nothing
        Dim cIZMVn1 As IZMathVector = Nothing
        Dim cIZMVy1 As IZMathVector = Nothing


        cEdgeCurve.Evaluate(cEdgeStartParam, cIZMPp1, cIZMVn1, cIZMVy1)
        ' As before, only cIZMVy1 is overwritten here, so matrix B uses the start vector.
        cEdgeCurve.Evaluate(cEdgeEndParam, cIZMPp2, cIZMVy1, cIZMVy1)


        Dim cIZSceneWirePart As IZSceneElement = m_cIZWireElement
        Dim cIZMatrix1 As IZMathMatrix = cIZSceneWirePart.GetTransformToParent


        Dim aDataVec(2) As Double
        Dim cIZMPVec As IZMathPoint = cIZMath.CreateMathPoint(aDataVec)
        aDataVec(2) = 1
        Dim cIZVLYV As IZMathVector = cIZMath.CreateMathVector(aDataVec)

        Dim cIZMatrB As IZMathMatrix = cIZMath.CreateMathMatrixTransformPointVectorTo _
                                                (cIZMPVec, cIZVLYV, cIZMPp1, cIZMVn1)

        Dim cIZMatrA As IZMathMatrix = cIZMatrB.Copy

        cIZMatrA.MultiplyBy(cIZMatrix1)

        Dim cIZVecLocY As IZMathVector
        cIZVecLocY = cIZMath.CreateMathVector(aData)

        ' Local (0, -1, 0) placed on the edge start in the wire's parent space.
        cIZVecLocY.TransformBy(cIZMatrA)

        Dim cPtMid As IZMathPoint
        cPtMid = cIZMath.CreateMathPoint(aData)

        cPtMid.X = (cIZMPp1.X + cIZMPp2.X) / 2
        cPtMid.Y = (cIZMPp1.Y + cIZMPp2.Y) / 2
        cPtMid.Z = (cIZMPp1.Z + cIZMPp2.Z) / 2


        Dim cIZMtrxGr As IZMathMatrix

        cIZMtrxGr = cIZSceneWirePart.GetTransformToGlobal
        cPtMid.TransformBy(cIZMtrxGr)

        Dim cIZSceneSweepPr As IZSceneElement = CType(cIZSweepElm, IZSceneElement)
        Dim cIZMtrxSp As IZMathMatrix
        cIZMtrxSp = cIZSceneSweepPr.GetTransformToParent
        cIZMtrxSp.Invert()
        cPtMid.TransformBy(cIZMtrxSp)


        Dim cSweepFacePoint As IZMathPoint = Nothing
        Dim cIZMVn As IZMathVector = Nothing
        Dim dParV As Double
        Dim eIZEntityType As ICApiIronCAD.eZEntityType
        Dim lface As Integer

        cSweepFacePoint = Nothing
        cIZMVn = Nothing
        ' Only the face index is used; the next call supplies the mid-face point and normal.
        cIZSweepBody.FindClosestToPoint(cPtMid, dParV, cSweepFacePoint, eIZEntityType, lface, cIZMVn)

        Dim cIZBodyFace As IZBodyFace = CType(cIZSweepBody, IZBodyFace)
        cIZBodyFace.GetFaceMidInfo(lface, cSweepFacePoint, cIZMVn)

        ' Y is taken through the inverted sweep transform before the angle is measured against the
        ' face normal.
        cIZVecLocY.TransformBy(cIZMtrxSp)

        Dim cVec0 As ICVector4d = New ICVector4d
        Dim cVec1 As ICVector4d = New ICVector4d

        cVec0.SetPosition(cIZVecLocY.X, cIZVecLocY.Y, cIZVecLocY.Z)
        cVec1.SetPosition(cIZMVn.X, cIZMVn.Y, cIZMVn.Z)
        Dim dAng As Double

        dAng = cVec1.AngleBetween(cVec0)

        Dim cVec2 As ICVector4d

        cVec2 = Me.ProjectVector(cVec0, cVec1)


        System.Diagnostics.Debug.Print(CType(cVec2.GetColinearStatus(cVec1), Integer))

        ' Returns the angle only; the colinear status is just printed in debug builds.
        CalcAngleRespectSweep = dAng


    End Function


    '-------------------------------------------------------------------------------
    'Extends the steels
    'Extension solved in order calling SetExtension() for single couple of profiles
    '-------------------------------------------------------------------------------
    Private Sub SetSteelsExtension(ByVal CIZSteels() As IZElement)
        Dim indSt1 As Integer
        Dim indSt2 As Integer
        ' Pairs neighbours in slot order: (0,1), (1,2) and so on up to (n-2, n-1). A single-piece
        ' array forms no pairs here.
        For indSt1 = 0 To CIZSteels.Length - 2
            indSt2 = indSt1 + 1

            SetExtension(CIZSteels(indSt1), CIZSteels(indSt2))

        Next
        ' A closed wire adds the last/first pair. Example: four edges on a closed wire give four
        ' SetExtension calls, and a single piece on a closed wire is paired with itself.
        If IsWireClosed() Then
            SetExtension(CIZSteels(CIZSteels.Length - 1), CIZSteels(0))
        End If
    End Sub


    '-------------------------------------------------------------------------------
    'Extend two specific profiles with the extension code available in GARSAVIKGetIC.dll
    '-------------------------------------------------------------------------------
    Private Sub SetExtension(ByVal cIZSteel1 As IZElement, ByVal cIZSteel2 As IZElement)

        ' Both elements are converted into late-bound shape objects on the stored page, and
        ' instanceshape on each gives the objects the extend command works on.
        Dim preTshp1 As Object = Utils.XformIZElementToTShape(m_objPage, cIZSteel1)
        Dim preTshp2 As Object = Utils.XformIZElementToTShape(m_objPage, cIZSteel2)

        Dim t1 As Object
        t1 = preTshp1.instanceshape()
        Dim t2 As Object
        t2 = preTshp2.instanceshape()

        ' Every property is set before ExtendSteelsCMD runs, which acts on the two shapes on the
        ' given page.
        Dim cGARSAVIKExt As IPROExtend = New IPROExtend
        cGARSAVIKExt.IZBaseApp = cIZSteel1.Application
        cGARSAVIKExt.ICpage = m_objPage
        cGARSAVIKExt.Steel1 = t1
        cGARSAVIKExt.Steel2 = t2
        cGARSAVIKExt.ExtendSteelsCMD()


    End Sub


    '-------------------------------------------------------------------------------
    'Set new size exploiting sizebox
    '-------------------------------------------------------------------------------
    Private Sub SetSizeboxLength(ByVal cIZElem As IZElement, ByVal dLength As Double)


        ' Sets the height of the first unsuppressed extrude child with a height above zero, then
        ' stops. Other children keep their size. If no child matches, nothing changes.
        Try
            ' The children collection is late-bound, so its length and items are resolved at run
            ' time.
            Dim cIZChildren As Object = cIZElem.GetChildren()
            Dim indexK As Integer
            For indexK = 0 To (cIZChildren.length - 1)
                Dim pIZElemChild As IZElement = cIZChildren(indexK)
                If pIZElemChild.GetStateStatus(ICApiIronCAD.eZElementState.Z_SUPPRESSED) = False Then

                    If pIZElemChild.Type = ICApiIronCAD.eZElementType.Z_ELEMENT_FEATURE_EXTRUDE Then
                        Dim pIZSizeBox As IZSizeBox
                        ' Implicit cast of the extrude feature to its size-box interface; the
                        ' height is what the copy's length follows.
                        pIZSizeBox = pIZElemChild
                        If pIZSizeBox.Height > 0 Then
                            pIZSizeBox.Height = dLength
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Rethrows, so a failing resize stops PlaceSteelsOnWire for the current and all later
            ' edges.
            Throw
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    'Function to Convert from an IZMatrix to ICMatrix4d
    'IZMatrix is in meters but IC works in millimeters
    '-------------------------------------------------------------------------------
    Private Function ConvertIZMatrixToICMatrix4d(ByVal cIZMathMatrix As IZMathMatrix) As ICMatrix4d

        ' The flat Data array is read row by row into the 4×4 matrix: index = row × 4 + column.
        ConvertIZMatrixToICMatrix4d = New ICAOCommon.ICMatrix4d


        Dim cIZMatVal As Object
        cIZMatVal = cIZMathMatrix.Data

        ' The rotation part (rows 0–2) is copied as is.
        ConvertIZMatrixToICMatrix4d.Value(0, 0) = cIZMatVal(0)
        ConvertIZMatrixToICMatrix4d.Value(0, 1) = cIZMatVal(1)
        ConvertIZMatrixToICMatrix4d.Value(0, 2) = cIZMatVal(2)
        ConvertIZMatrixToICMatrix4d.Value(0, 3) = cIZMatVal(3)
        ConvertIZMatrixToICMatrix4d.Value(1, 0) = cIZMatVal(4)
        ConvertIZMatrixToICMatrix4d.Value(1, 1) = cIZMatVal(5)
        ConvertIZMatrixToICMatrix4d.Value(1, 2) = cIZMatVal(6)
        ConvertIZMatrixToICMatrix4d.Value(1, 3) = cIZMatVal(7)
        ConvertIZMatrixToICMatrix4d.Value(2, 0) = cIZMatVal(8)
        ConvertIZMatrixToICMatrix4d.Value(2, 1) = cIZMatVal(9)
        ConvertIZMatrixToICMatrix4d.Value(2, 2) = cIZMatVal(10)
        ConvertIZMatrixToICMatrix4d.Value(2, 3) = cIZMatVal(11)
        ' Only the translation row is scaled. Example: 0.25 becomes 250, while element 15 stays as
        ' it is.
        ConvertIZMatrixToICMatrix4d.Value(3, 0) = cIZMatVal(12) * 1000
        ConvertIZMatrixToICMatrix4d.Value(3, 1) = cIZMatVal(13) * 1000
        ConvertIZMatrixToICMatrix4d.Value(3, 2) = cIZMatVal(14) * 1000
        ConvertIZMatrixToICMatrix4d.Value(3, 3) = cIZMatVal(15)
    End Function


    '-------------------------------------------------------------------------------
    'CreateTempSweepPart
    'Create a temporary extrusion along the given direction for sweep direction
    'TO BE DELETED at the end of operations
    '-------------------------------------------------------------------------------
    Private Function CreateTempSweepPart() As IZElement

        ' Stays Nothing if any step throws, because the Catch is empty.
        CreateTempSweepPart = Nothing
        Dim cIZProfile As IZProfile
        Dim cIZSceneDoc As IZSceneDoc
        Dim cIZPoint1() As Double
        Dim cIZPoint2() As Double
        Dim cIZPoint3() As Double
        Dim cIZPoint4() As Double

        Try
            Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZWireElement.Application

            Dim cIZWire As IZWire = CType(m_cIZWireElement, IZWire)
            Dim objIds As Object
            objIds = cIZWire.GetCurveIds()

            Dim pntStart As Object = Nothing
            Dim pntEnd As Object = Nothing

            ' Only the first curve of the wire is read; its start point becomes the profile
            ' origin.
            cIZWire.GetLineData(objIds(0), pntStart, pntEnd)

            Dim cvDir As ICVector4d = New ICVector4d()
            ' Arguments interleave start and end per axis: X start, X end, then Y, then Z.
            cvDir.SetPositionFromPoints(pntStart(0), pntEnd(0), _
                                          pntStart(1), pntEnd(1), _
                                                pntStart(2), pntEnd(2))
            cvDir.Normalize()

            Dim cIZMatrix As ICApiIronCAD.ZMathMatrix
            cIZMatrix = New ICApiIronCAD.ZMathMatrix
            Dim cIZSceneFromWire As IZSceneElement = m_cIZWireElement
            Dim cIZMatrix1 As IZMathMatrix = cIZSceneFromWire.GetTransformToParent
            Dim aData(2) As Double
            Dim cIZMPVec As IZMathPoint = cIZMath.CreateMathPoint(aData)
            Dim cIZMPOr As IZMathPoint = cIZMath.CreateMathPoint(pntStart)

            Dim cIZVLXV As IZMathVector = cIZMath.CreateMathVector(aData)

            cIZVLXV.X = cvDir.X
            cIZVLXV.Y = cvDir.Y
            cIZVLXV.Z = cvDir.Z

            aData(2) = 1
            Dim cIZVLZV As IZMathVector = cIZMath.CreateMathVector(aData)

            ' Maps the origin onto the first curve's start and local +Z onto its direction, then
            ' combines the result with the wire transform.
            cIZMatrix = cIZMath.CreateMathMatrixTransformPointVectorTo _
                                                (cIZMPVec, cIZVLZV, cIZMPOr, cIZVLXV)
            cIZMatrix.MultiplyBy(cIZMatrix1)


            cIZSceneDoc = m_cIZWireElement.Application.ActiveDoc

            cIZProfile = cIZSceneDoc.CreateProfileEx(False)
            ReDim cIZPoint1(1)
            ReDim cIZPoint2(1)
            ReDim cIZPoint3(1)
            ReDim cIZPoint4(1)
            cIZPoint1(0) = -0.01
            cIZPoint1(1) = 0
            cIZPoint2(0) = 0.01
            cIZPoint2(1) = 0
            cIZPoint3(0) = 0.01
            cIZPoint3(1) = -0.01
            cIZPoint4(0) = -0.01
            cIZPoint4(1) = -0.01

            cIZProfile.CreateLine(cIZPoint1, cIZPoint2, 1)

            Dim cIZSceneGlobalSteel As IZSceneElement = CType(cIZProfile, IZSceneElement)
            ' The profile is placed at the wire start before the sweep is created.
            cIZSceneGlobalSteel.ApplyTransform(cIZMatrix)
            Dim cIZSteel As IZPart = cIZSceneDoc.CreatePart
            Dim cIZSteelP As IZPartFeatureMgr = CType(cIZSteel, IZPartFeatureMgr)

            Dim cIZSweepF As IZSweepFeature
            ' Sweeps the profile along the whole wire into a new part with a unite operation.
            cIZSweepF = cIZSteelP.CreateSweepFeature(ICApiIronCAD.eZOperationType.Z_UNITE, True, cIZProfile, _
                                                                m_cIZWireElement, ICApiIronCAD.eZFeatureProfileRelType.Z_FEATURE_PROFILE_ABSORB, _
                                                                              ICApiIronCAD.eZFeatureProfileRelType.Z_FEATURE_PROFILE_COPY)

            ' Allows the sweep to follow a path with sharp corners between its edges.
            cIZSweepF.AllowSweepAlongNonSmoothPath = True

            cIZSteel.Update()

            CreateTempSweepPart = cIZSteel


        Catch ex As Exception

        End Try

    End Function


    '-------------------------------------------------------------------------------
    'Get the Normal to the first face created by sweep direction
    '-------------------------------------------------------------------------------
    Private Function GetSweepNormalDirection(ByVal cIZSweepPart As IZElement) As IZMathVector

        ' Returns Nothing if the part has no usable first child or any step throws.
        GetSweepNormalDirection = Nothing

        Try
            Dim cIZChildStereoFace As IZElement
            cIZChildStereoFace = cIZSweepPart.GetFirstChild()
            Dim cIZMath As ICApiIronCAD.IZMathUtility = cIZSweepPart.Application
            Dim cIZSceneSweepStep = CType(cIZChildStereoFace, IZSceneElement)
            Dim cIZMtrxPosT As IZMathMatrix
            cIZMtrxPosT = cIZSceneSweepStep.GetPositionTransform


            Dim aData(2) As Double
            ' Unit Y (0, 1, 0) is taken through the first child's position transform, and the
            ' resulting direction is returned.
            aData(1) = 1

            Dim cIZMVtr As IZMathVector
            cIZMVtr = cIZMath.CreateMathVector(aData)
            cIZMVtr.TransformBy(cIZMtrxPosT)

            ' Prints the vector in debug builds only.
            Diagnostics.Debug.Print("VettoreNormaleSweep:" + CType(cIZMVtr.X, String) + _
                                                             "    " + CType(cIZMVtr.Y, String) + _
                                                             "    " + CType(cIZMVtr.Z, String))

            GetSweepNormalDirection = cIZMVtr

        Catch ex As Exception

        End Try

    End Function


    '-------------------------------------------------------------------------------
    'Detect if the wire is closed
    '-------------------------------------------------------------------------------
    Private Function IsWireClosed() As Boolean
        ' Any exception, such as a curve that cannot supply line data, leaves the result False.
        IsWireClosed = False
        Try

            'Start points of the curves
            Dim cIZWir As IZWire = CType(m_cIZWireElement, IZWire)

            ' Curve ids come back as a late-bound array, so the first and last ids are read by
            ' index.
            Dim objIds As Object
            objIds = cIZWir.GetCurveIds()
            Dim pntStart As Object = Nothing
            Dim pntEnd As Object = Nothing

            cIZWir.GetLineData(objIds(0), pntStart, pntEnd)

            'Get Last Curve
            Dim pntStart1 As Object = Nothing
            ' End point of the last curve, compared with the start point of the first curve.
            Dim pntEnd1 As Object = Nothing

            cIZWir.GetLineData(objIds(objIds.length - 1), pntStart1, pntEnd1)

            ' Exact Double equality on each coordinate; any difference, even from rounding, counts
            ' as an open wire.
            If pntStart(0) = pntEnd1(0) Then
                If pntStart(1) = pntEnd1(1) Then
                    If pntStart(2) = pntEnd1(2) Then
                        IsWireClosed = True
                    End If
                End If

            End If

        Catch ex As Exception

        End Try

    End Function

    '-------------------------------------------------------------------------------
    'To be exploited if needed
    'Set the transformation to identity to IZElement
    '-------------------------------------------------------------------------------
    Private Sub ResetInteractor(ByVal cIZSceneDoc As IZSceneDoc)

        ' Silently does nothing when the document, selection manager or interactor is missing, and
        ' swallows any exception.
        Try
            If cIZSceneDoc IsNot Nothing Then
                Dim cIZSelectionMgr As IZSelectionMgr = cIZSceneDoc.SelectionMgr
                If cIZSelectionMgr IsNot Nothing Then
                    Dim cIZInteractor As ICApiIronCAD.IZInteractor
                    cIZInteractor = cIZSelectionMgr.CreateInteractor
                    If cIZInteractor IsNot Nothing Then
                        ' The interactor is started and stopped at once, with no work done in
                        ' between.
                        cIZInteractor.Start()

                        cIZInteractor.Stop()

                        cIZInteractor = Nothing
                        cIZInteractor = Nothing

                    End If

                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends one line to a fixed text file, creating its folder and the file if they do not
    ''' exist.
    ''' </summary>
    Private Sub AddMessage(ByVal strMessage As String)

        Dim FILE_NAME As String = "TestWire.txt"
        Dim strDir As String = "C:\Temp\"
        ' Check if directory exists and if not create it 
        If My.Computer.FileSystem.DirectoryExists(strDir) = False Then
            My.Computer.FileSystem.CreateDirectory(strDir)
        End If

        Dim objWriter As System.IO.TextWriter
        ' Check if file exists and if not create it
        If System.IO.File.Exists(strDir & FILE_NAME) = False Then
            ' The creation stream is closed straight away so that AppendText can open the file.
            Dim fsFile As System.IO.FileStream = System.IO.File.Create(strDir & FILE_NAME)
            fsFile.Close()
        End If
        ' The writer is opened and closed on every call, so each message reaches the file before
        ' the method returns.
        objWriter = System.IO.File.AppendText(strDir & FILE_NAME)
        objWriter.WriteLine(strMessage)
        objWriter.Close()


    End Sub
End Class
