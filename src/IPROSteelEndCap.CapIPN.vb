' Builds or rebuilds a part's end-cap solid from an I-section profile. It takes the part's first
' history component, reuses its first shape or adds an extrude shape, then sizes, positions and
' possibly flips that shape. Every existing profile path is replaced with a new outline. A
' placement value of 0 gives a plain rectangle sized from the cap height and width fields, with
' optional bevels and holes. Any other placement gives a flange-fitting outline on one side, with
' filleted or chamfered corners and holes removed; late-bound calls on Object variables rely on
' Option Strict Off.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices.Marshal
Imports IronCADCOMInterop

Partial Public Class IPROSteelEndCap

    'local variable(s) to hold property value(s)

    Private Sub CreateCapIPN(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, _
    ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double)
        Dim objProfileHistory As Object
        objProfileHistory = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)

        Dim objBox As Object
        ' The same first history component serves as the container for the cap shape.
        objBox = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)

        Dim objTransformations As Object
        Dim trcount As Integer
        ' Reusing Item(1) keeps a rebuild from stacking a second extrude; a new extrude is added
        ' only when the component has no shapes.
        If objBox.Shapes.Count = 0 Then
            objTransformations = objBox.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            objTransformations = objBox.Shapes.Item(1)
        End If

        ' Position is unlocked for these edits and relocked afterwards; the size box takes B, H
        ' and the thickness field, anchored at (H, B, 0).
        Utils.UnlockPosition(objTransformations)
        Utils.InitializeSizebox(objTransformations, dblB, dblH, m_dblThickness)
        Utils.SetShapePosition(objTransformations, 0, 0, 0)
        Utils.SetShapeAnchorPosition(objTransformations, dblH, dblB, 0)
        Utils.SetShapeRotation(objTransformations, 0, 0, 0, 0)
        ' For end and placement values of 0 or 1, this flips the cap 180 degrees about axis 1 when
        ' the two are equal, e.g. end 1 with placement 1 flips, end 0 with placement 1 does not.
        If (m_iEndFound = 0 And m_iPlacement = 0) Or (m_iEndFound = 1 And m_iPlacement = 1) Then
            Utils.SetShapeRotation(objTransformations, 1, 0, 0, 180)
        End If
        Utils.SetLockPosition(objTransformations)

        'set type of bevelling for extruded box shape
        'and coincidentally set the style to the default
        ClearBevels(objTransformations)
        objTransformations.name = "SteelCap"

        Dim objProfile As Object
        objProfile = objTransformations.Components(EyeShapeComponentTypes.triProfile).Item(1)

        Dim objPath As Object
        Dim objProfileShape As Object
        objProfileShape = objProfile.Profile

        Utils.SetShapePosition(objProfileShape, dblH, dblB, 0)

        ' The For bound is read once, so removing Item(1) that many times clears every existing
        ' path before a new outline is added; with no paths the loop is skipped.
        For trcount = 1 To objProfileShape.Components(EyeShapeComponentTypes.triPath).Count
            objProfileShape.Components(EyeShapeComponentTypes.triPath).Remove( _
            objProfileShape.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next

        ' dblB takes the cap height and dblH the cap width, overriding the section sizes passed
        ' in, so the rectangle and the holes follow the cap fields.
        If m_iPlacement = 0 Then

            'set variables needed for default cap profile
            dblB = m_dblCapHeight
            dblH = m_dblCapWidth

            objPath = objProfileShape.Components(EyeShapeComponentTypes.triPath).Add

            ' Closed rectangle centred on the profile origin, drawn from the top-left corner round
            ' and back to it.
            objPath.SetStartPoint(-dblB / 2, dblH / 2)

            objPath.AddLineTo(dblB / 2, dblH / 2)
            objPath.AddLineTo(dblB / 2, -dblH / 2)
            objPath.AddLineTo(-dblB / 2, -dblH / 2)
            objPath.AddLineTo(-dblB / 2, dblH / 2)

            ' Cap type 2 chamfers and type 3 rounds the extruded edges; other types keep the
            ' bevels cleared earlier.
            If m_iCapType = 2 Then
                SetBevelChamfer(objTransformations)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objTransformations)
            End If

            CreateHoles(objPart, 0, 0, dblB, dblH)

        Else

            Dim dblYOverA As Double
            Dim dblYOverB As Double

            ' Both values use the A passed in, before the offset widening below. Example: E 10, B
            ' 100, A 8 gives yOverA = 10 - 25*0.14 = 6.5 and yOverB = 6.5 + 46*0.14 = 12.94.
            dblYOverA = dblE - (dblB / 4 * 0.14)
            dblYOverB = dblYOverA + ((dblB / 2 - dblA / 2) * 0.14)

            ' Shape position 0 draws the outline on the negative-x side, and any other value
            ' mirrors it to positive x; both branches shrink H and widen A by twice the offset.
            If m_iShapePos = 0 Then

                dblH = dblH - (m_dblOffset * 2)
                dblA = dblA + (m_dblOffset * 2)

                'set variables needed for default cap profile
                If m_iCapType <> 2 Then

                    'set variables needed for curved cap
                    objPath = objProfileShape.Components(EyeShapeComponentTypes.triPath).Add
                    ' Closed quadrilateral: the edge at B/2 is inset by yOverA and the edge at A/2
                    ' by yOverB, so the top and bottom edges slope.
                    objPath.SetStartPoint(-dblB / 2, dblH / 2 - dblYOverA)
                    objPath.AddLineTo(-dblA / 2, dblH / 2 - (0 + dblYOverB))
                    objPath.AddLineTo(-dblA / 2, -dblH / 2 + (0 + dblYOverB))
                    objPath.AddLineTo(-dblB / 2, -dblH / 2 + dblYOverA)
                    objPath.AddLineTo(-dblB / 2, dblH / 2 - dblYOverA)
                    If m_iCapType = 3 Then
                        'set rounding value
                        dblR = m_dblChamferRound
                    End If
                    ' Fillets go on path points 2 and 4; dblR is the radius passed in unless cap
                    ' type 3 substitutes the chamfer/round field.
                    objPath.AddFilletAt(2, dblR)
                    objPath.AddFilletAt(4, dblR)

                Else 'set variables needed for cap end chamfer

                    Dim dblAngle1 As Double
                    Dim dblYPosProf As Double
                    Dim dblXPosProf As Double

                    ' The angle of the top sloped edge feeds Cos and Sin to step the chamfer
                    ' length back along that edge; dblYPosProf moves x and dblXPosProf moves y,
                    ' despite their names.
                    dblAngle1 = CalcAngleBetweenTwoPoints(-dblB / 2, dblH / 2 - dblYOverA, -dblA / 2, dblH / 2 - (0 + dblYOverB))

                    dblYPosProf = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dblAngle1))
                    dblXPosProf = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dblAngle1))

                    objPath = objProfileShape.Components(EyeShapeComponentTypes.triPath).Add
                    objPath.SetStartPoint(-dblB / 2, dblH / 2 - dblYOverA)
                    ' Seven points close the outline with both corners at A/2 cut, each chamfer
                    ' running from a point on the sloped edge to a point the chamfer length along
                    ' the vertical edge.
                    objPath.AddLineTo(-dblA / 2 - dblYPosProf, dblH / 2 - (0 + dblYOverB) + dblXPosProf)
                    objPath.AddLineTo(-dblA / 2, dblH / 2 - (0 + dblYOverB) - m_dblChamferRound)
                    objPath.AddLineTo(-dblA / 2, -dblH / 2 + (0 + dblYOverB) + m_dblChamferRound)
                    objPath.AddLineTo(-dblA / 2 - dblYPosProf, -dblH / 2 + (0 + dblYOverB) - dblXPosProf)
                    objPath.AddLineTo(-dblB / 2, -dblH / 2 + dblYOverA)
                    objPath.AddLineTo(-dblB / 2, dblH / 2 - dblYOverA)

                End If

            Else

                dblH = dblH - (m_dblOffset * 2)
                dblA = dblA + (m_dblOffset * 2)

                'set variables needed for default cap profile
                If m_iCapType <> 2 Then

                    'set variables needed for curved cap
                    objPath = objProfileShape.Components(EyeShapeComponentTypes.triPath).Add
                    ' Mirror of the negative-x outline with the x signs flipped.
                    objPath.SetStartPoint(dblB / 2, dblH / 2 - dblYOverA)
                    objPath.AddLineTo(dblA / 2, dblH / 2 - (0 + dblYOverB))
                    objPath.AddLineTo(dblA / 2, -dblH / 2 + (0 + dblYOverB))
                    objPath.AddLineTo(dblB / 2, -dblH / 2 + dblYOverA)
                    objPath.AddLineTo(dblB / 2, dblH / 2 - dblYOverA)
                    If m_iCapType = 3 Then
                        'set rounding value
                        dblR = m_dblChamferRound
                    End If
                    objPath.AddFilletAt(2, dblR)
                    objPath.AddFilletAt(4, dblR)

                Else 'set variables needed for cap end chamfer

                    Dim dblAngle2 As Double
                    Dim dblYPosProf As Double
                    Dim dblXPosProf As Double

                    ' Same chamfer construction as the negative-x side, with the offsets added to
                    ' x instead of subtracted.
                    dblAngle2 = CalcAngleBetweenTwoPoints(dblB / 2, dblH / 2 - dblYOverA, dblA / 2, dblH / 2 - (0 + dblYOverB))

                    dblYPosProf = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dblAngle2))
                    dblXPosProf = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dblAngle2))

                    objPath = objProfileShape.Components(EyeShapeComponentTypes.triPath).Add
                    objPath.SetStartPoint(dblB / 2, dblH / 2 - dblYOverA)
                    objPath.AddLineTo(dblA / 2 + dblYPosProf, dblH / 2 - (0 + dblYOverB) + dblXPosProf)
                    objPath.AddLineTo(dblA / 2, dblH / 2 - (0 + dblYOverB) - m_dblChamferRound)
                    objPath.AddLineTo(dblA / 2, -dblH / 2 + (0 + dblYOverB) + m_dblChamferRound)
                    objPath.AddLineTo(dblA / 2 + dblYPosProf, -dblH / 2 + (0 + dblYOverB) - dblXPosProf)
                    objPath.AddLineTo(dblB / 2, -dblH / 2 + dblYOverA)
                    objPath.AddLineTo(dblB / 2, dblH / 2 - dblYOverA)

                End If

            End If

            ' Flange-fitting caps carry no holes, so any created for the rectangular placement are
            ' removed.
            RemoveHoles(objPart)

        End If

        ' Handles are set and the shape updated before its size box is reset to the new outline,
        ' then the part is updated to show the rebuild.
        SetIShapeHandles(objTransformations)
        objTransformations.Update()
        objTransformations.ResetSizeBox()
        objPart.update()
    End Sub
End Class
