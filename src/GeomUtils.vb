' Builds a steel section on the parent: it reuses the history's first shape or adds an extrude,
' sizes and positions it, then redraws its profile as one closed filleted outline. Edit handles
' and moving are then switched off, and the shape is updated and returned.
Imports IronCADCOMInterop

Partial Module GeomUtils


    Public Function CreateHE(ByVal Parent As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblLen As Double)
        Dim oHist = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        Dim oHESteel, oPath, ohesweep, ohesizebox, ouibehavior

        ' Reusing the first shape means repeated calls rework one shape instead of stacking new
        ' ones.
        If oHist.Shapes.Count = 0 Then
            oHESteel = oHist.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            oHESteel = oHist.Shapes.Item(1)
        End If

        InitializeSizebox(oHESteel, dblB, dblH, dblLen)

        Dim x As Double, y As Double, z As Double
        ' Only z is kept; x and y go back to zero.
        GetShapePosition(oHESteel, x, y, z)
        SetShapePosition(oHESteel, 0, 0, z)
        SetLockPosition(oHESteel)
        SetShapeAnchorPosition(oHESteel, dblH, dblB, 0)

        oHESteel.name = "Steel"
        Dim oProf = oHESteel.Components(EyeShapeComponentTypes.triProfile).Item(1)
        Dim oProfile = oProf.Profile
        SetShapePosition(oProfile, dblH, dblB, 0)

        Dim i As Integer
        'Elimino il percorso dal profilo
        For i = 1 To oProfile.Components(EyeShapeComponentTypes.triPath).Count
            ' Count is read once and item 1 is removed each pass, so every old path is gone before
            ' the new one is added.
            oProfile.Components(EyeShapeComponentTypes.triPath).Remove(oProfile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next

        oPath = oProfile.Components(EyeShapeComponentTypes.triPath).Add
        ' The outline is symmetric about the origin; e.g. H=200, B=100, E=10, A=6 starts at
        ' (-50,100), steps in at y=90 to x=3 and runs down to y=-90.
        oPath.SetStartPoint(-dblB / 2, dblH / 2)
        oPath.AddLineTo(dblB / 2, dblH / 2)
        oPath.AddLineTo(dblB / 2, dblH / 2 - dblE)
        oPath.AddLineTo(dblA / 2, dblH / 2 - dblE)
        oPath.AddLineTo(dblA / 2, -dblH / 2 + dblE)
        oPath.AddLineTo(dblB / 2, -dblH / 2 + dblE)
        oPath.AddLineTo(dblB / 2, -dblH / 2)
        oPath.AddLineTo(-dblB / 2, -dblH / 2)
        oPath.AddLineTo(-dblB / 2, -dblH / 2 + dblE)
        oPath.AddLineTo(-dblA / 2, -dblH / 2 + dblE)
        oPath.AddLineTo(-dblA / 2, dblH / 2 - dblE)
        oPath.AddLineTo(-dblB / 2, dblH / 2 - dblE)
        oPath.AddLineTo(-dblB / 2, dblH / 2)
        ' One radius, dblR, is applied at four path indices.
        oPath.AddFilletAt(4, dblR)
        oPath.AddFilletAt(6, dblR)
        oPath.AddFilletAt(12, dblR)
        oPath.AddFilletAt(14, dblR)


        ohesweep = oHESteel.Components(EyeShapeComponentTypes.triSweep).Item(1)
        ohesweep.Variable(EyeSolidComponentVariables.triActivatedEditHandles).Value = EyeActivatedEditHandles.triNoEditHandles

        ohesizebox = oHESteel.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        ohesizebox.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        ohesizebox.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles

        ' An existing behaviour component is reused, otherwise one is added.
        If oHESteel.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            ouibehavior = oHESteel.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            ouibehavior = oHESteel.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        ouibehavior.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove

            ' Update comes before ResetSizeBox, so the box is reset after the rebuilt profile is
            ' applied.
            oHESteel.Update()
            oHESteel.ResetSizeBox()
            Return oHESteel
    End Function
End Module
