' Builds or reuses an extruded steel part whose profile is an L section with legs dblA along Y and
' dblB along X, thickness dblSpess and length dblLen. The part is taken from the parent's first
' history component, moved to the XY origin keeping its Z, and locked. Its profile is then redrawn
' and filleted, and its size box and move behaviour are set before it is updated and returned.
Imports IronCADCOMInterop
Imports IriUtils

Partial Module GeomUtils
#Region "AGGIUNTE PER L'UTILIZZO CON ICADPLUS+ "
    Public Function CreateLF(ByVal Parent As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblSpess As Double, ByVal dblLen As Double, _
                                             ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)
        '
        Dim chTriPart
        Dim bFillet As Boolean = True
        Dim chTriTemp
        Dim chTriProfile
        Dim Prf

        ' Fillets default to dblSpess / 2 only when both radii are negative; zero with -1 keeps
        ' bFillet True but adds no fillet.
        If dRadiusInt < 0 And dRadiusExt < 0 Then
            bFillet = False
        End If

        chTriTemp = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
        '
        chTriTemp = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
        ' Reusing the first shape lets repeated calls edit the same part instead of stacking new
        ' ones.
        If chTriTemp.Shapes.Count = 0 Then
            chTriPart = chTriTemp.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            chTriPart = chTriTemp.Shapes.Item(1)
        End If
        '
        Call InitializeSizebox(chTriPart, dblB, dblA, dblLen)
        Dim xPos As Double, yPos As Double, zPos As Double
        Call GetShapePosition(chTriPart, xPos, yPos, zPos)
        Call SetShapePosition(chTriPart, 0, 0, zPos)
        Call SetLockPosition(chTriPart)
        '

        Call SetShapeAnchorPosition(chTriPart, 0, 0, 0)
        chTriPart.name = "Steel"

        Dim chTriProfileForm = chTriPart.Components(EyeShapeComponentTypes.triProfile).Item(1)
        '
        chTriProfile = chTriProfileForm.Profile
        Call SetShapePosition(chTriProfile, 0, 0, 0)
        '

        Dim i_Ctr As Integer
        ' Count is read once and Item(1) is removed on each pass, so every old path is cleared
        ' first.
        For i_Ctr = 1 To chTriProfile.Components(EyeShapeComponentTypes.triPath).Count
            chTriProfile.Components(EyeShapeComponentTypes.triPath).Remove(chTriProfile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next i_Ctr
        '
        Prf = chTriProfile.Components(EyeShapeComponentTypes.triPath).Add
        '
        Prf.SetStartPoint(0, dblA)
        ' The outline runs from the outer corner (0,0) along leg B, back along the thickness to
        ' the inner corner (dblSpess,dblSpess), up leg A, and closes at the start.
        Prf.AddLineTo(0, 0)
        Prf.AddLineTo(dblB, 0)
        Prf.AddLineTo(dblB, dblSpess)
        Prf.AddLineTo(dblSpess, dblSpess)
        Prf.AddLineTo(dblSpess, dblA)
        Prf.AddLineTo(0, dblA)
        ' For a thickness of 4, both corners get a radius of 2.
        If Not bFillet Then
            Prf.AddFilletAt(2, dblSpess / 2)
            Prf.AddFilletAt(6, dblSpess / 2)
        Else
            If dRadiusExt > 0 Then
                Prf.AddFilletAt(2, dRadiusExt)
                If dRadiusInt > 0 Then
                    Prf.AddFilletAt(6, dRadiusInt)
                End If
            ElseIf dRadiusInt > 0 Then
                ' The inner corner is index 5 here, but 6 when an outer fillet was added first.
                Prf.AddFilletAt(5, dRadiusInt)
            End If
        End If
        '
        Dim chTriSizeBox
        Dim chTriBehaviour

        chTriSizeBox = chTriPart.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        chTriSizeBox.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        chTriSizeBox.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles
        If chTriPart.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            chTriBehaviour = chTriPart.Components(EyeShapeComponentTypes.triUIBehavior).Add()
        Else
            chTriBehaviour = chTriPart.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        ' The user cannot drag the part.
        chTriBehaviour.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove
        ' The shape is rebuilt from the new profile before its size box is reset.
        chTriPart.Update()
        chTriPart.ResetSizeBox()
        Return chTriPart
    End Function
#End Region
End Module
