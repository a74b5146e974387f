' Builds a steel channel section as an extruded shape inside Parent's history. It reuses the first
' existing shape, or adds an extrude shape when the history is empty. It then sizes, positions and
' anchors that shape and rewrites its sketch as one closed outline whose inner flange faces slope
' at 0.08. Four corners are rounded, the sizebox handles and move behaviour are set, and the
' updated shape is returned.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports IronCADCOMInterop
Imports IronCADUtils
Imports System.Enum
Imports IPRO.modCOM
Imports IPRO.ProfilatiCommon
Imports IPROSteelsC.ProfilatiC
Imports IPRO.Constants
Imports IPRO.Common
Imports IPRO.ACHCommon
Imports IPRO.ProfileLibrary

Partial Module GeomUtils

    Function CreateUPN(ByVal Parent As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblLen As Double) As Object

        Dim objProfile As Object, objUIBehavior As Object

        Dim objHistory As Object, objPathCurve As Object
        Dim objSketchProfile As Object
        Dim objPath As Object
        Dim objSizebox As Object
        Dim sngX As Double
        Dim sngY As Double
        Dim sngZ As Double
        Dim dble1 As Double

        objHistory = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        objHistory = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        ' Reusing Item(1) lets a later call rebuild the same shape instead of stacking a new one
        ' in the history.
        If objHistory.Shapes.Count = 0 Then
            objProfile = objHistory.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            objProfile = objHistory.Shapes.Item(1)
        End If
        Call InitializeSizebox(objProfile, dblB, dblH, dblLen)
        ' Only the current Z is kept; X and Y are reset to zero on the next line.
        Call GetShapePosition(objProfile, sngX, sngY, sngZ)
        Call SetShapePosition(objProfile, 0, 0, sngZ)
        Call SetLockPosition(objProfile)
        Call SetShapeAnchorPosition(objProfile, dblH, dblB, 0)
        objProfile.name = "Steel"
        Dim dblElev As Double
        ' dblE is the flange thickness halfway along the flange, so dble1 is the thickness at the
        ' tip (x = B) and dblElev the thickness at the web (x = A). For example, with B=50, A=6
        ' and E=8.5, dble1 = 8.5 - 2 = 6.5 and dblElev = 6.5 + 44*0.08 = 10.02.
        dble1 = dblE - (dblB / 2) * 0.08
        dblElev = dble1 + ((dblB - dblA) * 0.08)

        objPathCurve = objProfile.Components(EyeShapeComponentTypes.triProfile).Item(1)

        'CHIUDERE IL PROFILO DELLA LAMIERA
        objSketchProfile = objPathCurve.Profile
        SetShapePosition(objSketchProfile, dblH, dblB, 0)
        ' Count is read once, and Item(1) is removed that many times, which empties every old path
        ' before the new outline is added.
        For r As Integer = 1 To objSketchProfile.Components(EyeShapeComponentTypes.triPath).Count
            objSketchProfile.Components(EyeShapeComponentTypes.triPath).Remove(objSketchProfile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next r

        ' The outline is traced clockwise from the top-left corner: top flange, its sloped inner
        ' face, the web face at x = A, the bottom flange, then back to the start to close it.
        objPath = objSketchProfile.Components(EyeShapeComponentTypes.triPath).Add
        objPath.SetStartPoint(0, dblH / 2)
        objPath.AddLineTo(dblB, dblH / 2)
        objPath.AddLineTo(dblB, dblH / 2 - dble1)
        objPath.AddLineTo(dblA, dblH / 2 - (0 + dblElev))
        objPath.AddLineTo(dblA, -dblH / 2 + (0 + dblElev))
        objPath.AddLineTo(dblB, -dblH / 2 + dble1)
        objPath.AddLineTo(dblB, -dblH / 2)
        objPath.AddLineTo(0, -dblH / 2)
        objPath.AddLineTo(0, dblH / 2)

        ' R1 and R are applied in mirrored pairs (3 with 9, 5 with 7), so the top and bottom
        ' flanges get the same radii.
        objPath.AddFilletAt(3, dblR1)
        objPath.AddFilletAt(5, dblR)
        objPath.AddFilletAt(7, dblR)
        objPath.AddFilletAt(9, dblR1)

        '*******************************************
        '*******************************************
        '**CREATE SHAPE VARIABLE
        '*******************************************
        '*******************************************
        objSizebox = objProfile.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        objSizebox.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        objSizebox.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles

        If objProfile.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            objUIBehavior = objProfile.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            objUIBehavior = objProfile.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        ' Move control is set to no-move.
        objUIBehavior.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove
        ' Update runs first so the new outline is applied before the sizebox is reset.
        objProfile.Update()
        objProfile.ResetSizeBox()

        CreateUPN = objProfile

    End Function


End Module
