' Builds or rebuilds an extruded omega-shaped steel section inside a parent's history component
' through the IronCAD COM interface. A single function picks the extrude shape to work on, sizes
' and places it, and replaces its profile with one closed polyline computed from the section
' dimensions. It then fillets selected corners, sets size-box and move behaviour, updates the
' shape and returns it.
Imports System.Math
Imports IronCADCOMInterop

Partial Module GeomUtils

    ''' <summary>
    ''' dblA sets the profile's X extent, dblB the web height, dblC and dblD the upper and lower
    ''' flange lengths, dblSpess the thickness and dblLen the extrusion length. A negative radius
    ''' means "not given", and zero means no fillet.
    ''' </summary>
    Public Function CreateOmega(Parent As Object, dblA As Double, dblB As Double, dblC As Double, dblD As Double, dblSpess As Double, dblLen As Double, dRadiusExt As Double, dRadiusInt As Double)
        Dim _
            oCompHistory As Object,
            oCompProfile As Object,
            oShapeProfile As Object,
            oShapePath As Object,
            oShapeOmega As Object,
            oCompSizing As Object,
            oCompBehavior As Object
        Dim DrawingFillets As Boolean = True
        ' Fillets are disabled only when both radii are negative. In that case the default
        ' half-thickness fillets below are used instead.
        If dRadiusInt < 0 And dRadiusExt < 0 Then DrawingFillets = False
        '--- Build Temporary Shape
        oCompHistory = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
        oCompHistory = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
        ' Calling this again on the same parent reuses the first existing shape rather than adding
        ' a second extrude.
        If oCompHistory.Shapes.Count = 0 Then
            oShapeOmega = oCompHistory.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            oShapeOmega = oCompHistory.Shapes.Item(1)
        End If
        '--- Initialize size box ---
        InitializeSizebox(oShapeOmega, dblB, dblA, dblLen)
        Dim xPos As Double, yPos As Double, zPos As Double
        ' Only Z is kept. X and Y are forced to zero so the section sits on the parent's axis.
        GetShapePosition(oShapeOmega, xPos, yPos, zPos)
        SetShapePosition(oShapeOmega, 0, 0, zPos)
        SetLockPosition(oShapeOmega)
        SetShapeAnchorPosition(oShapeOmega, 0, 0, 0)
        oShapeOmega.name = "Steel"
        '--- Get SheetProfile ---
        oCompProfile = oShapeOmega.Components(EyeShapeComponentTypes.triProfile).Item(1)
        oShapeProfile = oCompProfile.Profile
        SetShapePosition(oShapeProfile, 0, 0, 0)
        ' The loop bound is read once at the start, and Item(1) is removed each pass, so every
        ' existing path is cleared before the new one is added.
        For j As Integer = 1 To oShapeProfile.Components(EyeShapeComponentTypes.triPath).Count
            oShapeProfile.Components(EyeShapeComponentTypes.triPath).Remove(oShapeProfile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next
        oShapePath = oShapeProfile.Components(EyeShapeComponentTypes.triPath).Add
        ' The polyline ends on its start point, closing the outline. For A=50, B=100, C=20, D=20,
        ' S=2 it runs (48,68), (48,50), (0,50), (0,-50), (48,-50), (48,-68), (50,-68), (50,-48),
        ' (2,-48), (2,48), (50,48), (50,68), back to (48,68).
        oShapePath.SetStartPoint((dblA - dblSpess), (dblB / 2 + dblC - dblSpess))
        oShapePath.AddLineTo((dblA - dblSpess), (dblB / 2))
        oShapePath.AddLineTo(0, (dblB / 2))
        oShapePath.AddLineTo(0, -(dblB / 2))
        oShapePath.AddLineTo((dblA - dblSpess), -(dblB / 2))
        oShapePath.AddLineTo((dblA - dblSpess), -(dblB / 2) - dblD + dblSpess)
        oShapePath.AddLineTo(dblA, -(dblB / 2) - dblD + dblSpess)
        oShapePath.AddLineTo(dblA, -(dblB / 2) + dblSpess)
        oShapePath.AddLineTo(dblSpess, -(dblB / 2) + dblSpess)
        oShapePath.AddLineTo(dblSpess, (dblB / 2) - dblSpess)
        oShapePath.AddLineTo(dblA, (dblB / 2) - dblSpess)
        oShapePath.AddLineTo(dblA, (dblB / 2 + dblC - dblSpess))
        oShapePath.AddLineTo((dblA - dblSpess), (dblB / 2 + dblC - dblSpess))
        If DrawingFillets = False Then
            oShapePath.AddFilletAt(2, dblSpess / 2)
            oShapePath.AddFilletAt(4, dblSpess / 2)
            oShapePath.AddFilletAt(6, dblSpess / 2)
            oShapePath.AddFilletAt(8, dblSpess / 2)
            oShapePath.AddFilletAt(12, dblSpess / 2)
            oShapePath.AddFilletAt(14, dblSpess / 2)
            oShapePath.AddFilletAt(16, dblSpess / 2)
            oShapePath.AddFilletAt(18, dblSpess / 2)
        Else
            ' Interior fillets at 12 to 18 are applied only when an exterior radius is also
            ' positive. With a non-positive exterior radius, the interior radius goes to 8, 10, 12
            ' and 14 instead.
            If dRadiusExt > 0 Then
                oShapePath.AddFilletAt(2, dRadiusExt)
                oShapePath.AddFilletAt(4, dRadiusExt)
                oShapePath.AddFilletAt(6, dRadiusExt)
                oShapePath.AddFilletAt(8, dRadiusExt)
                If dRadiusInt > 0 Then
                    oShapePath.AddFilletAt(12, dRadiusInt)
                    oShapePath.AddFilletAt(14, dRadiusInt)
                    oShapePath.AddFilletAt(16, dRadiusInt)
                    oShapePath.AddFilletAt(18, dRadiusInt)
                End If
            Else
                If dRadiusInt > 0 Then
                    oShapePath.AddFilletAt(8, dRadiusInt)
                    oShapePath.AddFilletAt(10, dRadiusInt)
                    oShapePath.AddFilletAt(12, dRadiusInt)
                    oShapePath.AddFilletAt(14, dRadiusInt)
                End If
            End If
        End If
        '----- Inizializze Behavior --
        oCompSizing = oShapeOmega.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        ' Zero leaves the height handles visible, and the display type shows handles on the size
        ' box.
        oCompSizing.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        oCompSizing.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles
        If oShapeOmega.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            oCompBehavior = oShapeOmega.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            oCompBehavior = oShapeOmega.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        ' Move control is set to no-move, which adds the behaviour component if the shape has
        ' none.
        oCompBehavior.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove
        'Force update
        oShapeOmega.Update()
        'Synthetize Size
        oShapeOmega.ResetSizeBox()
        ' Update rebuilds the geometry from the new path before ResetSizeBox fits the size box to
        ' it.
        Return oShapeOmega
    End Function

End Module
