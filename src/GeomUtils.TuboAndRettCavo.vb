' Builds two steel extrusions inside an IronCAD part: a round tube from outer diameter, wall
' thickness and length, and a hollow rectangle from width, height, corner radii, thickness and
' length. Both functions follow the same sequence. They reuse the part's first shape or add an
' extrude shape, then size, place and anchor it. Next they empty its profile and draw an outer and
' an inner closed path, so the extrusion is a hollow section. Last they configure the sizebox
' handles and the movement behaviour and rebuild the shape. Each function returns the shape object
' to the caller.
Imports System.Math
Imports CADUtils
Imports IRONCADLib.MathUtils.Geom

Partial Module GeomUtils

    ''' <summary>
    ''' Draws the tube section as two concentric circles, so the extrusion is a ring whose wall is
    ''' dblS thick.
    ''' </summary>
    Function CreateTubo(ByVal Parent As Object, ByVal dblD As Double, ByVal dblS As Double, ByVal dblLen As Double)
        'Disegno la sezione base
        Dim objShapeDoc As Object

        objShapeDoc = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        objShapeDoc = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        Dim ShapeDoc As Object
        ' An empty history gets a new extrude shape; otherwise the existing first shape is reused
        ' and redrawn.
        If objShapeDoc.Shapes.Count = 0 Then
            ShapeDoc = objShapeDoc.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add ''new one
        Else
            ShapeDoc = objShapeDoc.Shapes.Item(1)
        End If

        ' The sizebox is dblD wide, dblD deep and dblLen long, the tube's bounding box.
        Call Utils.InitializeSizebox(ShapeDoc, dblD, dblD, dblLen)
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        ' Only the current Z is kept; X and Y are reset to 0 before the position is locked.
        Call Utils.GetShapePosition(ShapeDoc, X, Y, Z)
        Call Utils.SetShapePosition(ShapeDoc, 0, 0, Z)
        Call Utils.SetLockPosition(ShapeDoc)

        ' The anchor sits at the centre of the dblD by dblD footprint, which is the axis of the
        ' tube.
        Call Utils.SetShapeAnchorPosition(ShapeDoc, dblD / 2, dblD / 2, 0)

        ''-----------------------
        ShapeDoc.name = "Steel"
        Dim ctComp As Object
        ctComp = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        Dim ctSchiera As Object
        ctSchiera = ctComp.Profile
        'Definizione del primo studio
        Call Utils.SetShapePosition(ctSchiera, dblD / 2, dblD / 2, 0)
        ' The upper bound is read once, so each pass removes the current first path and the
        ' profile ends with no paths at all.
        For i As Integer = 1 To ctSchiera.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            'Rimuovo l'eventuale studio presente
            ctSchiera.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(ctSchiera.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next i
        'Inserimento "profilo interno" a raggio fisso
        Dim Cerchio1 As Object
        ' The inner circle has radius dblD / 2 - dblS; for dblD = 60 and dblS = 3 that is 27
        ' against an outer 30, and it stays positive only while dblS is below dblD / 2.
        Cerchio1 = ctSchiera.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
        Cerchio1.SetStartPoint(0, 0)
        Cerchio1.AddEllipse(0, 0, dblD / 2 - dblS)

        'Inserimento "profilo esterno" a raggio fisso
        Dim Cerchio2 As Object
        Cerchio2 = ctSchiera.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
        Cerchio2.AddEllipse(0, 0, dblD / 2)

        Dim SizeboxComp As Object
        SizeboxComp = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        ' Height handles are left visible and the sizebox is shown as handles.
        SizeboxComp.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        SizeboxComp.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles
        Dim objBehavior As Object
        ' The UI behaviour component is created only if missing, then set so the part cannot be
        ' moved.
        If ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            objBehavior = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            objBehavior = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        objBehavior.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove
        ''Metto il pezzo sotto la mano altrimenti non sono
        ''in grado di aprirlo
        ShapeDoc.Update()
        ' The shape is rebuilt with the new profile before its sizebox is reset and it is
        ' returned.
        ShapeDoc.ResetSizeBox()

        Return (ShapeDoc)
    End Function

    ''' <summary>
    ''' Draws a hollow rectangle dblL by dblL1 with walls dblS thick, the corners rounded either by
    ''' a rule based on dblS or by the given radii.
    ''' </summary>
    Function CreateRettCavo(ByVal Parent As Object, ByVal dblL As Double, ByVal dblL1 As Double, ByVal dRInt As Double, ByVal dRExt As Double, ByVal dblS As Double, ByVal dblLen As Double)
        Dim objShapeDoc As Object
        Dim ShapeDoc As Object
        Dim bIs90 As Boolean
        Dim ctSecondProfileComp As Object
        Dim newProfile As Object
        Dim ctPath As Object

        bIs90 = True
        ' Corner mode: the automatic rounding is used only when both radii are negative; any zero
        ' or positive value selects the explicit radii.
        If dRInt < 0 And dRExt < 0 Then
            bIs90 = False
        End If
        objShapeDoc = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        objShapeDoc = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        If objShapeDoc.Shapes.Count = 0 Then
            ShapeDoc = objShapeDoc.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add ''new one
        Else
            ShapeDoc = objShapeDoc.Shapes.Item(1)
        End If

        Call Utils.InitializeSizebox(ShapeDoc, dblL, dblL1, dblLen)
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Call Utils.GetShapePosition(ShapeDoc, X, Y, Z)
        Call Utils.SetShapePosition(ShapeDoc, 0, 0, Z)
        Call Utils.SetLockPosition(ShapeDoc)
        ' Unlike the tube, the anchor is set at (dblL, dblL1, 0) rather than at the centre of the
        ' footprint.
        Call Utils.SetShapeAnchorPosition(ShapeDoc, dblL, dblL1, 0)


        ShapeDoc.name = "Steel"

        ctSecondProfileComp = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        newProfile = ctSecondProfileComp.Profile
        'Definizione del primo studio
        Call Utils.SetShapePosition(newProfile, dblL, dblL1, 0)
        ' Removes every existing path from the profile, as in CreateTubo.
        For i As Integer = 1 To newProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            'Rimuovo l'eventuale studio presente
            newProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(newProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next i

        ' Outer rectangle centred on the origin, closed by returning to its start point.
        ctPath = newProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
        ctPath.SetStartPoint(-dblL / 2, dblL1 / 2)

        ctPath.AddLineTo(dblL / 2, dblL1 / 2)

        ctPath.AddLineTo(dblL / 2, -dblL1 / 2)

        ctPath.AddLineTo(-dblL / 2, -dblL1 / 2)

        ctPath.AddLineTo(-dblL / 2, dblL1 / 2)
        ' The same four indexes, 1, 3, 5 and 7, receive a fillet on each path; in automatic mode
        ' the outer radius is 1.5 * dblS, so dblS = 4 gives 6.
        If Not bIs90 Then
            ctPath.AddFilletAt(1, dblS * 1.5)
            ctPath.AddFilletAt(3, dblS * 1.5)
            ctPath.AddFilletAt(5, dblS * 1.5)
            ctPath.AddFilletAt(7, dblS * 1.5)
        Else
            ' A zero or negative dRExt leaves the outer corners sharp; for example, dRInt = -1
            ' with dRExt = 5 rounds only the outer path.
            If dRExt > 0 Then
                ctPath.AddFilletAt(1, dRExt)
                ctPath.AddFilletAt(3, dRExt)
                ctPath.AddFilletAt(5, dRExt)
                ctPath.AddFilletAt(7, dRExt)
            End If
        End If
        ' The inner rectangle is inset by dblS on every side; for dblL = 100, dblL1 = 50 and dblS
        ' = 4 it measures 92 by 42.
        ctPath = newProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
        ctPath.SetStartPoint(-dblL / 2 + dblS, dblL1 / 2 - dblS)

        ctPath.AddLineTo(dblL / 2 - dblS, dblL1 / 2 - dblS)

        ctPath.AddLineTo(dblL / 2 - dblS, -dblL1 / 2 + dblS)

        ctPath.AddLineTo(-dblL / 2 + dblS, -dblL1 / 2 + dblS)

        ctPath.AddLineTo(-dblL / 2 + dblS, dblL1 / 2 - dblS)

        If Not bIs90 Then
            ' The inner radius 0.5 * dblS is smaller than the outer one by exactly dblS, so both
            ' arcs share a centre and the wall keeps thickness dblS through the corners.
            ctPath.AddFilletAt(1, dblS * 1.5 - dblS)
            ctPath.AddFilletAt(3, dblS * 1.5 - dblS)
            ctPath.AddFilletAt(5, dblS * 1.5 - dblS)
            ctPath.AddFilletAt(7, dblS * 1.5 - dblS)
        Else
            ' Inner corners are rounded only for a positive dRInt, independently of dRExt.
            If dRInt > 0 Then
                ctPath.AddFilletAt(1, (dRInt))
                ctPath.AddFilletAt(3, (dRInt))
                ctPath.AddFilletAt(5, (dRInt))
                ctPath.AddFilletAt(7, (dRInt))
            End If
        End If

        ' The finishing steps match CreateTubo: the sizebox shows handles, the part is locked
        ' against moving, and the shape is rebuilt and returned.
        Dim SizeboxComp As Object
        SizeboxComp = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        SizeboxComp.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        SizeboxComp.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles
        Dim objBehavior As Object
        If ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            objBehavior = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            objBehavior = ShapeDoc.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        objBehavior.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove
        ''Metto il pezzo sotto la mano altrimenti non sono
        ''in grado di aprirlo
        ShapeDoc.Update()
        ShapeDoc.ResetSizeBox()

        Return (ShapeDoc)
    End Function

End Module
