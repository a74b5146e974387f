' Builds or rebuilds the steel end cap solid inside a part. It reuses the first shape in the
' part's history, or adds an extrude shape if there is none, then resets that shape's size box,
' position, rotation and anchor. It then deletes every profile path and draws a new closed outline
' chosen by m_iPlacement, m_iShapePos, m_iCapType and m_dblLenReinforcement. Placement 0 gives a
' full rectangle; any other placement gives a plate on one side of the section, optionally with a
' rectangular reinforcement tab and rounded or chamfered corners. Holes are added through
' CreateHoles, then handles are set and the shape and part are updated, so every m_ field read
' here must be set before the call.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class IPROSteelEndCap
    ''' <summary>
    ''' The parameters are passed ByVal, so the reassignments below stay local. Placement 0 replaces
    ''' dblH and dblB with the cap width and height. Other placements shrink dblH and widen dblA by
    ''' twice m_dblOffset. Cap type 3 replaces dblR with m_dblChamferRound.
    ''' </summary>
    Private Sub CreateCapHE(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double)
        Dim objBevelGroup As Object
        Dim objShape As Object
        Dim objProfile As Object
        Dim objPath As Object
        Dim objHistory As Object

        ' Reusing Item(1) when a shape exists means repeated calls edit the same solid instead of
        ' stacking new extrudes.
        objHistory = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        If objHistory.Shapes.Count = 0 Then
            objShape = objHistory.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            objShape = objHistory.Shapes.Item(1)
        End If
        ' The shape is unlocked before its size, position, rotation and anchor are reset, and
        ' locked again once the optional flip is applied. The anchor uses the incoming dblH and
        ' dblB, before any of the overrides below.
        Utils.UnlockPosition(objShape)
        Utils.InitializeSizebox(objShape, dblB, dblH, m_dblThickness)
        Utils.SetShapePosition(objShape, 0.0#, 0.0#, 0.0#)
        Utils.SetShapeRotation(objShape, 0.0#, 0.0#, 0.0#, 0.0#)
        Utils.SetShapeAnchorPosition(objShape, dblH, dblB, 0.0#)

        ' The cap is flipped 180 degrees about X only when m_iEndFound and m_iPlacement match. For
        ' example, 0 and 0 flips the cap, while 1 and 0 leaves it as is.
        If (m_iEndFound = 1 And m_iPlacement = 1) Or (m_iEndFound = 0 And m_iPlacement = 0) Then
            Utils.SetShapeRotation(objShape, 1.0#, 0.0#, 0.0#, 180.0#)
        End If
        Utils.SetLockPosition(objShape)
        ' Old bevels are cleared before the profile is redrawn. SetBevelChamfer and SetBevelRound
        ' are called again only in the placement 0 branch.
        ClearBevels(objShape)

        objShape.name = "SteelCap"

        objBevelGroup = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        objProfile = objBevelGroup.Profile
        ' The profile origin is moved onto the same point as the shape anchor, so the path
        ' coordinates below are centred on it.
        Utils.SetShapePosition(objProfile, dblH, dblB, 0.0#)
        'Delete all profile
        For iProf As Integer = 1 To objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next

        ' The X extent comes from m_dblCapHeight and the Y extent from m_dblCapWidth. For example,
        ' width 100 and height 60 give corners at (-30, 50), (30, 50), (30, -50) and (-30, -50).
        If m_iPlacement = 0 Then
            dblH = m_dblCapWidth
            dblB = m_dblCapHeight

            objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
            objPath.SetStartPoint(-dblB / 2, dblH / 2)
            objPath.AddLineTo(dblB / 2, dblH / 2)
            objPath.AddLineTo(dblB / 2, -dblH / 2)
            objPath.AddLineTo(-dblB / 2, -dblH / 2)
            objPath.AddLineTo(-dblB / 2, dblH / 2)
            ' Only cap type 2 (chamfer) and type 3 (round) add a bevel here. Any other type leaves
            ' the rectangle with square edges.
            If m_iCapType = 2 Then
                SetBevelChamfer(objShape)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objShape)
            End If
            CreateHoles(objPart, 0, 0, dblB, dblH)
        Else
            ' Shape position 0 draws the plate on the negative X side, between -dblB/2 and
            ' -dblA/2, and the other branch mirrors it to positive X. For example, H 200, A 10 and
            ' offset 5 become H 190 and A 20. With E 8, the top edge then sits at y = 95 - 8 = 87.
            If m_iShapePos = 0 Then
                dblH = dblH - (m_dblOffset * 2)
                dblA = dblA + (m_dblOffset * 2)

                ' Every type except the chamfer is drawn as a closed outline and then filleted at
                ' path points 2 and 4. The radius is dblR, or m_dblChamferRound for type 3.
                If (m_iCapType <> 2) Then
                    objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
                    If m_dblLenReinforcement = 0 Then
                        objPath.SetStartPoint(-dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(-dblB / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(-dblB / 2, dblH / 2 - dblE)
                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If
                        objPath.AddFilletAt(2, dblR)
                        objPath.AddFilletAt(4, dblR)
                    Else
                        objPath.SetStartPoint(-dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(-dblB / 2, -dblH / 2 + dblE)
                        ' The reinforcement interrupts the edge at x = -dblB/2 with a tab
                        ' m_dblLenReinforcement deep and m_dblAltReinforcement tall, centred on y
                        ' = 0. For example, B 100, length 15 and height 40 give a tab from x = -50
                        ' to -65 and y = -20 to 20.
                        objPath.AddLineTo(-dblB / 2, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2 - m_dblLenReinforcement, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2 - m_dblLenReinforcement, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2, dblH / 2 - dblE)
                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If
                        objPath.AddFilletAt(2, dblR)
                        objPath.AddFilletAt(4, dblR)
                    End If
                Else
                    ' The chamfer type is drawn directly into the outline as 45-degree cuts of
                    ' size m_dblChamferRound at the two corners on x = -dblA/2. Each cut moves the
                    ' same distance in X and Y, and no fillets are added.
                    objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
                    If m_dblLenReinforcement = 0 Then
                        objPath.SetStartPoint(-dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2 - m_dblChamferRound, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2, dblH / 2 - dblE - m_dblChamferRound)
                        objPath.AddLineTo(-dblA / 2, -dblH / 2 + dblE + m_dblChamferRound)
                        objPath.AddLineTo(-dblA / 2 - m_dblChamferRound, -dblH / 2 + dblE)
                        objPath.AddLineTo(-dblB / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(-dblB / 2, dblH / 2 - dblE)
                    Else
                        objPath.SetStartPoint(-dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2 - m_dblChamferRound, dblH / 2 - dblE)
                        objPath.AddLineTo(-dblA / 2, dblH / 2 - dblE - m_dblChamferRound)
                        objPath.AddLineTo(-dblA / 2, -dblH / 2 + dblE + m_dblChamferRound)
                        objPath.AddLineTo(-dblA / 2 - m_dblChamferRound, -dblH / 2 + dblE)
                        objPath.AddLineTo(-dblB / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(-dblB / 2, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2 - m_dblLenReinforcement, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2 - m_dblLenReinforcement, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(-dblB / 2, dblH / 2 - dblE)
                    End If
                End If
                ' The hole group is centred at x = -(m_dblDistX + m_dblDistA/2 + dblA/2), using
                ' the widened dblA. For example, DistX 20, DistA 30 and dblA 20 centre it at x =
                ' -45.
                CreateHoles(objPart, -m_dblDistX - m_dblDistA / 2 - dblA / 2, 0, m_dblDistA, m_dblDistB)
            Else
                ' Mirrors the shape position 0 branch, with the same offset adjustment and all X
                ' coordinates made positive.
                dblH = dblH - (m_dblOffset * 2)
                dblA = dblA + (m_dblOffset * 2)
                If (m_iCapType <> 2) Then
                    objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
                    If m_dblLenReinforcement = 0 Then
                        objPath.SetStartPoint(dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, dblH / 2 - dblE)
                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If
                        objPath.AddFilletAt(2, dblR)
                        objPath.AddFilletAt(4, dblR)
                    Else
                        objPath.SetStartPoint(dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2 + m_dblLenReinforcement, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2 + m_dblLenReinforcement, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2, dblH / 2 - dblE)
                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If
                        objPath.AddFilletAt(2, dblR)
                        objPath.AddFilletAt(4, dblR)
                    End If
                Else
                    objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
                    If m_dblLenReinforcement = 0 Then
                        objPath.SetStartPoint(dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2 + m_dblChamferRound, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2, dblH / 2 - dblE - m_dblChamferRound)
                        objPath.AddLineTo(dblA / 2, -dblH / 2 + dblE + m_dblChamferRound)
                        objPath.AddLineTo(dblA / 2 + m_dblChamferRound, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, dblH / 2 - dblE)
                    Else
                        objPath.SetStartPoint(dblB / 2, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2 + m_dblChamferRound, dblH / 2 - dblE)
                        objPath.AddLineTo(dblA / 2, dblH / 2 - dblE - m_dblChamferRound)
                        objPath.AddLineTo(dblA / 2, -dblH / 2 + dblE + m_dblChamferRound)
                        objPath.AddLineTo(dblA / 2 + m_dblChamferRound, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, -dblH / 2 + dblE)
                        objPath.AddLineTo(dblB / 2, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2 + m_dblLenReinforcement, -m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2 + m_dblLenReinforcement, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2, m_dblAltReinforcement / 2)
                        objPath.AddLineTo(dblB / 2, dblH / 2 - dblE)
                    End If
                End If
                ' Mirrors the negative-side hole placement. The same example, DistX 20, DistA 30
                ' and dblA 20, gives x = 45.
                CreateHoles(objPart, m_dblDistX + m_dblDistA / 2 + dblA / 2, 0, m_dblDistA, m_dblDistB)
            End If
        End If
        ' Handles are set once the profile is final, and ResetSizeBox is called after Update, so
        ' it runs on the regenerated shape before the part itself is updated.
        SetIShapeHandles(objShape)
        objShape.Update()
        objShape.ResetSizeBox()
        objPart.update()
    End Sub
End Class
