Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports IronCADCOMInterop
Imports System.Collections.Generic


Partial Public Class IPROSteelEndCap

    Private Sub CreateCapUPN(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double)

        '### Dichiarazione delle variabili
        Dim objSteelComponent As Object

        Dim objLastShape As Object
        Dim objShape As Object

        Dim objPath As Object

        Dim objHole As Object

        Dim dblE1 As Double
        Dim dblE2 As Double

        objSteelComponent = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)

        objLastShape = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)


        'If there shape is not present, creates the corresponding.
        If objLastShape.Shapes.Count = 0 Then
            objShape = objLastShape.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            objShape = objLastShape.Shapes.Item(1)
        End If

        ' The shape is unlocked to move it and locked again after rotation.
        UnlockPosition(objShape)

        InitializeSizebox(objShape, dblB, dblH, m_dblThickness)
        SetShapePosition(objShape, 0, 0, 0)

        If m_iPlacement = 0 Then
            SetShapeAnchorPosition(objShape, 0, 0, 0)
        Else
            SetShapeAnchorPosition(objShape, dblB / 2 - m_dblOffset, 0, 0)
        End If

        SetShapeRotation(objShape, 0, 0, 0, 0)

        ' And binds tighter than Or, so the plate flips 180 degrees about axis 1 only when end 0
        ' meets placement 0, or end 1 meets placement 1.
        If m_iEndFound = 0 And m_iPlacement = 0 Or m_iEndFound = 1 And m_iPlacement = 1 Then SetShapeRotation(objShape, 1, 0, 0, 180)

        SetLockPosition(objShape)

        objShape.name = "SteelCap"

        objPath = objShape.Components(EyeShapeComponentTypes.triProfile).Item(1)

        Dim ProfPart = objPath.Profile

        SetShapePosition(ProfPart, dblB / 2, 0, 0)

        Dim count As Integer = ProfPart.Components(EyeShapeComponentTypes.triPath).Count
        ' The count is read once and Item(1) is always removed, so every old path goes even as the
        ' indexes shift after each removal.
        For numOfChilds As Integer = 1 To count
            ProfPart.Components(EyeShapeComponentTypes.triPath).Remove(ProfPart.Components(EyeShapeComponentTypes.triPath).Item(CInt(1)))
        Next

        'Pulisce i raccordi..
        ClearBevels(objShape)

        If m_iPlacement = 0 Then

            objHole = ProfPart.Components(EyeShapeComponentTypes.triPath).Add

            ' The rectangle closes by returning to its start point; the cap height runs along X
            ' and the width along Y.
            objHole.SetStartPoint(-m_dblCapHeight / 2, m_dblCapWidth / 2)
            objHole.AddLineTo(m_dblCapHeight / 2, m_dblCapWidth / 2)
            objHole.AddLineTo(m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objHole.AddLineTo(-m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objHole.AddLineTo(-m_dblCapHeight / 2, m_dblCapWidth / 2)


            If m_iCapType = 2 Then
                SetBevelChamfer(objShape)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objShape)
            End If

            CreateHoles(objPart, dblB / 2, 0, m_dblCapHeight, m_dblCapWidth)
        Else

            ' dblH and dblB are passed ByVal, so trimming the offset from both sides changes only
            ' the local copies used for this outline.
            dblH -= m_dblOffset * 2
            dblB -= m_dblOffset * 2

            ' Worked example: dblE=10, dblB=100, dblA=6 gives dblE1 = 10 - 50*0.08 = 6 and dblE2 =
            ' 6 + 94*0.08 = 13.52.
            dblE1 = dblE - (dblB / 2) * 0.08
            dblE2 = dblE1 + ((dblB - dblA) * 0.08)


            If Not m_iCapType = 2 Then 'if is not chamfer type

                objHole = ProfPart.Components(EyeShapeComponentTypes.triPath).Add
                objHole.SetStartPoint(dblB, dblH / 2 - dblE1)
                objHole.AddLineTo(dblA, dblH / 2 - (0 + dblE2))
                objHole.AddLineTo(dblA, -dblH / 2 + (0 + dblE2))
                objHole.AddLineTo(dblB, -dblH / 2 + dblE1)
                objHole.AddLineTo(dblB, dblH / 2 - dblE1)

                ' The round type takes its radius from the user value instead of the section
                ' radius dblR.
                If m_iCapType = 3 Then dblR = m_dblChamferRound

                ' Fillet indexes follow the order the points are added above, so reordering those
                ' points moves the fillets to other corners.
                objHole.AddFilletAt(2, dblR)
                objHole.AddFilletAt(4, dblR)


            Else 'if is chamfer type

                'calculates the complement of angle, in the end our calculated point is dblE1(dblB,dblH / 2 - dblE1) and we must create a paralell line to add chamfer value m_dblChamferRound
                Dim dblComplementAngle As Double = CalcAngleBetweenTwoPoints(dblB, dblH / 2 - dblE1, dblA, dblH / 2 - (0 + dblE2))

                'incrementale value (x) based on cos angle
                Dim dblIncrementX As Double = System.Math.Abs(m_dblChamferRound * System.Math.Cos(dblComplementAngle))
                'incrementale value (y) based on sin angle
                Dim dblIncrementY As Double = System.Math.Abs(m_dblChamferRound * System.Math.Sin(dblComplementAngle))

                ' Six points: each inner corner at dblA is replaced by two points, cut back by
                ' m_dblChamferRound along the vertical edge and along the sloped edge.
                objHole = ProfPart.Components(EyeShapeComponentTypes.triPath).Add
                objHole.SetStartPoint(dblB, dblH / 2 - dblE1)
                objHole.AddLineTo(dblA + dblIncrementX, dblH / 2 - (0 + dblE2) + dblIncrementY)                     'second point is(dblA, dblH / 2 - (0 + dblE2)), we must move the point based on incrementale value
                objHole.AddLineTo(dblA, dblH / 2 - (0 + dblE2) - m_dblChamferRound)                                 'second point is(dblA, dblH / 2 - (0 + dblE2)), we must move the point based on incrementale value
                objHole.AddLineTo(dblA, -dblH / 2 + (0 + dblE2) + m_dblChamferRound)                                'third point is(dblA, -dblH / 2 + (0 + dblE2)), we must move the point based on incrementale value
                objHole.AddLineTo(dblA + dblIncrementX, -dblH / 2 + (0 + dblE2) - dblIncrementY)                    'third point is(dblA, -dblH / 2 + (0 + dblE2)), we must move the point based on incrementale value
                objHole.AddLineTo(dblB, -dblH / 2 + dblE1)                                                          'fourth point is (dblB, -dblH / 2 + dblE1) 
                objHole.AddLineTo(dblB, dblH / 2 - dblE1)                                                           'start point is (dblB, dblH / 2 - dblE1)

            End If

            RemoveHoles(objPart)

        End If

        'Aggiorna gli Handles dell'elemento
        SetIShapeHandles(objShape)

        objShape.Update()
        objShape.ResetSizeBox()

        objPart.update()

    End Sub

End Class
