' Builds an extruded L-section shape, or reshapes the first existing one, under Parent's first
' history component, and returns it. The legs are dblB and dblA long, dblE thick, with fillets
' dblR and dblR1, and the dimensions plus dblLen go to InitializeSizebox. The function first
' positions and locks the shape, then replaces its profile paths with one closed path. It then
' sets the sizebox display and the no-move behavior, and finally updates the shape.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Windows
Imports IronCADCOMInterop

Partial Module GeomUtils
#Region "Profili Sagomati"
    '################################
    'Creazione Profili SAGOMATI
    '################################
    Function CreateL(ByVal Parent As Object, ByVal dblB As Double, ByVal dblA As Double, _
    ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblLen As Double) As Object
        Dim TriHistory As Object
        Dim ShapeProfilato, Shape As Object
        Dim i As Integer
        Dim profili As Object
        Dim zpos As Double
        Dim tmpBehavior As Object


        TriHistory = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        TriHistory = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        'Create Shape using sizebox. 
        If TriHistory.Shapes.Count = 0 Then
            ' A new extrude shape is added only when the history is empty; otherwise the first
            ' shape is reused, so calling again on the same Parent rewrites its profile instead of
            ' adding a second shape.
            Shape = TriHistory.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            Shape = TriHistory.Shapes.Item(1)
        End If


        InitializeSizebox(Shape, dblA, dblB, dblLen)

        'Set Z pos and Lock pos on all axis but Z, so Z is not updated by resize.
        Dim x, y As Double
        GetShapePosition(Shape, x, y, zpos)
        SetShapePosition(Shape, 0, 0, zpos)
        SetLockPosition(Shape)
        SetShapeAnchorPosition(Shape, dblA, dblB, 0)
        Shape.name = "Steel"

        With Shape
            ShapeProfilato = .Components(EyeShapeComponentTypes.triProfile).Item(1)

            Dim p As Object
            p = ShapeProfilato.Profile

            'Initialize position
            SetShapePosition(p, dblA, dblB, 0)

            'Remove default paths
            For i = 1 To p.Components(EyeShapeComponentTypes.triPath).Count
                ' Count is read once when the loop starts, and Item(1) is removed each pass, so
                ' every default path goes even as the collection shrinks.
                p.Components(EyeShapeComponentTypes.triPath).Remove(p.Components(EyeShapeComponentTypes.triPath).Item(1))
            Next

            profili = p.Components(EyeShapeComponentTypes.triPath).Add

            ' The closed outline runs (0,A) to (E,A) to (E,E) to (B,E) to (B,0) to (0,0) and back
            ' to (0,A). For example, B=50, A=40 and E=5 give legs of 50 and 40 that are each 5
            ' thick.
            profili.SetStartPoint(0, dblA)

            profili.AddLineTo(dblE, dblA)
            profili.AddLineTo(dblE, dblE)
            profili.AddLineTo(dblB, dblE)
            profili.AddLineTo(dblB, 0)
            profili.AddLineTo(0, 0)
            profili.AddLineTo(0, dblA)

            ' A positive dblR1 adds fillets at indices 2 and 6 with dblR1 and at index 4 with
            ' dblR; otherwise only index 3 gets dblR.
            If dblR1 > 0 Then
                profili.AddFilletAt(2, dblR1)
                profili.AddFilletAt(4, dblR)
                profili.AddFilletAt(6, dblR1)
            Else
                profili.AddFilletAt(3, dblR)
            End If


            Dim sb As Object = Shape.Components(EyeShapeComponentTypes.triSizeBox).Item(1)


            'Hide the top green height line
            sb.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
            'Make the dashed arrows show up
            sb.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles

            ' The behavior component is reused if one exists, so repeated calls don't stack
            ' duplicates.
            If Shape.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
                tmpBehavior = Shape.Components(EyeShapeComponentTypes.triUIBehavior).Add
            Else
                tmpBehavior = Shape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
            End If

            'Make the shape not move when resizing it
            tmpBehavior.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove

            'Update
            Shape.Update()
            Shape.ResetSizeBox()

        End With

        ' The returned shape is either the new one or the reused one.
        Return Shape
    End Function



#End Region


End Module
