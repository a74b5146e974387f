' Builds or rebuilds one extruded steel end-cap shape inside a part and redraws its cross-section
' profile from the given dimensions and the class's placement, shape and cap-type settings.
' CreateCapTArr first reuses the part's first extrude shape or adds one, then resets its size box,
' position, anchor, rotation, mirroring and bevels. Next it empties the profile and draws a single
' closed path: a centred rectangle for placement 0, or a triangular or rectangular outline on the
' up or down side otherwise. Corners get a fillet or a chamfer, holes are created or removed, and
' the shape and part are regenerated.
Option Strict Off
Option Explicit On

Imports CX_ICAOCommon.clsPlateBevel
Imports IronCADCOMInterop
Imports VB = Microsoft.VisualBasic
Partial Public Class IPROSteelEndCap

    ''' <summary>
    ''' dblA and dblB size the shape's box and the outline, while dblE and dblF drive the corner
    ''' points; dblR is the fillet radius, and dblR2 is not read here.
    ''' </summary>
    Private Sub CreateCapTArr(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblR2 As Double, ByVal dblF As Double)
        'Чтение параметров

        If dblF <= 0 Then
            dblF = dblE
        End If

        Dim dPx3, dPx4, dPx5, dPy3, dPy4, dPy5 As Double

        ' Precedence gives (dblB / 2) * 0.02, so each point sits slightly off E or F. Example:
        ' A=100, B=60, E=10, F=0 gives F=10, dPx3 = 10 - 0.6 = 9.4, dPx4 = 9.4 + 50*0.02 = 10.4,
        ' dPx5 = 10 - 0.5 = 9.5, and the same values for dPy3, dPy4 and dPy5.
        dPx3 = dblE - dblB / 2 * 0.02
        dPx4 = dPx3 + (dblB - dblE) * 0.02
        dPx5 = dblE - dblA / 4 * 0.02
        dPy3 = dblF - dblB / 2 * 0.02
        dPy4 = dPy3 + (dblB - dblE) * 0.02
        dPy5 = dblF - dblA / 4 * 0.02

        Dim objEndCapPart As Object
        Dim objEndCapProfile As Object
        Dim objTriPath As Object

        objEndCapPart = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)
        objEndCapPart = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)

        Dim objBevel As Object
        ' A part with no shapes gets a new extrude shape; otherwise the first existing shape is
        ' edited in place, so repeated calls reshape rather than duplicate.
        If objEndCapPart.Shapes.Count = 0 Then
            objBevel = objEndCapPart.Shapes(EyeShapeTypes.triExtrudeShape).Add 'Add the Beam
        Else
            objBevel = objEndCapPart.Shapes.Item(1)
        End If

        ' Position is unlocked before the size box, position, anchor and rotation are rewritten,
        ' and relocked at the end of this block.
        UnlockPosition(objBevel)
        InitializeSizebox(objBevel, dblA, dblB, m_dblThickness)
        SetShapePosition(objBevel, 0, 0, 0)

        ' Placement 0 anchors at the origin; any other placement anchors at (A - offset, B, 0),
        ' the same point the profile is moved to below.
        If m_iPlacement = 0 Then
            SetShapeAnchorPosition(objBevel, 0, 0, 0)
        Else
            SetShapeAnchorPosition(objBevel, dblA - m_dblOffset, dblB, 0)
        End If

        ' Rotation is reset before the optional 180-degree turn so that the turn starts from a
        ' zero rotation instead of stacking on an earlier one.
        SetShapeRotation(objBevel, 0, 0, 0, 0)

        ' With m_iEndFound limited to 0 or 1, this reduces to placement 0; other m_iEndFound
        ' values with placement 0 skip the turn.
        If (m_iEndFound = 1 And m_iPlacement = 0) Or (m_iEndFound = 0 And m_iPlacement = 0) Then
            SetShapeRotation(objBevel, 1, 0, 0, 180)
        End If

        ' Mirroring is applied after the clear call, and only when m_iEndFound is 1.
        ClearMirroredState(objBevel)
        If m_iEndFound = 1 Then
            objBevel.mirror(3)
        End If

        SetLockPosition(objBevel)

        ' Earlier bevels are cleared so that the cap type chosen below is the only edge treatment
        ' for placement 0.
        ClearBevels(objBevel)

        objBevel.name = "SteelCap"

        'Create Сross-section profile
        objEndCapProfile = objBevel.Components(EyeShapeComponentTypes.triProfile).Item(1)
        objTriPath = objEndCapProfile.Profile

        ' The profile is centred on the shape's A/2 midline for placement 0; the other placements
        ' overwrite this position.
        SetShapePosition(objTriPath, 0, -dblA / 2, 0)

        Dim i As Integer
        ' VB evaluates the For bound once, so each pass removes the current first path and the
        ' loop empties the collection before a new path is added.
        For i = 1 To objTriPath.Components(EyeShapeComponentTypes.triPath).Count
            objTriPath.Components(EyeShapeComponentTypes.triPath).Remove(objTriPath.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next i

        Dim objNewPath As Object
        ' Placement 0 draws a closed rectangle of cap height by cap width centred on the profile
        ' origin, so its corners are at plus or minus half of each size.
        If m_iPlacement = 0 Then

            objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add

            objNewPath.SetStartPoint(-1 * m_dblCapHeight / 2, m_dblCapWidth / 2)

            objNewPath.AddLineTo(m_dblCapHeight / 2, m_dblCapWidth / 2)
            objNewPath.AddLineTo(m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objNewPath.AddLineTo(-m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objNewPath.AddLineTo(-m_dblCapHeight / 2, m_dblCapWidth / 2)

            ' Cap type 2 chamfers the edges and cap type 3 rounds them; any other type leaves
            ' square edges.
            If m_iCapType = 2 Then
                SetBevelChamfer(objBevel)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objBevel)
            End If

            ' Holes are created only for placement 0; every other placement removes them further
            ' down.
            CreateHoles(objPart, 0, dblA / 2, m_dblCapHeight, m_dblCapWidth)

        Else


            ' Shape position 0 draws on the negative-x side and any other value draws a mirror
            ' image on the positive-x side; the y values are shared by both.
            If m_iShapePos = 0 Then 'Up
                SetShapePosition(objTriPath, dblA - m_dblOffset, dblB, 0)

                ' The triangular outline has three corners closed back to its start point; the
                ' rectangular one adds a corner at (-A/2 + offset, B - offset).
                If m_bTriangShape = True Then
                    ' Every cap type except 2 draws sharp corners and then rounds one vertex with
                    ' AddFilletAt.
                    If m_iCapType <> 2 Then


                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        objNewPath.SetStartPoint(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(-dPx4 / 2 - m_dblOffset, dPy4 + m_dblOffset)
                        objNewPath.AddLineTo(-dblA / 2 + m_dblOffset, dPy5 + m_dblOffset)
                        objNewPath.AddLineTo(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)

                        Dim dblR_Temp As Double
                        dblR_Temp = dblR
                        If dblR1 > 0 Then
                            dblR_Temp = dblR
                        End If


                        ' dblR is passed ByVal, so swapping in m_dblChamferRound for type 3
                        ' changes only this call's radius.
                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If


                        objNewPath.AddFilletAt(2, dblR)


                    Else

                        ' Cap type 2 replaces the corner at P4 with two points, which turns the
                        ' corner into a straight chamfer.
                        Dim dAngleP4P3, dAngleP5P4, dAngleP5P4Mod As Double
                        Dim dP4P3Dx, dP4P3Dy, dP5P4Dx, dP5P4Dy As Double
                        ' The directions of edges P3-P4 and P4-P5 are taken from the unoffset
                        ' points, with dblB standing in for P3's y.
                        dAngleP4P3 = CalcAngleBetweenTwoPoints(-dPx3 / 2, dblB, -dPx4 / 2, dPy4)
                        ' Abs keeps only the sizes of the chamfer's x and y steps; each side's
                        ' signs come from the lines below. Example: cosine 0.6, sine 0.8 and
                        ' chamfer 2 give dx 1.2 and dy 1.6.
                        dP4P3Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP4P3))
                        dP4P3Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP4P3))
                        dAngleP5P4 = CalcAngleBetweenTwoPoints(-dPx4 / 2, dPy4, -dblA / 2, dPy5)
                        dP5P4Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP5P4))
                        dP5P4Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP5P4))

                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        objNewPath.SetStartPoint(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)
                        ' Up side: both chamfer points move toward negative x, the first upward
                        ' and the second downward from the offset P4.
                        objNewPath.AddLineTo(-dPx4 / 2 - m_dblOffset - dP4P3Dx, dPy4 + m_dblOffset + dP4P3Dy) 'Chamfer
                        objNewPath.AddLineTo(-dPx4 / 2 - m_dblOffset - dP5P4Dx, dPy4 + m_dblOffset - dP5P4Dy)
                        objNewPath.AddLineTo(-dblA / 2 + m_dblOffset, dPy5 + m_dblOffset) 'Chamfer
                        objNewPath.AddLineTo(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)
                    End If
                Else 'Rectangular shape
                    ' The rectangular outline adds the corner (-A/2 + offset, B - offset) before
                    ' it closes, making a four-sided path.
                    If m_iCapType <> 2 Then
                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        objNewPath.SetStartPoint(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(-dPx4 / 2 - m_dblOffset, dPy4 + m_dblOffset)
                        objNewPath.AddLineTo(-dblA / 2 + m_dblOffset, dPy5 + m_dblOffset)
                        objNewPath.AddLineTo(-dblA / 2 + m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)

                        Dim dblR_Temp As Double
                        dblR_Temp = dblR
                        If dblR1 > 0 Then
                            dblR_Temp = dblR
                        End If


                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If


                        objNewPath.AddFilletAt(2, dblR)

                    Else
                        ' Chamfer corner for the rectangular outline, using the same step sizes as
                        ' the triangular one.
                        Dim dAngleP4P3, dAngleP5P4, dAngleP5P4Mod As Double
                        Dim dP4P3Dx, dP4P3Dy, dP5P4Dx, dP5P4Dy As Double
                        dAngleP4P3 = CalcAngleBetweenTwoPoints(-dPx3 / 2, dblB, -dPx4 / 2, dPy4)
                        dP4P3Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP4P3))
                        dP4P3Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP4P3))
                        dAngleP5P4 = CalcAngleBetweenTwoPoints(-dPx4 / 2, dPy4, -dblA / 2, dPy5)
                        dP5P4Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP5P4))
                        dP5P4Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP5P4))


                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        objNewPath.SetStartPoint(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(-dPx4 / 2 - m_dblOffset - dP4P3Dx, dPy4 + m_dblOffset + dP4P3Dy) 'Chamfer
                        objNewPath.AddLineTo(-dPx4 / 2 - m_dblOffset - dP5P4Dx, dPy4 + m_dblOffset - dP5P4Dy)
                        objNewPath.AddLineTo(-dblA / 2 + m_dblOffset, dPy5 + m_dblOffset) 'Chamfer
                        objNewPath.AddLineTo(-dblA / 2 + m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(-dPx3 / 2 - m_dblOffset, dblB - m_dblOffset)


                    End If
                End If


            Else 'Down

                ' The down side uses the same profile position as the up side; only the x signs of
                ' the points change.
                SetShapePosition(objTriPath, dblA - m_dblOffset, dblB, 0)

                If m_bTriangShape = True Then
                    If m_iCapType <> 2 Then


                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        ' Positive-x mirror of the up-side triangle, so the offset is added to x
                        ' where the up side subtracts it.
                        objNewPath.SetStartPoint(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(dPx4 / 2 + m_dblOffset, dPy4 + m_dblOffset)
                        objNewPath.AddLineTo(dblA / 2 - m_dblOffset, dPy5 + m_dblOffset)
                        objNewPath.AddLineTo(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)

                        Dim dblR_Temp As Double

                        dblR_Temp = dblR
                        If dblR1 > 0 Then
                            dblR_Temp = dblR
                        End If


                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If


                        objNewPath.AddFilletAt(2, dblR)

                    Else

                        Dim dAngleP4P3, dAngleP5P4, dAngleP5P4Mod As Double
                        Dim dP4P3Dx, dP4P3Dy, dP5P4Dx, dP5P4Dy As Double
                        dAngleP4P3 = CalcAngleBetweenTwoPoints(dPx3 / 2, dblB, dPx4 / 2, dPy4)
                        dP4P3Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP4P3))
                        dP4P3Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP4P3))
                        dAngleP5P4 = CalcAngleBetweenTwoPoints(dPx4 / 2, dPy4, dblA / 2, dPy5)
                        dP5P4Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP5P4))
                        dP5P4Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP5P4))


                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        objNewPath.SetStartPoint(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)
                        ' Down side: the chamfer x steps are added, giving the mirror image of the
                        ' up-side chamfer.
                        objNewPath.AddLineTo(dPx4 / 2 + m_dblOffset + dP4P3Dx, dPy4 + m_dblOffset + dP4P3Dy) 'Chamfer
                        objNewPath.AddLineTo(dPx4 / 2 + m_dblOffset + dP5P4Dx, dPy4 + m_dblOffset - dP5P4Dy)
                        objNewPath.AddLineTo(dblA / 2 - m_dblOffset, dPy5 + m_dblOffset) 'Chamfer
                        objNewPath.AddLineTo(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)


                    End If
                Else 'Rectangular shape
                    If m_iCapType <> 2 Then
                        ' Positive-x rectangular outline, with its extra corner at (A/2 - offset,
                        ' B - offset).
                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        objNewPath.SetStartPoint(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(dPx4 / 2 + m_dblOffset, dPy4 + m_dblOffset)
                        objNewPath.AddLineTo(dblA / 2 - m_dblOffset, dPy5 + m_dblOffset)
                        objNewPath.AddLineTo(dblA / 2 - m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)

                        Dim dblR_Temp As Double
                        dblR_Temp = dblR
                        If dblR1 > 0 Then
                            dblR_Temp = dblR
                        End If


                        If m_iCapType = 3 Then
                            dblR = m_dblChamferRound
                        End If


                        objNewPath.AddFilletAt(2, dblR)

                    Else
                        Dim dAngleP4P3, dAngleP5P4, dAngleP5P4Mod As Double
                        Dim dP4P3Dx, dP4P3Dy, dP5P4Dx, dP5P4Dy As Double
                        dAngleP4P3 = CalcAngleBetweenTwoPoints(dPx3 / 2, dblB, dPx4 / 2, dPy4)
                        dP4P3Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP4P3))
                        dP4P3Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP4P3))
                        dAngleP5P4 = CalcAngleBetweenTwoPoints(dPx4 / 2, dPy4, dblA / 2, dPy5)
                        dP5P4Dx = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dAngleP5P4))
                        dP5P4Dy = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dAngleP5P4))

                        ' Mirrored rectangular chamfer path: the corner at P4 becomes two points,
                        ' then the outline runs to the outer corners and closes.
                        objNewPath = objTriPath.Components(EyeShapeComponentTypes.triPath).Add
                        objNewPath.SetStartPoint(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(dPx4 / 2 + m_dblOffset + dP4P3Dx, dPy4 + m_dblOffset + dP4P3Dy) 'Chamfer
                        objNewPath.AddLineTo(dPx4 / 2 + m_dblOffset + dP5P4Dx, dPy4 + m_dblOffset - dP5P4Dy)
                        objNewPath.AddLineTo(dblA / 2 - m_dblOffset, dPy5 + m_dblOffset) 'Chamfer
                        objNewPath.AddLineTo(dblA / 2 - m_dblOffset, dblB - m_dblOffset)
                        objNewPath.AddLineTo(dPx3 / 2 + m_dblOffset, dblB - m_dblOffset)


                    End If
                End If


            End If


            ' Placements other than 0 carry no holes, so any holes from an earlier placement 0
            ' build are removed.
            RemoveHoles(objPart)


        End If

        ' Handles are set after the profile is rebuilt, followed by regeneration of the shape, its
        ' size box and then the owning part.
        SetIShapeHandles(objBevel)

        objBevel.Update()
        objBevel.ResetSizeBox()
        objPart.update()


    End Sub

End Class
