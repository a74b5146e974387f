' Builds or rebuilds an extruded end-cap plate in the part's first history group, reusing that
' group's first shape if it has one. The shape is unlocked, sized, placed, anchored and possibly
' flipped, then locked again. Its profile sketch is then cleared and redrawn. Placement 0 draws a
' centred rectangle from the cap fields, with an optional chamfer or round bevel, and adds holes.
' Any other placement draws a plate between x = dblA and x = dblB, with filleted or chamfered
' corners, and either places or removes holes. Handles, shape update, size-box reset and part
' update close the sequence.
Option Strict Off
Option Explicit On

Imports System.Math
Imports IronCADCOMInterop

Partial Public Class IPROSteelEndCap
#Region "Member Variable Declarations"

#End Region

#Region "Private Functions"

    '
    'create the end cap shape
    '
    Private Sub CreateCapUPE(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double)
        '---Create a Profile Window (if not present)
        Dim objGroup As Object
        Dim objProf As Object
        Dim objProfW As Object
        Dim objSketch As Object
        Dim objLine As Object
        Dim lngSketchID As Integer
        Dim dblL As Double


        objGroup = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)
        objGroup = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)
        '---Add the shape (profile window) to the OrderedObject
        If objGroup.Shapes.Count = 0 Then
            ' A new extrude shape is added only when the group is empty, so repeated calls edit
            ' the same shape instead of adding more.
            objProfW = objGroup.Shapes(EyeShapeTypes.triExtrudeShape).Add()
        Else
            objProfW = objGroup.Shapes.Item(1)
        End If


        ' Position, anchor and rotation are changed only between this unlock and the lock below.
        UnlockPosition(objProfW)


        InitializeSizebox(objProfW, dblB, dblH, m_dblThickness)

        SetShapePosition(objProfW, 0, 0, 0)

        'Invert for Beginning Cap
        If m_iPlacement = 0 Then
            SetShapeAnchorPosition(objProfW, 0, 0, 0)
        Else
            ' A non-zero placement shifts the anchor by half the width less the offset, e.g. dblB
            ' 75 and offset 5 give 32.5.
            SetShapeAnchorPosition(objProfW, dblB / 2 - m_dblOffset, 0, 0)
        End If

        ' Rotation is reset first, so the 180-degree rotation below starts from zero rather than
        ' stacking on an earlier one.
        SetShapeRotation(objProfW, 0, 0, 0, 0)
        ' The flip applies when m_iEndFound and m_iPlacement are both 0 or both 1; mixed values
        ' leave the shape unrotated.
        If (m_iEndFound = 0 And m_iPlacement = 0) Or (m_iEndFound = 1 And m_iPlacement = 1) Then
            SetShapeRotation(objProfW, 1, 0, 0, 180)
        End If
        SetLockPosition(objProfW)

        objProfW.name = "SteelCap"

        '---Set the cap geometry
        objProf = objProfW.Components(EyeShapeComponentTypes.triProfile).Item(1)
        objSketch = objProf.Profile
        SetShapePosition(objSketch, dblB / 2, 0, 0)

        ' The count is read once when the loop starts and item 1 is removed on each pass, so every
        ' existing path is deleted.
        For lngSketchID = 1 To objSketch.Components(EyeShapeComponentTypes.triPath).Count
            objSketch.Components(EyeShapeComponentTypes.triPath).Remove(objSketch.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next

        ' Bevels are cleared so only the bevel chosen below for the current cap type remains.
        ClearBevels(objProfW)

        If m_iPlacement = 0 Then
            objLine = objSketch.Components(EyeShapeComponentTypes.triPath).Add()
            ' The rectangle is centred on the sketch origin and closed by returning to its start:
            ' m_dblCapHeight 100 and m_dblCapWidth 80 give corners at (±50, ±40).
            objLine.SetStartPoint(-m_dblCapHeight / 2, m_dblCapWidth / 2)
            objLine.AddLineTo(m_dblCapHeight / 2, m_dblCapWidth / 2)
            objLine.AddLineTo(m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objLine.AddLineTo(-m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objLine.AddLineTo(-m_dblCapHeight / 2, m_dblCapWidth / 2)

            ' Type 2 chamfers the plate and type 3 rounds it; other types keep square edges.
            If m_iCapType = 2 Then
                SetBevelChamfer(objProfW)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objProfW)
            End If

            '---Set Insert Point of Holes
            Call CreateHoles(objPart, dblB / 2, 0, m_dblCapHeight, m_dblCapWidth)
        Else
            ' The offset is taken from both ends of the height but only once from the width, e.g.
            ' H 200, B 75 and offset 5 give 190 and 70.
            dblH = dblH - (m_dblOffset * 2)
            dblB = dblB - (m_dblOffset)

            If m_iCapType <> 2 Then
                objLine = objSketch.Components(EyeShapeComponentTypes.triPath).Add()
                If dblL = 0 Then
                    ' The plate runs in x from dblB back to dblA and in y between ±(dblH/2 −
                    ' dblE); with dblH 190 and dblE 10 that is ±85.
                    objLine.SetStartPoint(dblB, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, dblH / 2 - dblE)

                    ' The round cap type overrides the supplied radius with m_dblChamferRound for
                    ' both fillets at path vertices 2 and 4.
                    If m_iCapType = 3 Then
                        dblR = m_dblChamferRound
                    End If
                    objLine.AddFilletAt(2, dblR)
                    objLine.AddFilletAt(4, dblR)
                Else
                    ' This outline adds a tab of length dblL beyond x = dblB, narrowed by dblR at
                    ' the top and bottom.
                    objLine.SetStartPoint(dblB, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, -dblH / 2 + dblE + dblR)
                    objLine.AddLineTo(dblB + dblL, -dblH / 2 + dblE + dblR)
                    objLine.AddLineTo(dblB + dblL, dblH / 2 - dblE - dblR)
                    objLine.AddLineTo(dblB, dblH / 2 - dblE - dblR)
                    objLine.AddLineTo(dblB, dblH / 2 - dblE)

                    If m_iCapType = 3 Then
                        dblR = m_dblChamferRound
                    End If
                    objLine.AddFilletAt(2, dblR)
                    objLine.AddFilletAt(4, dblR)
                End If
            Else

                objLine = objSketch.Components(EyeShapeComponentTypes.triPath).Add()
                ' For the chamfer type, the corners at x = dblA are cut straight by
                ' m_dblChamferRound on each side instead of being filleted.
                If dblL = 0 Then
                    objLine.SetStartPoint(dblB, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA + m_dblChamferRound, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA, dblH / 2 - dblE - m_dblChamferRound)
                    objLine.AddLineTo(dblA, -dblH / 2 + dblE + m_dblChamferRound)
                    objLine.AddLineTo(dblA + m_dblChamferRound, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, dblH / 2 - dblE)
                Else
                    objLine.SetStartPoint(dblB, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA + m_dblChamferRound, dblH / 2 - dblE)
                    objLine.AddLineTo(dblA, dblH / 2 - dblE - m_dblChamferRound)
                    objLine.AddLineTo(dblA, -dblH / 2 + dblE + m_dblChamferRound)
                    objLine.AddLineTo(dblA + m_dblChamferRound, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, -dblH / 2 + dblE)
                    objLine.AddLineTo(dblB, -dblH / 2 + dblE + dblR)
                    objLine.AddLineTo(dblB + dblL, -dblH / 2 + dblE + dblR)
                    objLine.AddLineTo(dblB + dblL, dblH / 2 - dblE - dblR)
                    objLine.AddLineTo(dblB, dblH / 2 - dblE - dblR)
                    objLine.AddLineTo(dblB, dblH / 2 - dblE)

                End If
            End If
            '---Set Insert Point of Holes
            If dblL > m_dblDistA * 3 Then
                ' The holes are centred on the tab at x = dblB + dblL/2 and fitted to a dblL by
                ' (dblB − dblA) area.
                CreateHoles(objPart, dblB + dblL / 2, 0, dblL, dblB - dblA)
            Else
                ' Holes are removed when dblL does not exceed three times m_dblDistA, so a short
                ' tab keeps no stale holes.
                RemoveHoles(objPart)
            End If

        End If

        SetIShapeHandles(objProfW)


        ' The shape is updated before its size box is reset, and the part is updated last so it
        ' reflects the rebuilt shape.
        objProfW.Update()


        objProfW.ResetSizeBox()
        objPart.update()

    End Sub

    '
#End Region
End Class
