Imports IronCADCOMInterop.EyeShapeComponentTypes
Imports IronCADCOMInterop.EyeShapeTypes
Imports IronCADCOMInterop.EyeSolidComponentVariables
Imports IronCADCOMInterop.EyeActivatedEditHandles
Imports IronCADCOMInterop.EyeBehaviorComponentVariables
Imports IronCADCOMInterop.EyeMoveBehaviorTypes

Partial Public Class IPROSteelEndCap

#Region "Create cap for stel profiles (RettC)"
    ''' <summary>
    ''' Builds or rebuilds the cap on a rectangular tube. dblL and dblL1 are the outer sizes, dblS
    ''' the wall, and the radii are used only when known. Both radii negative means square corners.
    ''' </summary>
    Private Sub CreateCapRettCavo(ByVal objPart As Object, ByVal dblL As Double, ByVal dblL1 As Double, ByVal dRInt As Double, ByVal dRExt As Double, ByVal dblS As Double)
        'Creo un box, abbatto gli spigoli, nella faccia verso l'interno creo un buco, escruscio
        Dim objShaphist As Object
        Dim objShap As Object
        Dim objProfile As Object
        Dim objTriPath As Object

        Dim bShowCAP As Boolean = True

        'Caso quadro
        If dRInt < 0 And dRExt < 0 Then bShowCAP = False

        'Creo lo shape
        objShaphist = objPart.Components(triHistory).Item(1)
        ' Reuses the first shape when one exists, so running this again edits the same cap instead
        ' of adding another.
        If objShaphist.Shapes.Count = 0 Then
            objShap = objShaphist.Shapes(triExtrudeShape).Add()
        Else
            objShap = objShaphist.Shapes.Item(1)
        End If

        'Tolgo il lock di posizione
        UnlockPosition(objShap)

        'Setto le dimensioni
        InitializeSizebox(objShap, dblL, dblL1, m_dblThickness)

        'Setto la posizione
        SetShapePosition(objShap, 0, 0, 0)
        SetShapeAnchorPosition(objShap, 0, 0, 0)
        ' Resets the rotation before the conditional flip, so a rebuild never stacks a second 180°
        ' turn.
        SetShapeRotation(objShap, 0, 0, 0, 0)
        'Ruoto lo shape se ho un cap in una end-face
        If (m_iEndFound = 0 And m_iPlacement = 0) Or (m_iEndFound = 1 And m_iPlacement = 1) Then
            ' Flips about X for end 0 on top or end 1 inside, so the thickness extrudes to the
            ' other side of the face.
            SetShapeRotation(objShap, 1, 0, 0, 180)
        End If

        'Setto il lock di posizione
        SetLockPosition(objShap)

        'Setto il nome
        objShap.name = "SteelCap"

        'Prendo il profilo
        objProfile = objShap.Components(triProfile).Item(1)
        objTriPath = objProfile.Profile

        'Metto il profile nell'origine
        SetShapePosition(objTriPath, 0, 0, 0)

        Dim iPaths As Integer
        Dim ii As Integer

        'Cancello i vecchi path
        iPaths = objTriPath.Components(triPath).Count
        ' Always removes Item(1) because the collection shrinks. The count is read first, and an
        ' empty profile runs zero times.
        For ii = 1 To iPaths
            objTriPath.Components(triPath).Remove(objTriPath.Components(triPath).Item(1))
        Next

        'Tolgo eventuali chiampher precedenti
        ClearBevels(objShap)

        Dim objTriSubPath As Object
        Dim dblDeltaFillet As Double
        'Aggiungo un path
        If m_iPlacement = 0 Then

            ' The default outer fillet is 1.5 × wall, so S = 4 gives 6.
            dblDeltaFillet = dblS * 1.5
            'Se il valore del raggio esterno è gia noto lo uso
            If bShowCAP And dRExt > 0 Then
                dblDeltaFillet = dRExt
            End If

            'PLACEMENT ONTOP
            dblL1 = m_dblCapHeight
            ' On top, the cap's own width and height replace the tube sizes passed in.
            dblL = m_dblCapWidth
            objTriSubPath = objTriPath.Components(triPath).Add()
            objTriSubPath.SetStartPoint(-dblL / 2, dblL1 / 2)
            objTriSubPath.AddLineTo(dblL / 2, dblL1 / 2)
            objTriSubPath.AddLineTo(dblL / 2, -dblL1 / 2)
            objTriSubPath.AddLineTo(-dblL / 2, -dblL1 / 2)
            objTriSubPath.AddLineTo(-dblL / 2, dblL1 / 2)

            'nell'ontop il raggio esterno è minore
            If m_iCapType = 0 Then
                ' Fillets go only on cap type 0 when on top, one at each corner of the four-line
                ' rectangle.
                objTriSubPath.AddFilletAt(1, dblDeltaFillet)
                objTriSubPath.AddFilletAt(3, dblDeltaFillet)
                objTriSubPath.AddFilletAt(5, dblDeltaFillet)
                objTriSubPath.AddFilletAt(7, dblDeltaFillet)
            End If

            CreateHoles(objPart, 0, 0, m_dblCapWidth, m_dblCapHeight)
        Else

            ' The default inner fillet is 1.5S − S = 0.5S, so S = 4 gives 2.
            dblDeltaFillet = (dblS * 1.5) - dblS
            'Se il valore del raggio interno è gia noto lo uso
            If bShowCAP And dRInt > 0 Then
                dblDeltaFillet = dRInt
            End If

            'PLACEMENT INSIDE
            dblL -= m_dblOffset * 2
            dblL1 -= m_dblOffset * 2
            objTriSubPath = objTriPath.Components(triPath).Add()
            ' With L = 100, offset 1 and S = 4, x runs from −45 to 45: the offset and the wall
            ' come off each side.
            objTriSubPath.SetStartPoint(-(dblL / 2) + dblS, dblL1 / 2 - dblS)
            objTriSubPath.AddLineTo(dblL / 2 - dblS, dblL1 / 2 - dblS)
            objTriSubPath.AddLineTo(dblL / 2 - dblS, -(dblL1 / 2) + dblS)
            objTriSubPath.AddLineTo(-(dblL / 2) + dblS, -(dblL1 / 2) + dblS)
            objTriSubPath.AddLineTo(-(dblL / 2) + dblS, dblL1 / 2 - dblS)
            ' Inside, both type 0 and type 1 get fillets.
            If m_iCapType = 0 Or m_iCapType = 1 Then
                objTriSubPath.AddFilletAt(1, dblDeltaFillet)
                objTriSubPath.AddFilletAt(3, dblDeltaFillet)
                objTriSubPath.AddFilletAt(5, dblDeltaFillet)
                objTriSubPath.AddFilletAt(7, dblDeltaFillet)
            End If
        End If

        ' Bevels come after the profile. ClearBevels above stops a rebuild from stacking them.
        If m_iCapType = 2 Then
            SetBevelChamfer(objShap)
        ElseIf m_iCapType = 3 Then
            SetBevelRound(objShap)
        End If


        'Set the handles in order to do not activate any UI behaviour
        SetIShapeHandles(objShap)

        'Aggiorno
        objShap.Update()
        objShap.ResetSizeBox()
        objPart.update()
    End Sub
#End Region

#Region "Create cap for steel tubul"
    ''' <summary>
    ''' Builds the cap on a round tube. dblD is the outer diameter and dblS the wall. On top gives a
    ''' rectangle; inside gives a circle.
    ''' </summary>
    Private Sub CreateCapTubo(ByVal objPart As Object, ByVal dblD As Double, ByVal dblS As Double)
        'Creo un cilindro, abbatto gli spigoli, nella faccia verso l'interno creo un buco, escruscio
        Dim objShaphist As Object
        Dim objShap As Object
        Dim objProfile As Object
        Dim objPath As Object
        Dim objTriSubPath As Object

        'Creo lo shape
        objShaphist = objPart.Components(triHistory).Item(1)
        objShaphist = objPart.Components(triHistory).Item(1)
        If objShaphist.Shapes.Count = 0 Then
            objShap = objShaphist.Shapes(triExtrudeShape).Add()
        Else
            objShap = objShaphist.Shapes.Item(1)
        End If

        'Tolgo il lock di posizione
        UnlockPosition(objShap)

        'Setto le dimensioni
        InitializeSizebox(objShap, dblD, dblD, m_dblThickness)

        'Setto la posizione
        SetShapePosition(objShap, 0, 0, 0)
        SetShapeRotation(objShap, 0, 0, 0, 0)
        ' Rotation is reset before the conditional flip, as in the rectangular cap.
        SetShapeAnchorPosition(objShap, 0, 0, 0)
        'Ruoto lo shape se ho un cap in una end-face
        If (m_iEndFound = 0 And m_iPlacement = 0) Or (m_iEndFound = 1 And m_iPlacement = 1) Then
            SetShapeRotation(objShap, 1, 0, 0, 180)
        End If

        SetLockPosition(objShap)

        'Setto il nome
        objShap.name = "SteelCap"

        'Prendo il profilo
        objProfile = objShap.Components(triProfile).Item(1)

        objPath = objProfile.Profile

        'Metto il profile nell'origine
        SetShapePosition(objPath, 0, 0, 0)

        Dim iPaths As Integer
        Dim ii As Integer

        'Cancello i vecchi path
        iPaths = objPath.Components(triPath).Count
        For ii = 1 To iPaths
            objPath.Components(triPath).Remove(objPath.Components(triPath).Item(1))
        Next

        'Tolgo eventuali chiampher precedenti
        ClearBevels(objShap)

        If m_iPlacement = 0 Then
            'PLACEMENT ONTOP
            objTriSubPath = objPath.Components(triPath).Add()
            ' Here x uses the cap height and y the width, the reverse of the rectangular cap.
            objTriSubPath.SetStartPoint(-m_dblCapHeight / 2, m_dblCapWidth / 2)
            objTriSubPath.AddLineTo(m_dblCapHeight / 2, m_dblCapWidth / 2)
            objTriSubPath.AddLineTo(m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objTriSubPath.AddLineTo(-m_dblCapHeight / 2, -m_dblCapWidth / 2)
            objTriSubPath.AddLineTo(-m_dblCapHeight / 2, m_dblCapWidth / 2)
            'Eventualmente metto il chamfer
            If m_iCapType = 2 Then
                SetBevelChamfer(objShap)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objShap)
            End If
            CreateHoles(objPart, 0, 0, m_dblCapHeight, m_dblCapWidth)
        Else
            'PLACEMENT INSIDE
            Dim dblRadius As Double = dblD / 2 - dblS
            ' With D = 60, S = 3 and offset 0.5, the radius is 26.5. A positive radius needs D/2 >
            ' S + offset.
            dblRadius -= m_dblOffset
            objTriSubPath = objPath.Components(triPath).Add
            objTriSubPath.AddEllipse(0, 0, dblRadius)
        End If

        'Set the handles in order to do not activate any UI behaviour
        SetIShapeHandles(objShap)

        'Aggiorno
        objShap.Update()
        objShap.ResetSizeBox()
        objPart.update()
    End Sub
#End Region

#Region "Handle management"
    ''' <summary>
    ''' Turns off edit handles and free movement. An existing UI behavior is reused, so repeated
    ''' calls never add more.
    ''' </summary>
    Private Sub SetIShapeHandles(ByVal objIShape As Object)
        Dim objtriSweep As Object
        Dim objTriUIBehavior As Object

        'Set the handles inactive
        objtriSweep = objIShape.Components(triSweep).Item(1)
        objtriSweep.Variable(triActivatedEditHandles).Value = triNoEditHandles

        'Set the UI behaviours
        If objIShape.Components(triUIBehavior).Count = 0 Then
            objTriUIBehavior = objIShape.Components(triUIBehavior).Add()
        Else
            objTriUIBehavior = objIShape.Components(triUIBehavior).Item(1)
        End If
        objTriUIBehavior.Variable(triMoveControl).Value = triNoMove
    End Sub
#End Region

End Class
