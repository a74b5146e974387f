' Builds or rebuilds a U-channel solid in an IronCAD part by drawing its cross-section as a closed
' profile path and extruding it. CreateU takes the first history component of Parent and reuses
' its first shape or adds an extrude shape. It then sizes and positions that shape, replaces every
' profile path with the U outline and fillets its corners. Finally it sets the sizebox display,
' blocks moving, updates the shape and returns it.
Imports IronCADCOMInterop

Partial Module GeomUtils


#Region " CREATE MODELS "
    Public Function CreateU(ByVal Parent As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblSpess As Double, ByVal dblLen As Double, ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)
        ' (Ingombro orizzontale , Ingombro verticale, spessore, lunghezza)

        Dim bFillet As Boolean = True
        ' Default fillets are used only when both radii are negative; with ext = -1 and int = 0 no
        ' fillet is added at all.
        If dRadiusInt < 0 And dRadiusExt < 0 Then bFillet = False

        'prendo il pezzo attuale
        Dim SteelShape As Object
        ' The first history component is the part whose shapes hold the profile.
        SteelShape = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        SteelShape = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)    ' part_piece

        Dim ExtrudeShape As Object

        ' A part that already has a shape keeps it, so calling again redraws that shape instead of
        ' adding another.
        If SteelShape.Shapes.Count = 0 Then
            ExtrudeShape = SteelShape.Shapes(EyeShapeTypes.triExtrudeShape).Add
        Else
            ExtrudeShape = SteelShape.Shapes.Item(1)
        End If

        'Dimensiona le SIZEBOX 
        Call InitializeSizebox(ExtrudeShape, dblB, dblA, dblLen)

        '# Recupero della posizione
        Dim xp, yp, zp As Double
        ' Only z is kept; x and y are reset to the origin below.
        Call GetShapePosition(ExtrudeShape, xp, yp, zp)


        '# Set della posizione
        Call SetShapePosition(ExtrudeShape, 0, 0, zp)
        Call SetLockPosition(ExtrudeShape)
        Call SetShapeAnchorPosition(ExtrudeShape, 0, 0, 0)
        '#



        ' Rinomina la shape (questo nome può essere inserito in distinta)
        ExtrudeShape.name = "Steel"

        Dim ProfileComp As Object
        Dim i As Integer


        ProfileComp = ExtrudeShape.Components(EyeShapeComponentTypes.triProfile).Item(1)

        Dim Profile As Object
        Profile = ProfileComp.Profile

        Call SetShapePosition(Profile, 0, 0, 0)

        ' The loop bound is read once, and removing Item(1) each pass clears every existing path.
        For i = 1 To Profile.Components(EyeShapeComponentTypes.triPath).Count
            Profile.Components(EyeShapeComponentTypes.triPath).Remove(Profile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next i


        Dim Path As Object
        Path = Profile.Components(EyeShapeComponentTypes.triPath).Add


        ' The outline opens toward +x. With A = 50, B = 100 and S = 5 it runs from (50,50) to
        ' (0,50), (0,-50), (50,-50) and (50,-45), then along the inner edge from (5,-45) to
        ' (5,45), (50,45) and back to (50,50).
        Path.SetStartPoint(dblA, dblB / 2)

        Path.AddLineTo(0, dblB / 2)
        Path.AddLineTo(0, -dblB / 2)

        Path.AddLineTo(dblA, -dblB / 2)
        Path.AddLineTo(dblA, -dblB / 2 + dblSpess)

        Path.AddLineTo(dblSpess, -dblB / 2 + dblSpess)
        Path.AddLineTo(dblSpess, dblB / 2 - dblSpess)

        Path.AddLineTo(dblA, dblB / 2 - dblSpess)
        Path.AddLineTo(dblA, dblB / 2)

        ' FILLET
        If Not bFillet Then

            ' With both radii negative, all four bends get radius S/2, for example 2.5 when S = 5.
            Path.AddFilletAt(2, dblSpess / 2)
            Path.AddFilletAt(4, dblSpess / 2)

            Path.AddFilletAt(8, dblSpess / 2)
            Path.AddFilletAt(10, dblSpess / 2)

        Else
            If CDbl(dRadiusExt) > 0 Then

                Path.AddFilletAt(2, dRadiusExt)
                Path.AddFilletAt(4, dRadiusExt)

                If CDbl(dRadiusInt) > 0 Then

                    ' After the two outer fillets the inner corners sit at indices 8 and 10;
                    ' without them (below) the code uses 6 and 8.
                    Path.AddFilletAt(8, dRadiusInt)
                    Path.AddFilletAt(10, dRadiusInt)

                End If
            Else
                If CDbl(dRadiusInt) > 0 Then
                    Path.AddFilletAt(6, dRadiusInt)
                    Path.AddFilletAt(8, dRadiusInt)
                End If
            End If
        End If

        Dim SizeBox As Object


        '###
        ' Definizione sizebox
        '###
        SizeBox = ExtrudeShape.Components(EyeShapeComponentTypes.triSizeBox).Item(1)               'part_piece

        ' Non mostra i controlli per l'altezza
        SizeBox.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0

        ' Visualizza la sizebox con tutti i suoi manipolatori
        SizeBox.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles


        '#
        '# Blocca il movimento a solo ridimensionamento
        '#
        Dim Behavior As Object

        ' Reuses an existing behavior component so repeated calls do not stack them.
        If ExtrudeShape.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            Behavior = ExtrudeShape.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            Behavior = ExtrudeShape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        ' The shape can only be resized, not dragged.
        Behavior.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove
        '#


        ExtrudeShape.Update()                                                     'part_piece

        ' The sizebox is reset after Update so it fits the regenerated geometry.
        ExtrudeShape.ResetSizeBox()                                               'part_piece


        ' CreateU has no As clause, so the shape comes back as Object.
        Return ExtrudeShape 'part_piece

    End Function

#End Region


End Module
