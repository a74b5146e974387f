' Builds steel bar geometry in an IronCAD part through late-bound COM calls: a solid rectangular
' bar and a round bar, each as one extrude shape, plus a perimeter formula for a rectangular tube
' with rounded corners. CreateRett and CreateTondo follow the same sequence. They take the first
' shape in the part's history or add an extrude, set its sizebox, zero X and Y while keeping Z,
' then lock and anchor it. They then replace the profile paths with a new outline, show the
' sizebox handles, forbid moving, and finally update and reset the sizebox to the new geometry.
Imports IronCADCOMInterop

Partial Module GeomUtils

#Region "Rectangle"
    ''' <summary>
    ''' Sums four straight sides, each shortened by two corner radii, and four quarter arcs of that
    ''' radius. Example: L=100, L1=50, radius 5 gives (90·2)+(40·2)=260 plus 2π·5≈31.42, about
    ''' 291.42.
    ''' </summary>
    Public Function GetPerimeterRettCavo(dblL As Double, dblL1 As Double, dRInt As Double, dRExt As Double, dblS As Double) As Double
        Dim bVuoto As Boolean = True
        Dim dblRMedio As Double = dRExt

        ' When either radius is zero or negative, the corner radius becomes 1.5 times the
        ' thickness dblS. For example, dblS=4 gives a radius of 6.
        If (dRInt <= 0 Or dRExt <= 0) Then
            dblRMedio = dblS * 1.5
        End If

        'Perimetro 2 LATI L - 2 LATI LATO
        Dim dperimeter As Double = ((dblL - (dblRMedio * 2)) * 2) + ((dblL1 - (dblRMedio * 2)) * 2)

        'Perimetro 4 Quarti di raggio 'dblRMedio'
        Dim dCirc As Double = (2 * Math.PI * dblRMedio) * 90 / 360
        ' Four quarter arcs add up to one full circle, 2π·r.
        dperimeter += (dCirc * 4)

        Return dperimeter

    End Function
    ''' <summary>
    ''' Returns the extrude shape as Object, so callers can keep editing the same shape.
    ''' </summary>
    Public Function CreateRett(Parent As Object, dblL As Double, dblS As Double, dblLen As Double)
        'Part 'Parent' deve essere un part.
        'dblL, dblS and dblLen misurati in mm

        'Shape del Rettangolo
        Dim ShHist As Object = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ShHist = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        Dim Shps As Object

        ' A part that already has a shape gets it reshaped, so calling this again does not stack a
        ' second extrude.
        If ShHist.Shapes.Count = 0 Then
            Shps = ShHist.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            Shps = ShHist.Shapes.Item(1)
        End If

        'Inizializzazione SizeBox
        InitializeSizebox(Shps, dblL, dblS, dblLen)

        ' Inizializzo correttamente le quote

        Dim dblPositionX, dblPositionY, dblPositionZ As Double

        ' The current position is read only to keep its Z, while X and Y are forced to 0 on the
        ' next line.
        GetShapePosition(Shps, dblPositionX, dblPositionY, dblPositionZ)
        SetShapePosition(Shps, 0, 0, dblPositionZ)
        SetLockPosition(Shps)
        SetShapeAnchorPosition(Shps, dblL, dblS, 0)

        Shps.name = "Steel"

        Dim Prfs As Object = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        Dim disegno As Object = Prfs.Profile

        SetShapePosition(disegno, dblL, dblS, 0)

        ' The upper bound is evaluated once, and Item(1) is removed every pass. Shifting indices
        ' therefore cannot skip paths, and every old path is cleared before the new outline is
        ' drawn.
        For i As Integer = 1 To disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next

        Dim tratto As Object = disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' Draws a closed rectangle centred on the profile origin, ending back at the start corner.
        ' Example: dblL=40, dblS=10 gives corners at (±20, ±5).
        tratto.SetStartPoint(-(dblL / 2), (dblS / 2))
        tratto.AddLineTo((dblL / 2), (dblS / 2))
        tratto.AddLineTo((dblL / 2), -(dblS / 2))
        tratto.AddLineTo(-(dblL / 2), -(dblS / 2))
        tratto.AddLineTo(-(dblL / 2), (dblS / 2))

        Dim sizeboxComponent As Object = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        ' A value of 0 keeps the height handles visible.
        sizeboxComponent.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        sizeboxComponent.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles

        Dim posTodisable As Object
        ' The behaviour component is created only if missing, so the no-move setting applies to
        ' either a new or a reused shape.
        If Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            posTodisable = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            posTodisable = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        posTodisable.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove

        ' Update rebuilds the geometry first so that ResetSizeBox fits the box to the new outline
        ' rather than the old one.
        Shps.Update()

        'Reset the sizebox to the current box
        Shps.ResetSizeBox()

        CreateRett = Shps

    End Function

#End Region


#Region "Tondo"
    ''' <summary>
    ''' Same sequence as CreateRett, with the diameter used for both width and height, and the
    ''' anchor and profile offset at half the diameter.
    ''' </summary>
    Public Function CreateTondo(ByVal Parent As Object, dblD As Double, dblLen As Double)
        'Part 'Parent' deve essere un part.
        'dblD e dblLen misurati in mm

        'Shape del Tondo
        Dim ShHist As Object = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ShHist = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        Dim Shps As Object

        If ShHist.Shapes.Count = 0 Then
            Shps = ShHist.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            Shps = ShHist.Shapes.Item(1)
        End If

        'Inizializzazione SizeBox
        InitializeSizebox(Shps, dblD, dblD, dblLen)

        ' Inizializzo correttamente le quote

        Dim dblPositionX, dblPositionY, dblPositionZ As Double

        GetShapePosition(Shps, dblPositionX, dblPositionY, dblPositionZ)
        SetShapePosition(Shps, 0, 0, dblPositionZ)
        SetLockPosition(Shps)
        SetShapeAnchorPosition(Shps, dblD / 2, dblD / 2, 0)

        Shps.name = "Steel"

        Dim Prfs As Object = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        Dim disegno As Object = Prfs.Profile

        SetShapePosition(disegno, dblD / 2, dblD / 2, 0)

        For i As Integer = 1 To disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next

        Dim tratto As Object = disegno.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        tratto.SetStartPoint(0, 0)
        ' An ellipse with a single radius of dblD/2 at the origin is a circle of diameter dblD.
        ' For example, D=20 gives radius 10.
        tratto.AddEllipse(0, 0, dblD / 2)

        Dim sizeboxComponent As Object = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        sizeboxComponent.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        sizeboxComponent.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles

        Dim posTodisable As Object
        If Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            posTodisable = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            posTodisable = Shps.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        posTodisable.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove

        Shps.Update()

        'Reset the sizebox to the current box
        Shps.ResetSizeBox()

        ' Returns the shape as Object, as CreateRett does.
        CreateTondo = Shps

    End Function
#End Region

End Module
