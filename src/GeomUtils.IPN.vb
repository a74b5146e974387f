' Builds or rebuilds an IPN-style steel beam as an extrude shape under the parent's history
' component, and returns that shape. The first existing shape is reused, so calling this again on
' the same parent redraws the profile in place. The size box gets width dblB, height dblH and
' length dblLen, the shape is placed and locked, and its profile path is cleared and redrawn. The
' flange, web and fillet dimensions come from dblA, dblE, dblR and dblR1. Moving is then disabled
' and the shape is updated.
Option Strict Off
Option Explicit On

Partial Module GeomUtils

#Region "CREATE IPN Section"

    Public Function CreateIPN(ByVal Parent As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblLen As Double) As Object

        '-- get the history component
        Dim comHistory As Object = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        comHistory = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        Dim ExtrudeShape As Object

        '-- get or create the extrude shape
        If comHistory.Shapes.Count = 0 Then
            ' A new extrude shape is added only when the history holds no shapes.
            ExtrudeShape = comHistory.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            ExtrudeShape = comHistory.Shapes.Item(1)
        End If

        '-- init the sizebox
        Utils.InitializeSizebox(ExtrudeShape, dblB, dblH, dblLen)

        '-- set position
        Dim dX As Double
        Dim dY As Double
        Dim dZ As Double
        ' X and Y are reset to zero, but the existing Z is read back and kept.
        Call Utils.GetShapePosition(ExtrudeShape, dX, dY, dZ)
        Call Utils.SetShapePosition(ExtrudeShape, 0, 0, dZ)
        Call Utils.SetLockPosition(ExtrudeShape)
        ' Uses the same (dblH, dblB, 0) offset that the profile position gets below.
        Call Utils.SetShapeAnchorPosition(ExtrudeShape, dblH, dblB, 0)

        ExtrudeShape.name = "Steel"

        '-- get the profile component
        Dim comProfile As Object
        comProfile = ExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        '-- get the profile        
        Dim Profile As Object
        Profile = comProfile.Profile

        '-- set the profile position
        Call Utils.SetShapePosition(Profile, dblH, dblB, 0)

        '-- remove line from profile
        Dim ii As Integer
        ' The count is read once when the loop starts, and each pass removes Item(1), so every
        ' existing path is cleared. Removing Item(ii) instead would skip entries as the collection
        ' shrinks.
        For ii = 1 To Profile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            Profile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(Profile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next ii

        '-- create temp variables
        Dim E As Double
        Dim F As Double

        ' E is the flange thickness at the outer edge and F is the thickness where the flange
        ' meets the web. For example, with B=100, A=8 and dblE=10: E = 10 - 25*0.14 = 6.5, and F =
        ' 6.5 + 46*0.14 = 12.94.
        E = dblE - (dblB / 4 * 0.14)
        F = E + ((dblB / 2) - (dblA / 2)) * 0.14

        '-- create IPN
        Dim profPath As Object
        profPath = Profile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' The closed outline is symmetric about the origin. It runs across the top, down the right
        ' flange and web side, along the bottom, and back up the left side to the start point.
        profPath.SetStartPoint(-dblB / 2, dblH / 2)
        profPath.AddLineTo(dblB / 2, dblH / 2)
        profPath.AddLineTo(dblB / 2, dblH / 2 - E)
        profPath.AddLineTo(dblA / 2, dblH / 2 - (0 + F))
        profPath.AddLineTo(dblA / 2, -dblH / 2 + (0 + F))
        profPath.AddLineTo(dblB / 2, -dblH / 2 + E)
        profPath.AddLineTo(dblB / 2, -dblH / 2)
        profPath.AddLineTo(-dblB / 2, -dblH / 2)

        profPath.AddLineTo(-dblB / 2, -dblH / 2 + E)
        profPath.AddLineTo(-dblA / 2, -dblH / 2 + (0 + F))
        profPath.AddLineTo(-dblA / 2, dblH / 2 - (0 + F))
        profPath.AddLineTo(-dblB / 2, dblH / 2 - E)
        profPath.AddLineTo(-dblB / 2, dblH / 2)
        ' Fillets go on odd path positions on each side. The outer two on each side get dblR1 and
        ' the middle two get dblR.
        profPath.AddFilletAt(3, dblR1)
        profPath.AddFilletAt(5, dblR)
        profPath.AddFilletAt(7, dblR)
        profPath.AddFilletAt(9, dblR1)

        profPath.AddFilletAt(13, dblR1)
        profPath.AddFilletAt(15, dblR)
        profPath.AddFilletAt(17, dblR)
        profPath.AddFilletAt(19, dblR1)




        '-- get the size box
        Dim comSizebox As Object
        comSizebox = ExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

        '-- hide handle and disable move
        comSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        comSizebox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles

        Dim comMotionBehavior As Object
        ' An existing behavior component is reused, so repeated calls do not add more.
        If ExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            comMotionBehavior = ExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            comMotionBehavior = ExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        comMotionBehavior.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove

        '-- update
        ExtrudeShape.Update()
        ExtrudeShape.ResetSizeBox()

        Return ExtrudeShape

    End Function

#End Region


End Module
