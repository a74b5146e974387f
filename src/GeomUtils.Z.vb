Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports CTTypes
Imports CTSharedTypes
Imports IronCADCOMInterop

Partial Module GeomUtils

    ''' <summary>
    ''' Builds or rebuilds a Z section extruded to dblLen; the profile spans dblA + dblC - dblSpess
    ''' across and dblB high.
    ''' </summary>
    Public Function CreateZ(ByVal Parent As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblC As Double, ByVal dblSpess As Double, ByVal dblLen As Double, ByVal dRadiusExt As Double, ByVal dRadiusInt As Double) As Object

        Dim History As Object
        Dim GeomZ As Object
        Dim ProfZ As Object
        Dim Path As Object
        Dim Path2 As Object
        Dim SizeBoxComponent As Object
        Dim AnchorBehavior As Object
        Dim r As Integer
        Dim bflag As Boolean
        bflag = True
        ' Default fillets are used only when both radii are negative; one negative radius alone
        ' still takes the given-radius branch.
        If (dRadiusInt < 0 And dRadiusExt < 0) Then
            bflag = False
        End If
        'Create History
        History = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
        History = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        ' Reusing the first shape means a second call reshapes the same part instead of adding
        ' another.
        If History.Shapes.Count = 0 Then
            GeomZ = History.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            GeomZ = History.Shapes.Item(1)
        End If

        'Initialize Sizebox
        Call InitializeSizebox(GeomZ, dblB, dblA + dblC - dblSpess, dblLen)


        'Set Shape Position
        Dim X As Double, Y As Double, Z As Double
        ' Only Z is kept; X and Y go to the origin.
        Call GetShapePosition(GeomZ, X, Y, Z)
        Call SetShapePosition(GeomZ, 0, 0, Z)

        'Lock Shape Position
        Call SetLockPosition(GeomZ)

        'Set Anchor Position
        Call SetShapeAnchorPosition(GeomZ, 0, 0, 0)

        'Set Shape Name
        GeomZ.name = "Steel"

        'Create Profiles
        ProfZ = GeomZ.Components(EyeShapeComponentTypes.triProfile).Item(1)
        Path = ProfZ.Profile
        Call SetShapePosition(Path, 0, 0, 0)

        ' The count is read once because every Remove shrinks the collection.
        Dim RootPathTotal As Integer = Path.Components(EyeShapeComponentTypes.triPath).Count

        'Remove any existing path
        For r = 1 To RootPathTotal
            ' Always removes Item(1), since the remaining paths shift down after each removal.
            Path.Components(EyeShapeComponentTypes.triPath).Remove(Path.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next
        'Create nuovo profule
        Path2 = Path.Components(EyeShapeComponentTypes.triPath).Add
        ' The profile closes back on this start point, so it spans x from -dblA + dblSpess to
        ' dblC. With A=60, C=50, S=5 that is 105, which matches the sizebox width.
        Path2.SetStartPoint(-dblA + dblSpess, dblB / 2)

        'Set Start Point
        Path2.AddLineTo(dblSpess, dblB / 2)  'baia



        'Set Path
        Path2.AddLineTo(dblSpess, -dblB / 2 + dblSpess)
        Path2.AddLineTo(dblC, -dblB / 2 + dblSpess)
        Path2.AddLineTo(dblC, -dblB / 2)

        'Set End Point
        Path2.AddLineTo(0, -dblB / 2)
        Path2.AddLineTo(0, dblB / 2 - dblSpess)
        Path2.AddLineTo(-dblA + dblSpess, dblB / 2 - dblSpess)
        Path2.AddLineTo(-dblA + dblSpess, dblB / 2)

        If bflag = False Then
            Path2.AddFilletAt(2, dblSpess / 2)
            Path2.AddFilletAt(4, dblSpess / 2)
            Path2.AddFilletAt(8, dblSpess / 2)
            Path2.AddFilletAt(10, dblSpess / 2)
        Else

            ' A positive external radius rounds corners 2 and 4; corners 8 and 10 get the internal
            ' radius only if it is also positive.
            If dRadiusExt > 0 Then
                'Add Fillet at pathID=2 with the external radius
                Path2.AddFilletAt(2, dRadiusExt)
                'Add Fillet at pathID=4 with the external radius
                Path2.AddFilletAt(4, dRadiusExt)

                If dRadiusInt > 0 Then
                    'Add Fillet at pathID=8 with the internal radius
                    Path2.AddFilletAt(8, dRadiusInt)
                    'Add Fillet at pathID=10 with the internal radius
                    Path2.AddFilletAt(10, dRadiusInt)
                End If
            ElseIf dRadiusInt > 0 Then
                'Add Fillet at pathID=6 with the internal radius
                Path2.AddFilletAt(6, dRadiusInt)
                'Add Fillet at pathID=8 with the internal radius
                Path2.AddFilletAt(8, dRadiusInt)
            End If


        End If

        'Create Sizebox
        SizeBoxComponent = GeomZ.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        SizeBoxComponent.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        SizeBoxComponent.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles

        If GeomZ.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            'Add Anchor Behavior
            AnchorBehavior = GeomZ.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            'Otherwise use it
            AnchorBehavior = GeomZ.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        'Set Anchor Behavior
        AnchorBehavior.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove


        'Update Shape
        GeomZ.Update()

        ' Runs after Update so the sizebox fits the rebuilt solid.
        GeomZ.ResetSizeBox()
        Return GeomZ
    End Function

End Module
