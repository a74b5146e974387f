Imports IronCADCOMInterop

Partial Public Class IPROSteelEndCap

    ' Impostazioni
    ' 1 - Trov¢ estremit  : 0 = 1į, 1 = 2į
    ' 2 - Spessore
    ' 3 - Posizionamento  : 0 = Internal / 1 = External
    ' 4 - Anima Servizi   : 0 = Left / 1 = Right 
    ' 5 - Forature        : True / False
    ' 6 - Foro 1 Attivo   : True / False
    ' 7 - Foro 2 Attivo   : True / False
    ' 8 - Foro 3 Attivo   : True / False
    ' 9 - Foro 4 Attivo   : True / False

    ' Crea la geometria dell'estremitÓ
    Private Sub CreateHoles(ByVal objPart As Object, ByVal dOrgX As Double, ByVal dOrgY As Double, ByVal dLargX As Double, ByVal dAltY As Double)
        Dim dtyCap As Object
        Dim dtyHist As Object
        Dim dtyProfile As Object
        Dim dtySketch As Object
        Dim dtySweep As Object

        Dim ArrIndex As Integer
        Dim tmp As Object

        If m_bApplyHoles Then
            dtyHist = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)

            ' A history with only one shape has no hole feature yet, so one is created; otherwise
            ' shape 2 is reused as the hole feature.
            If dtyHist.Shapes.Count = 1 Then
                dtyCap = dtyHist.Shapes(EyeShapeTypes.triExtrudeShape).Add
            Else
                dtyCap = dtyHist.Shapes.Item(2)
            End If

            ' Put the shape for the end cap at the origin - keep the rotation zeroed out...

            Utils.UnlockPosition(dtyCap)
            Utils.InitializeSizebox(dtyCap, dLargX, dAltY, m_dblThickness)
            Utils.SetShapePosition(dtyCap, 0, 0, 0)
            Utils.SetShapeAnchorPosition(dtyCap, 0, 0, 0)
            Utils.SetShapeRotation(dtyCap, 0, 0, 0, 0)

            Debug.Print("Placement : " & m_iPlacement)
            Debug.Print("Side : " & m_iShapePos)
            Debug.Print("End  : " & m_iEndFound)

            ' Internal at the first end or external at the second end puts the cap from -thickness
            ' to 0; the other two cases keep it from 0 to thickness.
            If m_iPlacement = 0 Then
                If m_iEndFound = 0 Then
                    Utils.SetShapePosition(dtyCap, 0, 0, -m_dblThickness)
                End If
            Else
                If m_iEndFound = 1 Then
                    Utils.SetShapePosition(dtyCap, 0, 0, -m_dblThickness)
                End If
            End If

            dtyCap.name = "Holes"

            dtyProfile = dtyCap.Components(EyeShapeComponentTypes.triProfile).Item(1)

            '' if we do not do this, the profile of the end caps are randomly placed somehow on the shape...

            dtySketch = dtyProfile.Profile

            Utils.SetShapePosition(dtySketch, dOrgX, dOrgY, 0)
            Utils.SetShapeRotation(dtySketch, 0, 0, 0, 0)

            Dim iCount As Integer = dtySketch.Components(EyeShapeComponentTypes.triPath).Count

            ' destroy the original path...

            For ArrIndex = 1 To iCount

                ' Item(1) is removed each pass because the collection shrinks; iCount was read
                ' before the loop so every old path goes.
                dtySketch.Components(EyeShapeComponentTypes.triPath).Remove(dtySketch.Components(EyeShapeComponentTypes.triPath).Item(1))

            Next

            ' An error while adding a hole is ignored; holes already added stay and the shape is
            ' still updated.
            Try

                '' zero centered hole details 
                ' offsets are from opposing corners

                If m_bHole1_On = True Then

                    'point one - relative to a zeroed center
                    tmp = dtySketch.Components(EyeShapeComponentTypes.triPath).Add

                    ' Hole centres are measured from the sketch origin, DistA along X and DistB
                    ' along Y from the nearest corner. Example: width 100, height 60, DistA 10,
                    ' DistB 8 puts hole 1 at (40, 22) and hole 4 at (-40, -22).
                    tmp.SetStartPoint(dLargX / 2 - m_dblDistA, dAltY / 2 - m_dblDistB)
                    tmp.AddEllipse(0, 0, m_dblHoleDiam / 2)


                End If

                If m_bHole2_On = True Then
                    'point two
                    tmp = dtySketch.Components(EyeShapeComponentTypes.triPath).Add
                    tmp.SetStartPoint(-dLargX / 2 + m_dblDistA, dAltY / 2 - m_dblDistB)
                    tmp.AddEllipse(0, 0, m_dblHoleDiam / 2)


                End If


                If m_bHole3_On = True Then
                    'point three
                    tmp = dtySketch.Components(EyeShapeComponentTypes.triPath).Add
                    tmp.SetStartPoint(dLargX / 2 - m_dblDistA, -dAltY / 2 + m_dblDistB)
                    tmp.AddEllipse(0, 0, m_dblHoleDiam / 2)


                End If

                If m_bHole4_On = True Then
                    'point four
                    tmp = dtySketch.Components(EyeShapeComponentTypes.triPath).Add
                    tmp.SetStartPoint(-dLargX / 2 + m_dblDistA, -dAltY / 2 + m_dblDistB)
                    tmp.AddEllipse(0, 0, m_dblHoleDiam / 2)


                End If


            Catch ex As Exception

            End Try

            dtySweep = dtyCap.Components(EyeShapeComponentTypes.triSweep).Item(1)
            ' Subtract makes the extrude cut the holes through the plate rather than add material.
            dtySweep.Variable(EyeSolidComponentVariables.triOperationType).value = EyeShapeOperationTypes.triSubtract
            SetIShapeHandles(dtyCap)
            dtyCap.Update()
            dtyCap.ResetSizeBox()
        Else
            dtyHist = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)

            ' With only one shape there is no hole feature, so nothing is removed.
            If dtyHist.Shapes.Count > 1 Then
                dtyCap = dtyHist.Shapes.Item(2)
                dtyHist.Shapes.remove(dtyCap)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Takes the hole feature (history shape 2) off the part, as CreateHoles does with holes off.
    ''' </summary>
    Private Sub RemoveHoles(ByVal objPart As Object)
        Dim dtyHist As Object = objPart.Components(EyeShapeComponentTypes.triHistory).Item(1)
        If dtyHist.Shapes.Count > 1 Then
            dtyHist.Shapes.remove(dtyHist.Shapes.Item(2))
        End If
    End Sub

End Class
