' Builds a steel H-section solid as an extruded shape inside the parent's first history component.
' The shape's default profile paths are replaced by one closed outline drawn from height, flange
' width, web thickness, flange thickness and fillet radius. The shape's position is fixed, its
' edit handles are set, and moving it is disabled. The shape is returned after it has been
' updated.
Partial Public Class IPRONewTrimExtend

#Region "Create Shapes"
    ''' <summary>
    ''' Parent must expose at least one history component. H is the total height, B the flange
    ''' width, A the web thickness, E the flange thickness, R the fillet radius, and Len the
    ''' extrusion length passed to the size box.
    ''' </summary>
    Private Function CreateCutHE(ByVal Parent As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblLen As Double) As Object

        'Crea il controller di HEA-HEB-HEM
        Dim ctrlHEAA As Object
        ctrlHEAA = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        Dim ShapeA As Object
        ShapeA = ctrlHEAA.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Utils.InitializeSizebox(ShapeA, dblB, dblH, dblLen)

#Region "Modify the drawing when there's a rotation"
        Dim dblPx As Double
        Dim dblPy As Double
        Dim dblPz As Double
        ' Only the Z coordinate read here is kept, so the shape moves to X=0, Y=0 at its current
        ' depth before its position is locked.
        Utils.GetShapePosition(ShapeA, dblPx, dblPy, dblPz)

        Utils.SetShapePosition(ShapeA, -0, -0, dblPz)
        Utils.SetLockPosition(ShapeA)
        ' The anchor uses the same (H, B, 0) offset that is applied to the profile below.
        Utils.SetShapeAnchorPosition(ShapeA, dblH, dblB, -0)
#End Region

        ShapeA.name = "Steel"

        Dim pathAx As Object
        pathAx = ShapeA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        Dim ProfileA As Object
        ProfileA = pathAx.Profile

        Utils.SetShapePosition(ProfileA, dblH, dblB, 0)

        Dim CtrlShapeA As Object

        Dim ProfileALen As Integer
        Dim iProfileA As Integer
        'Rimuove la copia inutile del profilo
        ProfileALen = ProfileA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
        ' The path count is taken before the loop and Item(1) is always removed, because the
        ' collection shrinks after each removal. If there are no paths, the loop is skipped.
        For iProfileA = 1 To ProfileALen
            ProfileA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(ProfileA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next

        'Crea un profilo identico per estrudere
        Dim pathB As Object
        pathB = ProfileA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' The outline is symmetric about the origin. With H=200, B=100, E=10 and A=6, the top
        ' flange runs from y=100 down to y=90, and the web spans x=±3 between y=90 and y=-90.
        pathB.SetStartPoint(-dblB / 2, dblH / 2)
        pathB.AddLineTo(dblB / 2, dblH / 2)
        pathB.AddLineTo(dblB / 2, dblH / 2 - dblE)
        pathB.AddLineTo(dblA / 2, dblH / 2 - dblE)
        pathB.AddLineTo(dblA / 2, -dblH / 2 + dblE)
        pathB.AddLineTo(dblB / 2, -dblH / 2 + dblE)
        pathB.AddLineTo(dblB / 2, -dblH / 2)
        pathB.AddLineTo(-dblB / 2, -dblH / 2)
        pathB.AddLineTo(-dblB / 2, -dblH / 2 + dblE)
        pathB.AddLineTo(-dblA / 2, -dblH / 2 + dblE)
        pathB.AddLineTo(-dblA / 2, dblH / 2 - dblE)
        pathB.AddLineTo(-dblB / 2, dblH / 2 - dblE)
        pathB.AddLineTo(-dblB / 2, dblH / 2)

        'Crea i raccordi
        pathB.AddFilletAt(4, dblR)
        pathB.AddFilletAt(6, dblR)
        pathB.AddFilletAt(12, dblR)
        pathB.AddFilletAt(14, dblR)

        'Componente per "bucare" la sagoma con il profilo

        Dim SweepShapeA As Object
        SweepShapeA = ShapeA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)

        SweepShapeA.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triActivatedEditHandles).Value = _
            IronCADCOMInterop.EyeActivatedEditHandles.triNoEditHandles

        Dim SBShapeA As Object
        SBShapeA = ShapeA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

        SBShapeA.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        SBShapeA.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = _
            IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles

        ' An existing UI behaviour component is reused, so the no-move setting never goes onto a
        ' second one.
        If ShapeA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            CtrlShapeA = ShapeA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            CtrlShapeA = ShapeA.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        CtrlShapeA.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = _
            IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove

        ' The update runs after every edit, so the size box is reset against the final geometry.
        ShapeA.Update()
        ShapeA.ResetSizeBox()

        Return ShapeA

    End Function

#End Region

End Class
