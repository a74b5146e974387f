' Builds or rebuilds an L-profile steel end cap as an extrude shape inside an IronCAD part,
' reusing the first history shape when one already exists. CreateCapL sets the extrude's size,
' position, rotation and mirroring from class state (placement, end found, offset, cap type). It
' then clears and redraws the profile path: a centred rectangle with holes when placement is 0,
' otherwise an inset outline with a filleted or chamfered corner. Handles are set and the shape
' and part are updated last, so every edit is in place before regeneration.
Option Strict Off
Option Explicit On

Imports IronCADCOMInterop

Partial Public Class IPROSteelEndCap

    '===============================================================================================================================
    '       CapL
    '       Profilo ad L
    '===============================================================================================================================
    Private Sub CreateCapL(ByVal objPart As Object, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double)
        ' Create cap
        Dim triTemp As Object, triParent As Object, triProfile As Object, triPath As Object, triExtrude As Object
        triTemp = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)
        triTemp = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)

        ' An empty history gets a new extrude, otherwise the first shape is reused, so repeated
        ' calls edit the same cap instead of adding another.
        If triTemp.Shapes.Count = 0 Then
            triExtrude = triTemp.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            triExtrude = triTemp.Shapes.Item(1)
        End If
        ' Sizing, placing, rotating and mirroring all happen between UnlockPosition and
        ' SetLockPosition.
        UnlockPosition(triExtrude)

        InitializeSizebox(triExtrude, dblA, dblB, m_dblThickness)
        SetShapePosition(triExtrude, 0, 0, 0)
        If m_iPlacement = 0 Then
            SetShapeAnchorPosition(triExtrude, 0, 0, 0)
        Else
            ' The anchor moves by the half sizes minus the offset; e.g. B=100, A=80, offset 5
            ' gives (45, -45, 0).
            SetShapeAnchorPosition(triExtrude, dblB / 2 - m_dblOffset, -dblA / 2 - m_dblOffset, 0)
        End If
        SetShapeRotation(triExtrude, 0, 0, 0, 0)
        ' For m_iEndFound of 0 or 1 this turns the cap 180 degrees about the first axis whenever
        ' placement is 0.
        If (m_iEndFound = 1 And m_iPlacement = 0) Or (m_iEndFound = 0 And m_iPlacement = 0) Then
            SetShapeRotation(triExtrude, 1, 0, 0, 180)
        End If

        ' Clearing first keeps a mirror from an earlier call from stacking with the one applied
        ' when m_iEndFound is 1.
        ClearMirroredState(triExtrude)
        If m_iEndFound = 1 Then triExtrude.mirror(3)

        SetLockPosition(triExtrude)
        ClearBevels(triExtrude)

        triExtrude.name = "SteelCap"

        ' Create path
        triParent = triExtrude.Components(EyeShapeComponentTypes.triProfile).Item(1)
        triProfile = triParent.Profile

        SetShapePosition(triProfile, dblB / 2, -dblA / 2, 0)

        Dim iEnds As Integer = triProfile.Components(EyeShapeComponentTypes.triPath).Count

        ' Item(1) is removed each pass because the collection shrinks after every removal.
        For i As Integer = 1 To iEnds ' Remove all nodes
            triProfile.Components(EyeShapeComponentTypes.triPath).Remove(triProfile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next

        If m_iPlacement = 0 Then
            triPath = triProfile.Components(EyeShapeComponentTypes.triPath).Add()

            ' The rectangle is centred on the profile origin; e.g. height 200, width 100 starts at
            ' (-100, 50) and returns there.
            triPath.SetStartPoint((-(m_dblCapHeight / 2)), m_dblCapWidth / 2)
            triPath.AddLineTo((m_dblCapHeight / 2), m_dblCapWidth / 2)
            triPath.AddLineTo((m_dblCapHeight / 2), (-(m_dblCapWidth / 2)))
            triPath.AddLineTo((-(m_dblCapHeight / 2)), (-(m_dblCapWidth / 2)))
            triPath.AddLineTo((-(m_dblCapHeight / 2)), m_dblCapWidth / 2)

            ' Cap type 2 chamfers the edges, type 3 rounds them, and other types keep square
            ' edges.
            If m_iCapType = 2 Then
                SetBevelChamfer(triExtrude)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(triExtrude)
            End If

            CreateHoles(objPart, dblB / 2, dblA / 2, m_dblCapHeight, m_dblCapWidth)
        Else
            ' Both sizes shrink by twice the offset, e.g. A=80, offset 5 gives 70; a zero or
            ' negative radius falls back to half of dblE.
            dblA = dblA - m_dblOffset * 2
            dblB = dblB - m_dblOffset * 2
            If dblR <= 0 Then dblR = dblE / 2

            If m_iCapType <> 2 Then
                triPath = triProfile.Components(EyeShapeComponentTypes.triPath).Add()

                ' Line from start point, to fillet start point
                If m_bTriangShape <> True Then ' Se non è uno shape triangolare procedere come di consueto
                    triPath.SetStartPoint(dblE, dblA)
                    triPath.AddLineTo(dblE, dblE)
                    triPath.AddLineTo(dblB, dblE)
                    triPath.AddLineTo(dblB, dblA)
                    triPath.AddLineTo(dblE, dblA)
                Else
                    triPath.SetStartPoint(dblE, dblA)
                    triPath.AddLineTo(dblE, dblE)
                    triPath.AddLineTo(dblB, dblE)
                    triPath.AddLineTo(dblE, dblA)
                End If

                ' Cap type 3 takes the fillet radius from m_dblChamferRound instead of dblR.
                If m_iCapType = 3 Then dblR = m_dblChamferRound

                triPath.AddFilletAt(2, dblR) ' Balk fillet recessed
            Else
                triPath = triProfile.Components(EyeShapeComponentTypes.triPath).Add()

                If m_bTriangShape <> True Then ' Se non è uno shape triangolare procedere come di consueto
                    triPath.SetStartPoint(dblE, dblA)
                    ' The (E, E) corner is cut by a segment m_dblChamferRound long on each leg,
                    ' e.g. E=10, chamfer 5 runs from (10, 15) to (15, 10); no fillet is added
                    ' here.
                    triPath.AddLineTo(dblE, dblE + m_dblChamferRound)
                    triPath.AddLineTo(dblE + m_dblChamferRound, dblE)
                    triPath.AddLineTo(dblB, dblE)
                    triPath.AddLineTo(dblB, dblA)
                    triPath.AddLineTo(dblE, dblA)
                Else
                    triPath.SetStartPoint(dblE, dblA)
                    triPath.AddLineTo(dblE, dblE + m_dblChamferRound)
                    triPath.AddLineTo(dblE + m_dblChamferRound, dblE)
                    triPath.AddLineTo(dblB, dblE)
                    triPath.AddLineTo(dblE, dblA)
                End If
            End If

        End If
        ' The extrude is updated before the part so the part picks up the new geometry.
        SetIShapeHandles(triExtrude)

        triExtrude.Update()
        triExtrude.ResetSizeBox()
        objPart.update()
    End Sub

End Class
