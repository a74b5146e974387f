' Builds a T-section steel extrusion in the parent's first history component and returns the
' shape. The first existing shape is reused, or an extrude shape is added if there is none. The
' shape is sized and positioned, then its profile paths are replaced by one closed T outline.
' Size-box handles are then shown, moving is turned off, and the shape is rebuilt.
Imports System.Runtime.InteropServices
Imports IronCADCOMInterop
Imports IronCADCOMInterop.EyeShapeComponentTypes

Partial Module GeomUtils


#Region "AddShapes"
    '******************************************************************************
    'Name: CreateT
    'Type: Function
    'Purpose: Creates an T-shaped shape
    '******************************************************************************
    Public Function CreateT(ByVal Parent As Object, ByVal dblA As Double, ByVal dblB As Double, _
                     ByVal dblE As Double, ByVal dblR As Double, _
                     ByVal dblLen As Double) As Object

        Dim NewCADShape As Object
        '. CREATE A BOX
        Dim NewCADComp As Object
        Dim NewCADDoc As Object
        NewCADDoc = Parent.Components(triHistory).Item(1)
        NewCADDoc = Parent.Components(triHistory).Item(1)

        Dim NewCADPath As Object
        '. CREATE A BOX
        If NewCADDoc.Shapes.Count = 0 Then
            NewCADShape = NewCADDoc.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add

        Else
            NewCADShape = NewCADDoc.Shapes.Item(1)
        End If

        InitializeSizebox(NewCADShape, dblA, dblB, dblLen)

        Dim x As Double
        Dim y As Double
        Dim z As Double

        GetShapePosition(NewCADShape, x, y, z)
        ' Only z is kept from the current position, so the shape sits at x = 0, y = 0.
        SetShapePosition(NewCADShape, 0#, 0#, z)
        SetLockPosition(NewCADShape)
        SetShapeAnchorPosition(NewCADShape, dblA, dblB, 0#)

        NewCADShape.name = "Steel"
        NewCADComp = NewCADShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        Dim NewCADPrf = NewCADComp.Profile
        SetShapePosition(NewCADPrf, dblA, dblB, 0#)

        Dim numPaths As Integer
        numPaths = NewCADPrf.Components(triPath).Count
        ' numPaths is read before the loop and Item(1) is removed each pass, because the
        ' collection shrinks; with 2 paths, the first item is removed twice.
        For i = 1 To numPaths
            NewCADPrf.Components(triPath).Remove(NewCADPrf.Components(triPath).Item(1))
        Next
        NewCADPath = NewCADPrf.Components(triPath).Add
        ' Outline: a flange of width A between y = 0 and y = E, centred on x = 0, and a stem of
        ' width E up to y = B. With A = 100, B = 80 and E = 10, the stem spans x = -5 to 5.
        With NewCADPath
            .SetStartPoint(-dblE / 2, dblB)
            .AddLineTo(+dblE / 2, dblB)
            .AddLineTo(+dblE / 2, dblE)
            .AddLineTo(+dblA / 2, dblE)
            .AddLineTo(+dblA / 2, 0)
            .AddLineTo(-dblA / 2, 0)
            .AddLineTo(-dblA / 2, dblE)
            .AddLineTo(-dblE / 2, dblE)
            .AddLineTo(-dblE / 2, dblB)
            ' Fillets are applied only for a positive R; with zero or less, the corners stay
            ' sharp.
            If dblR > 0 Then
                .AddFilletAt(3, dblR)
                .AddFilletAt(9, dblR)
            End If
        End With

        ' Shows the size box as handles and leaves its height handles visible.
        With NewCADShape.Components(triSizeBox).Item(1)
            .Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
            .Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles
        End With
        Dim NewCADUIBehav As Object
        If NewCADShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            NewCADUIBehav = NewCADShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            NewCADUIBehav = NewCADShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        NewCADUIBehav.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove
        ' The shape is rebuilt from the new profile before its size box is reset.
        NewCADShape.Update()
        NewCADShape.ResetSizeBox()
        Return NewCADShape

    End Function

#End Region

End Module
