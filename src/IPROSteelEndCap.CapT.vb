' Builds or rebuilds the steel cap plate as an extruded shape inside the part's first triHistory
' component, reusing an existing shape when there is one. The shape is sized from A, B and the
' thickness, then anchored, turned and mirrored from the placement and end-found fields. Its
' profile path is then cleared and redrawn: a centred rectangle when placement is 0, otherwise a
' triangle or rectangle corner plate on the side picked by m_iShapePos. Bevels come from the bevel
' helpers or are drawn into the path, holes are added through CreateHoles, and handles, update and
' size-box reset run last.
Imports IronCADCOMInterop
Imports IronCADCOMInterop.EyeShapeComponentTypes
Imports IronCADCOMInterop.EyeShapeTypes

Partial Public Class IPROSteelEndCap

    ''' <summary>
    ''' dblA and dblB size the shape's box and, with dblE and m_dblOffset, place the plate corners;
    ''' dblR is the fillet radius, which cap type 3 replaces with m_dblChamferRound, and because it
    ''' is ByVal that replacement stays inside this call.
    ''' </summary>
    Private Sub CreateCapT(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, _
                                             ByVal dblE As Double, ByVal dblR As Double)
        Dim i As Double = 0
        Dim objT As Object
        Dim objShape As Object
        Dim objProfileShape As Object
        Dim objPath As Object
        Dim objProfile As Object
        Dim iCount As Integer

        'Creazione History triangolare
        objT = objPart.Components(triHistory).Item(1)
        ' Only the first triHistory component of the part is read; this method adds shapes and
        ' paths to it but never adds the component itself.
        objT = objPart.Components(triHistory).Item(1)

        ' A history without shapes gets a new extrude shape; otherwise its first shape is reused,
        ' so repeated calls edit one plate instead of stacking new ones.
        If objT.Shapes.Count = 0 Then
            objShape = objT.Shapes(triExtrudeShape).Add
        Else
            objShape = objT.Shapes.Item(1)
        End If

        'Sblocco posizione
        Utils.UnlockPosition(objShape)

        'Assegnazione dimensioni
        Utils.InitializeSizebox(objShape, dblA, dblB, m_dblThickness)

        'Riposizionamento della sezione nell'intorno del punto (0,0,0)
        Utils.SetShapePosition(objShape, 0, 0, 0)
        ' Placement 0 anchors at the origin; any other placement value anchors at (A - offset, B,
        ' 0), the same point the profile is moved to further down.
        If m_iPlacement = 0 Then
            'Tirante cap
            Utils.SetShapeAnchorPosition(objShape, 0, 0, 0)
        Else
            Utils.SetShapeAnchorPosition(objShape, dblA - m_dblOffset, dblB, 0)
        End If

        'Rotazione della sezione per posizionarla correttamente
        Utils.SetShapeRotation(objShape, 0, 0, 0, 0)
        ' And binds tighter than Or, so this reduces to placement 1 with m_iEndFound 0 or 1; a
        ' placement other than 0 or 1 gets the shifted anchor above but no 180-degree turn.
        If (m_iEndFound = 0) And (m_iPlacement = 1) Or _
           (m_iEndFound = 1) And (m_iPlacement = 1) Then
            Utils.SetShapeRotation(objShape, 1, 0, 0, 180)
        End If

        'Pulizia stato mirror
        Utils.ClearMirroredState(objShape)
        ' Only end-found 0 is mirrored on axis 3, and this happens while the position is still
        ' unlocked.
        If m_iEndFound = 0 Then objShape.mirror(3)
        'Blocco posizione
        Utils.SetLockPosition(objShape)

        'Pulizia raccordi / smussi
        ClearBevels(objShape)

        'Nome
        objShape.name = "SteelCap"

        'Assegnazione profilo
        objProfileShape = objShape.Components(triProfile).Item(1)
        objProfile = objProfileShape.Profile
        ' This position is kept only for placement 0; every other placement moves the profile
        ' again before drawing.
        Utils.SetShapePosition(objProfile, 0, dblA / 2, 0)

        'Reset percorso
        For iCount = 1 To objProfile.Components(triPath).Count
            ' The loop bound is read once, so removing item 1 that many times empties the path
            ' collection; an empty collection skips the loop.
            objProfile.Components(triPath).Remove(objProfile.Components(triPath).Item(1))
        Next

        'Assegnazione percorso
        If m_iPlacement = 0 Then
            objPath = objProfile.Components(triPath).Add

            ' Rectangle centred on the profile origin, e.g. cap height 100 and width 60 give
            ' corners (-50,30), (50,30), (50,-30), (-50,-30), closed back at the start.
            objPath.SetStartPoint(-m_dblCapHeight / 2, m_dblCapWidth / 2)
            objPath.AddLineTo(m_dblCapHeight / 2, m_dblCapWidth / 2)
            objPath.AddLineTo(m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objPath.AddLineTo(-m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objPath.AddLineTo(-m_dblCapHeight / 2, m_dblCapWidth / 2)

            ' For this rectangle, cap types 2 and 3 are applied as bevels on the shape, whereas
            ' the corner plates below draw their chamfer or fillet into the path.
            If m_iCapType = 2 Then
                SetBevelChamfer(objShape)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objShape)
            End If

            ' Holes for the centred plate are placed with an x of 0 and a y of A/2, the same y the
            ' profile was positioned at.
            CreateHoles(objPart, 0, dblA / 2, m_dblCapHeight, m_dblCapWidth)
        Else
            Utils.SetShapePosition(objProfile, dblA - m_dblOffset, dblB, 0)

            ' Upright plates are drawn on the negative-x side of the profile; the crosspiece
            ' branch draws the same outlines with x signs flipped.
            If m_iShapePos = 0 Then 'montante
                If m_bTriangShape Then
                    If m_iCapType <> 2 Then
                        objPath = objProfile.Components(triPath).Add

                        ' Right triangle with its square corner at (-E/2-o, -E-o), e.g. E=10, o=2,
                        ' A=200, B=100 gives (-7,-98), (-7,-12), (-98,-12), then back to (-7,-98).
                        objPath.SetStartPoint(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                        objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblE - m_dblOffset)
                        objPath.AddLineTo(-dblA / 2 + m_dblOffset, -dblE - m_dblOffset)
                        objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)

                        ' Cap type 3 swaps the passed radius for m_dblChamferRound; a radius of
                        ' zero or less adds no fillet at path index 2.
                        If m_iCapType = 3 Then dblR = m_dblChamferRound
                        If dblR > 0 Then objPath.AddFilletAt(2, dblR)
                    Else
                        objPath = objProfile.Components(triPath).Add

                        ' The chamfer replaces the square corner with two points set back by
                        ' m_dblChamferRound on each leg, e.g. with the numbers above and a chamfer
                        ' of 5: (-7,-98), (-7,-17), (-12,-12), (-98,-12), closed.
                        objPath.SetStartPoint(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                        objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblE - m_dblOffset - m_dblChamferRound)
                        objPath.AddLineTo(-dblE / 2 - m_dblOffset - m_dblChamferRound, -dblE - m_dblOffset)
                        objPath.AddLineTo(-dblA / 2 + m_dblOffset, -dblE - m_dblOffset)
                        objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                    End If
                Else
                    If m_iCapType <> 2 Then
                        objPath = objProfile.Components(triPath).Add
                        If i = 0 Then
                            ' Same outline as the triangle plus a fourth corner at (-A/2+o, -B+o),
                            ' e.g. (-98,-98) with the numbers above, making a rectangle.
                            objPath.SetStartPoint(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                            If m_iCapType = 3 Then dblR = m_dblChamferRound
                            If dblR > 0 Then objPath.AddFilletAt(2, dblR)
                        Else
                            objPath.SetStartPoint(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset - i, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset - i, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                            If m_iCapType = 3 Then dblR = m_dblChamferRound
                            If dblR > 0 Then objPath.AddFilletAt(2, dblR)
                        End If
                    Else
                        objPath = objProfile.Components(triPath).Add
                        If i = 0 Then
                            ' Rectangle with its corner at (-E/2-o, -E-o) cut by the chamfer; no
                            ' fillet is added in this cap type 2 branch.
                            objPath.SetStartPoint(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblE - m_dblOffset - m_dblChamferRound)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset - m_dblChamferRound, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                        Else
                            objPath.SetStartPoint(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblE - m_dblOffset - m_dblChamferRound)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset - m_dblChamferRound, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset - i, -dblE - m_dblOffset)
                            objPath.AddLineTo(-dblA / 2 + m_dblOffset - i, -dblB + m_dblOffset)
                            objPath.AddLineTo(-dblE / 2 - m_dblOffset, -dblB + m_dblOffset)
                        End If
                    End If
                End If

                ' Upright holes are placed with x at -E/2, the crosspiece ones at +E/2, so holes
                ' sit on the same side as the drawn plate.
                CreateHoles(objPart, -dblE / 2, dblE, dblA, dblB)
            Else 'traverso
                If m_bTriangShape Then
                    If m_iCapType <> 2 Then
                        objPath = objProfile.Components(triPath).Add

                        ' Mirror of the upright triangle, e.g. E=10, o=2, A=200, B=100 gives
                        ' (7,-98), (7,-12), (98,-12), then back to (7,-98).
                        objPath.SetStartPoint(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                        objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblE - m_dblOffset)
                        objPath.AddLineTo(dblA / 2 - m_dblOffset, -dblE - m_dblOffset)
                        objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)

                        If m_iCapType = 3 Then dblR = m_dblChamferRound
                        If dblR > 0 Then objPath.AddFilletAt(2, dblR)
                    Else
                        objPath = objProfile.Components(triPath).Add

                        objPath.SetStartPoint(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                        ' The chamfer points move toward positive x here, e.g. with a chamfer of
                        ' 5: (7,-17) and (12,-12).
                        objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblE - m_dblOffset - m_dblChamferRound)
                        objPath.AddLineTo(dblE / 2 + m_dblOffset + m_dblChamferRound, -dblE - m_dblOffset)
                        objPath.AddLineTo(dblA / 2 - m_dblOffset, -dblE - m_dblOffset)
                        objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                    End If
                Else
                    If m_iCapType <> 2 Then
                        objPath = objProfile.Components(triPath).Add
                        If i = 0 Then
                            ' Mirror of the upright rectangle, adding the fourth corner (A/2-o,
                            ' -B+o), e.g. (98,-98).
                            objPath.SetStartPoint(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                            If m_iCapType = 3 Then dblR = m_dblChamferRound
                            If dblR > 0 Then objPath.AddFilletAt(2, dblR)
                        Else
                            objPath.SetStartPoint(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset + i, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset + i, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                            If m_iCapType = 3 Then dblR = m_dblChamferRound
                            If dblR > 0 Then objPath.AddFilletAt(2, dblR)
                        End If
                    Else
                        objPath = objProfile.Components(triPath).Add
                        If i = 0 Then
                            ' Crosspiece rectangle with the chamfered corner, drawn like the
                            ' upright one but with x signs flipped.
                            objPath.SetStartPoint(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblE - m_dblOffset - m_dblChamferRound)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset + m_dblChamferRound, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                        Else
                            objPath.SetStartPoint(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblE - m_dblOffset - m_dblChamferRound)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset + m_dblChamferRound, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset + i, -dblE - m_dblOffset)
                            objPath.AddLineTo(dblA / 2 - m_dblOffset + i, -dblB + m_dblOffset)
                            objPath.AddLineTo(dblE / 2 + m_dblOffset, -dblB + m_dblOffset)
                        End If
                    End If
                End If

                CreateHoles(objPart, dblE / 2, dblE, dblA, dblB)
            End If
        End If

        'Assegnazione maniglie
        SetIShapeHandles(objShape)

        'Geometria
        objShape.Update()

        ' Reset sizebox
        objShape.ResetSizeBox()
        ' The part is updated only after the shape's own update and size-box reset, once its
        ' geometry is final.
        objPart.update()

    End Sub

End Class
