' Builds and rebuilds IronCAD extrude shapes through late-bound COM calls: a channel section with
' rounded corners, and three cutting profiles (a rectangle drawn from the origin, a circle and a
' centred rectangle). Each function reaches the shape's first profile component, empties its
' paths, adds one new path, traces the outline and updates the shape. CreateUPE also creates or
' reuses the shape in the parent's history and sets its size box, position, lock, anchor, name and
' move behaviour. Every function returns the shape it worked on, so calling it again regenerates
' the same shape rather than adding another.
Partial Module GeomUtils
    Public Function CreateUPE(ByVal Parent As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblLen As Double) As Object
        Dim objHistory As Object
        Dim objFillet As Object
        Dim objPath As Object
        Dim objShape As Object
        Dim objSizeBox As Object
        Dim objBehavior As Object
        Dim objExtrude As Object

        objHistory = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        objHistory = Parent.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ' An empty history gets a new extrude shape; otherwise the first existing shape is reused
        ' and its geometry is redrawn below.
        If objHistory.Shapes.Count = 0 Then
            objShape = objHistory.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            objShape = objHistory.Shapes.Item(1)
        End If

        'Inizializzo il sizeboxz
        Utils.InitializeSizebox(objShape, dblB, dblH, dblLen)
        Dim x As Double
        Dim y As Double
        Dim z As Double
        ' The current z is read back so that only x and y are reset to the origin.
        Utils.GetShapePosition(objShape, x, y, z)
        Utils.SetShapePosition(objShape, 0, 0, z)
        Call Utils.SetLockPosition(objShape)
        Utils.SetShapeAnchorPosition(objShape, dblH, dblB, 0)
        objShape.name = "Steel"

        'Bisogna cancellare tutto quello gia' presente sull'oggetto vedi Path, Fillet
        'e poi ricrearlo
        Dim objProfile As Object
        objExtrude = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        objProfile = objExtrude.Profile
        Utils.SetShapePosition(objProfile, dblH, dblB, 0) 'per rendendolo all'origine UPE rispetto a sx inferiore
        Dim I As Integer
        ' The VB For bound is evaluated once, and each pass removes Item(1), so the loop empties
        ' the collection even though indexes shift after every removal.
        For I = 1 To objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            'Rimuovo i Path gia' presenti
            objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(objProfile.Components( _
                                            IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next

        'Aggiungo un Path per il contorno
        objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' The outline is nine points and eight segments. For example, H=100, B=50, E=8, A=6 gives
        ' (0,50), (50,50), (50,42), (6,42), (6,-42), (50,-42), (50,-50), (0,-50), and back to
        ' (0,50). The web runs from x=0 to A, and the flanges run from A to B with thickness E.
        objPath.SetStartPoint(0, dblH / 2)
        objPath.AddLineTo(dblB, dblH / 2)    'parto dall'UPE rispetto all'angolo sx in basso
        objPath.AddLineTo(dblB, (dblH / 2 - dblE))
        objPath.AddLineTo(dblA, (dblH / 2 - dblE))
        objPath.AddLineTo(dblA, ((-dblH / 2) + dblE))
        objPath.AddLineTo(dblB, ((-dblH / 2) + dblE))
        objPath.AddLineTo(dblB, (-dblH / 2))
        objPath.AddLineTo(0, (-dblH / 2))
        objPath.AddLineTo(0, (dblH / 2))
        ' The fillet positions are fixed indexes into the path built above. dblR1 goes at 1 and
        ' 11, and dblR at 5 and 7, so changing the order or number of segments changes which
        ' corners are rounded.
        objPath.AddFilletAt(1, dblR1)
        objPath.AddFilletAt(5, dblR)
        objPath.AddFilletAt(7, dblR)
        objPath.AddFilletAt(11, dblR1)

        'Rendendo il controllo sull'altezza inutile
        objSizeBox = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        ' The height-handle variable is set to 0, and the size box is shown as handles.
        objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triDisplayType).Value = IronCADCOMInterop.EyeSizeboxDisplayTypes.triHandles

        ' The UI behaviour component is reused if present and added otherwise. Its move control is
        ' then set so the shape cannot be moved.
        If objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            objBehavior = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            objBehavior = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        objBehavior.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove
        ' The shape is rebuilt from the new path before the size box is reset, so the box fits the
        ' new geometry.
        objShape.Update()
        objShape.ResetSizeBox()

        ' The return value is set before the local references are dropped.
        CreateUPE = objShape
        objBehavior = Nothing
        objSizeBox = Nothing
        objPath = Nothing
        objHistory = Nothing
        objFillet = Nothing
        objExtrude = Nothing

    End Function
    
    ''' <summary>
    ''' Redraws the extrude's profile as a B by A rectangle with one corner at the origin. For
    ''' example, B=40 and A=20 gives (0,20), (40,20), (40,0), (0,0).
    ''' </summary>
    Public Function CreateCuttingL(ByVal objExtrude As Object, ByVal dblB As Double, ByVal dblA As Double) As Object
        Dim objProfile As Object
        Dim objPath As Object
        Dim objProfExtrude As Object

        objProfExtrude = objExtrude.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        objProfile = objProfExtrude.Profile

        Dim I As Integer

        'prima di tutto cancello gli oggetti esistenti
        For I = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count To 1 Step -1
            ' Removing by index from the end means each removal never shifts an item that is still
            ' to be removed.
            objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(I)
        Next

        'Aggiungo un Path
        objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        objPath.SetStartPoint(0, dblA)
        objPath.AddLineTo(dblB, dblA)
        objPath.AddLineTo(dblB, 0)
        objPath.AddLineTo(0, 0)
        objPath.AddLineTo(0, dblA)

        ' Update rebuilds the extrude from the replaced profile before it is returned.
        objExtrude.Update()
        CreateCuttingL = objExtrude

        objPath = Nothing
        objProfExtrude = Nothing
        objProfile = Nothing

    End Function

    ''' <summary>
    ''' Redraws the extrude's profile as a single circle centred on the profile origin.
    ''' </summary>
    Public Function CreateCuttingTubo(ByVal objExtrude As Object, ByVal dblD As Double) As Object
        Dim objProfile As Object
        Dim objPath As Object
        Dim objProfExtrude As Object

        objProfExtrude = objExtrude.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        objProfile = objProfExtrude.Profile

        Dim I As Integer
        'Prima di tutto cancello gli oggetti esistenti
        For I = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count To 1 Step -1
            objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(I)
        Next

        'Aggiungo un Path
        objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' The radius is half of dblD, so dblD=60 gives a circle of radius 30.
        objPath.AddEllipse(0, 0, dblD / 2)

        objExtrude.Update()
        CreateCuttingTubo = objExtrude

        objPath = Nothing
        objProfExtrude = Nothing
        objProfile = Nothing

    End Function

    ''' <summary>
    ''' Redraws the extrude's profile as a rectangle centred on the origin. For example, L=100 and
    ''' L1=40 puts the corners at (±50, ±20).
    ''' </summary>
    Public Function CreateCuttingRettCavo(ByVal objExtrude As Object, ByVal dblL As Double, ByVal dblL1 As Double) As Object
        Dim objProfile As Object
        Dim objPath As Object
        Dim objProfExtrude As Object

        objProfExtrude = objExtrude.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        objProfile = objProfExtrude.Profile

        Dim I As Integer
        'Prima di tutto cancello gli oggetti esistenti
        For I = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count To 1 Step -1
            objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(I)
        Next

        'Aggiungo un Path
        objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
        ' The path starts at the top-left corner, goes clockwise and ends where it began to close
        ' the loop.
        objPath.SetStartPoint(-dblL / 2, dblL1 / 2)
        objPath.AddLineTo(dblL / 2, dblL1 / 2)
        objPath.AddLineTo(dblL / 2, -dblL1 / 2)
        objPath.AddLineTo(-dblL / 2, -dblL1 / 2)
        objPath.AddLineTo(-dblL / 2, dblL1 / 2)

        objExtrude.Update()
        CreateCuttingRettCavo = objExtrude

        objPath = Nothing
        objProfExtrude = Nothing
        objProfile = Nothing

    End Function

End Module
