' Builds a lipped C steel section as an extrusion under the given parent through IronCAD COM calls
' and returns that extrusion. It reuses the first shape in the parent's history when one exists,
' then sets its sizebox, position, anchor and name. It clears the profile's paths and redraws a
' single closed twelve-segment outline. Corner fillets are chosen from the two radius arguments,
' and they can only be added after the outline exists. Sizebox handles and move behaviour are then
' set, and the shape is updated last.
Partial Module GeomUtils

    Public Function CreateC(Parent As Object, dblA As Double, dblB As Double, dblC As Double, _
                                dblSpess As Double, dblLen As Double, _
                                dRadiusExt As Double, dRadiusInt As Double)
        ' Create a C-Profile given:
        ' dblA = Length of the flange
        ' dblB = Length of the web
        ' dblC = Length of the stiffener
        ' dblSpess = Profile Thickness
        ' dblLen = Length
        ' Stessa sezione dell ' U'
        Dim oHistory
        Dim oFeature
        Dim bFillet As Boolean = True
        ' Fillets are turned off only when both radii are negative; with an external radius of 0
        ' and an internal radius of -1, bFillet stays True but neither radius is above zero, so
        ' every corner stays sharp.
        If dRadiusInt < 0 And dRadiusExt < 0 Then bFillet = False
        oHistory = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ' Add veto to history
        oHistory = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ' Reusing Item(1) when the history already holds shapes lets a repeat call on the same
        ' parent redraw that extrusion rather than add another.
        If oHistory.Shapes.Count = 0 Then
            oFeature = oHistory.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            oFeature = oHistory.Shapes.Item(1)
        End If
        '...and standardize the sizebox
        Utils.InitializeSizebox(oFeature, dblB, dblA, dblLen)
        Dim lCenterX As Double, lCenterY, lCenterZ As Double
        Utils.GetShapePosition(oFeature, lCenterX, lCenterY, lCenterZ)
        ' Only X and Y are zeroed; Z keeps the value just read back.
        Utils.SetShapePosition(oFeature, 0, 0, lCenterZ)
        Utils.SetLockPosition(oFeature)
        Utils.SetShapeAnchorPosition(oFeature, 0, 0, 0)
        '...and standardize the name
        oFeature.name = "Steel"
        ' Get the profile
        Dim oProfile = oFeature.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        Dim oPath = oProfile.Profile
        ' Set a valid position before starting adding paths and lines
        Utils.SetShapePosition(oPath, 0, 0, 0)
        ' Remove existing path
        Dim nPaths As Integer = oPath.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
        ' nPaths is read once and Item(1) is removed on each pass, so the shrinking collection is
        ' emptied without skipping entries; with zero paths the loop does not run.
        For i As Integer = 1 To nPaths
            oPath.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(oPath.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next i
        Dim oLines = oPath.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' Draw a C
        ' Create lines
        oLines.SetStartPoint(dblA, dblB / 2 - dblC)
        oLines.AddLineTo(dblA, dblB / 2)  ' Stiffener
        oLines.AddLineTo(0, dblB / 2)   ' Top flange
        oLines.AddLineTo(0, (-dblB / 2))    ' Web
        oLines.AddLineTo(dblA, (-dblB / 2))    ' Bottom flange
        oLines.AddLineTo(dblA, -dblB / 2 + dblC)  ' Stiffener
        oLines.AddLineTo(dblA - dblSpess, -dblB / 2 + dblC)    ' Stiffener
        oLines.AddLineTo(dblA - dblSpess, -dblB / 2 + dblSpess)  ' Bottom flange
        oLines.AddLineTo(dblSpess, -dblB / 2 + dblSpess)      ' Web
        oLines.AddLineTo(dblSpess, dblB / 2 - dblSpess)      ' Top flange
        oLines.AddLineTo(dblA - dblSpess, dblB / 2 - dblSpess)  ' Stiffener
        oLines.AddLineTo(dblA - dblSpess, dblB / 2 - dblC)  ' Stiffener
        oLines.AddLineTo(dblA, dblB / 2 - dblC)  ' Stiffener

        ' Smooth edges 
        If bFillet = False Then
            ' When both radii are negative, all eight bends get half the thickness as radius, for
            ' example 1 for a thickness of 2.
            oLines.AddFilletAt(2, dblSpess / 2)
            oLines.AddFilletAt(4, dblSpess / 2)
            oLines.AddFilletAt(6, dblSpess / 2)
            oLines.AddFilletAt(8, dblSpess / 2)

            oLines.AddFilletAt(12, dblSpess / 2)
            oLines.AddFilletAt(14, dblSpess / 2)
            oLines.AddFilletAt(16, dblSpess / 2)
            oLines.AddFilletAt(18, dblSpess / 2)
        Else
            If dRadiusExt > 0 Then
                oLines.AddFilletAt(2, dRadiusExt)
                oLines.AddFilletAt(4, dRadiusExt)
                oLines.AddFilletAt(6, dRadiusExt)
                oLines.AddFilletAt(8, dRadiusExt)
                ' Here internal fillets are added only alongside the external ones; an internal
                ' radius of 0 or less leaves the inner bends sharp.
                If dRadiusInt > 0 Then
                    oLines.AddFilletAt(12, dRadiusInt)
                    oLines.AddFilletAt(14, dRadiusInt)
                    oLines.AddFilletAt(16, dRadiusInt)
                    oLines.AddFilletAt(18, dRadiusInt)
                End If
            Else
                If dRadiusInt > 0 Then
                    ' Without external fillets, the inner corners are addressed at indices four
                    ' lower than in the branch above, where four external fillets are added first.
                    oLines.AddFilletAt(8, dRadiusInt)
                    oLines.AddFilletAt(10, dRadiusInt)
                    oLines.AddFilletAt(12, dRadiusInt)
                    oLines.AddFilletAt(14, dRadiusInt)
                End If
            End If
        End If

        ' Disable Sizebox handles
        Dim oSizebox = oFeature.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        oSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        oSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles
        Dim oEye
        If oFeature.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            oEye = oFeature.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            oEye = oFeature.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        ' Move control is set to no movement, which fits the position lock applied earlier.
        oEye.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove

        ' Update runs after every profile and component edit, so the extrusion reflects them
        ' before the sizebox is reset and the shape is returned.
        oFeature.Update()
        oFeature.ResetSizeBox()
        Return oFeature

    End Function

End Module
