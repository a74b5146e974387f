' Builds or reuses an IronCAD extrude shape under Parent and redraws its profile as one closed,
' symmetric, T-like outline sized from the given dimensions. It takes the first history component
' and either adds a new extrude or reuses the first existing shape. It sets the shape's size box
' to A by B by length, zeroes X and Y, locks it, and clears the sketch's old paths before drawing
' one new filleted path. The size box and move behavior are configured last, then Update and
' ResetSizeBox run and the volume is returned.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Reflection

Partial Module GeomUtils

    ''' <summary>
    ''' Crea una sagoma a T
    ''' </summary>
    Public Function CreateTArr(ByVal Parent As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblR2 As Double, ByVal dblF As Double, ByVal dblLen As Double)

        ' A non-positive F falls back to E, so the F-based values below then equal the E-based
        ' ones.
        If dblF <= 0 Then dblF = dblE

        Dim dblBi As Double
        Dim dblEi As Double
        Dim dblAi As Double
        Dim dblBe As Double
        Dim dblEe As Double
        Dim dblAe As Double

        Dim triPath
        Dim triSizeBox
        Dim triUIBehavior
        Dim triChildCP
        Dim triHistory
        Dim objVolume
        Dim objSketch

        triHistory = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        triHistory = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ' An empty history gets a new extrude; otherwise the first existing shape is reshaped, so
        ' repeated calls edit the same solid.
        If triHistory.Shapes.Count = 0 Then
            objVolume = triHistory.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            objVolume = triHistory.Shapes.Item(1)
        End If

        Utils.InitializeSizebox(objVolume, dblA, dblB, dblLen)

        Dim dblX As Double
        Dim dblY As Double
        Dim dblZ As Double
        Utils.GetShapePosition(objVolume, dblX, dblY, dblZ)
        ' Only X and Y are reset; the Z read just above is kept.
        Utils.SetShapePosition(objVolume, 0, 0, dblZ)
        Utils.SetLockPosition(objVolume)
        Utils.SetShapeAnchorPosition(objVolume, dblA, dblB, 0)
        objVolume.name = "Steel"

        triChildCP = objVolume.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        objSketch = triChildCP.Profile
        Utils.SetShapePosition(objSketch, dblA, dblB, 0)

        Dim iAnInt As Integer
        ' The upper bound is read once and each pass removes Item(1), so every path present at
        ' loop start is removed.
        For iAnInt = 1 To objSketch.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            objSketch.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(objSketch.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next

        'i=1 => a
        'i=2 => b
        'i=3 => e

        dblBi = dblE - dblB / 2 * 0.02
        ' Example with E=10, B=100: Bi = 10 - 1 = 9 and Be = 9 + 90*0.02 = 10.8.
        dblBe = dblBi + (dblB - dblE) * 0.02

        dblEi = dblE - dblA / 4 * 0.02

        ' Same taper applied to F: with F=10 and B=100, Ai=9 and Ae=10.8, which becomes a Y
        ' coordinate below.
        dblAi = dblF - dblB / 2 * 0.02
        dblAe = dblAi + (dblB - dblE) * 0.02

        ' Example with F=10, A=200: Ee = 10 - 1 = 9.
        dblEe = dblF - dblA / 4 * 0.02

        'add a new path and pick a start point
        triPath = objSketch.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' The outline runs from Y=B across width Bi, to half-width Be/2 at Y=Ae, out to A/2 at
        ' Y=Ee, down to Y=0, across the base, then mirrors back to the start.
        triPath.SetStartPoint(-dblBi / 2, dblB)  'punto di partenza
        triPath.AddLineTo(dblBi / 2, dblB) 'punto a larghezza massima
        triPath.AddLineTo(dblBe / 2, dblAe)
        triPath.AddLineTo(dblA / 2, dblEe)
        triPath.AddLineTo(dblA / 2, 0) 'punto minimo
        triPath.AddLineTo(-dblA / 2, 0)
        triPath.AddLineTo(-dblA / 2, dblEe)
        triPath.AddLineTo(-dblBe / 2, dblAe)
        triPath.AddLineTo(-dblBi / 2, dblB)
        ' The six-fillet branch needs both R1 and R2 positive; otherwise only R is applied, at two
        ' indices.
        If dblR1 > 0 And dblR2 > 0 Then
            triPath.AddFilletAt(1, dblR2)
            triPath.AddFilletAt(3, dblR2)
            triPath.AddFilletAt(5, dblR)
            triPath.AddFilletAt(7, dblR1)
            triPath.AddFilletAt(11, dblR1)
            triPath.AddFilletAt(13, dblR)
        Else
            triPath.AddFilletAt(3, dblR)
            triPath.AddFilletAt(9, dblR)
        End If

        triSizeBox = objVolume.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        triSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        triSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles

        If objVolume.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            triUIBehavior = objVolume.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            triUIBehavior = objVolume.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If

        ' No-move control plus the locked position above keeps the shape in place.
        triUIBehavior.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove

        objVolume.Update()
        objVolume.ResetSizeBox()
        CreateTArr = objVolume
    End Function

End Module
