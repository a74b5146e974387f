' Builds a C-shaped open rectangular steel section as an extrusion under the Parent's history
' component, reusing the first shape already there if there is one. The cross-section is drawn as
' one closed path of twelve straight segments, outer wall first and then inner wall, with lips at
' x = dblA that leave a gap of 2·dblSpess centred on y = 0. Corner fillets depend on the signs of
' the two radii. The shape is then locked against moving, updated and returned.
Option Explicit On

Imports IRONCADCOMINTEROP
Imports Profilati.GeomUtils
Imports System.Math

Partial Module GeomUtils
#Region "Carpenteria metallica"

#Region "Solidi"

#End Region '"Solidi"

#End Region '"Carpenteria metallica"


    ''' <summary>
    ''' Crea un profilo tubolare aperto
    ''' </summary>
    Public Function CreateTubOpen(ByVal Parent As Object,
                                  ByVal dblA As Double,
                                  ByVal dblB As Double,
                                  ByVal dblSpess As Double,
                                  ByVal dblLen As Double,
                                  ByVal dRadiusExt As Double,
                                  ByVal dRadiusInt As Double) As Object
        'Container e Shape
        Dim CommandRoot, Shape, CompProfile, Profile, Path, SizeBox As Object
        Dim blnRaccordiAlEstremoAttivi As Boolean = True
        ' Both radii negative selects the default case, t/2 fillets on every corner; otherwise
        ' each radius is applied only when it is positive, and zero means no fillet.
        If dRadiusInt < 0 And dRadiusExt < 0 Then blnRaccordiAlEstremoAttivi = False
        ' Lip length measured from the outer edge, so B/2 - s equals dblSpess; e.g. B = 100, t = 5
        ' gives s = 45 and lip ends at y = ±5.
        Dim s As Double = (dblB - (2 * dblSpess)) / 2
        'Creo un gruppo di zero
        CommandRoot = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
        CommandRoot = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

        ' Reusing the existing extrusion lets a repeated call rebuild the profile instead of
        ' adding a second shape.
        If CommandRoot.Shapes.Count = 0 Then
            Shape = CommandRoot.Shapes(EyeShapeTypes.triExtrudeShape).Add()
        Else
            Shape = CommandRoot.Shapes.Item(1)
        End If
        ' Width and height are passed as dblB, dblA, matching the profile's y and x extents.
        Utils.InitializeSizebox(Shape, dblB, dblA, dblLen)
        'Sposto il pezzo
        Dim LupX As Double, LupY As Double, LupZ As Double
        Utils.GetShapePosition(Shape, LupX, LupY, LupZ)
        ' Only X and Y are reset; the current Z is kept.
        Utils.SetShapePosition(Shape, 0, 0, LupZ)
        'Non voglio che il pezzo venga spostato quindi...
        Utils.SetLockPosition(Shape)
        'Casi particolari come il ruotare il controllo non hanno effetto
        'Posiziono l'anchor al centro dell'oggetto
        Utils.SetShapeAnchorPosition(Shape, 0, 0, 0)

        Shape.name = "Steel"

        'Recupero il profilo
        CompProfile = Shape.Components(EyeShapeComponentTypes.triProfile).Item(1)
        Profile = CompProfile.Profile
        'Sposto il profilo di 0 sulla x e sulla z
        Utils.SetShapePosition(Profile, 0, 0, 0)

        'Cancello la path di base del profilo
        Dim intTrovate As Integer = Profile.Components(EyeShapeComponentTypes.triPath).Count
        ' The count is read once beforehand and Item(1) is removed each time, because the
        ' collection shrinks as paths are deleted.
        For i As Integer = 1 To intTrovate
            Profile.Components(EyeShapeComponentTypes.triPath).Remove(Profile.Components(EyeShapeComponentTypes.triPath).Item(1))
        Next

        'creo una path
        Path = Profile.Components(EyeShapeComponentTypes.triPath).Add
        ' The path starts at the upper lip tip (dblA, dblSpess) and closes back on it at the last
        ' segment.
        Path.SetStartPoint(dblA, dblB / 2 - s)
        Path.AddLineTo(dblA, dblB / 2)
        Path.AddLineTo(0, dblB / 2)
        Path.AddLineTo(0, -dblB / 2)
        Path.AddLineTo(dblA, -dblB / 2)
        Path.AddLineTo(dblA, -dblB / 2 + s)
        Path.AddLineTo(dblA - dblSpess, -dblB / 2 + s)
        Path.AddLineTo(dblA - dblSpess, -dblB / 2 + dblSpess)
        Path.AddLineTo(dblSpess, -dblB / 2 + dblSpess)
        Path.AddLineTo(dblSpess, dblB / 2 - dblSpess)
        Path.AddLineTo(dblA - dblSpess, dblB / 2 - dblSpess)
        Path.AddLineTo(dblA - dblSpess, dblB / 2 - s)
        Path.AddLineTo(dblA, dblB / 2 - s)

        If blnRaccordiAlEstremoAttivi = False Then
            ' Indices 2, 4, 6, 8 are the outer corners and 12 to 18 the inner ones; the step of
            ' two matches each earlier fillet adding one arc before the next corner.
            Path.AddFilletAt(2, dblSpess / 2)
            Path.AddFilletAt(4, dblSpess / 2)
            Path.AddFilletAt(6, dblSpess / 2)
            Path.AddFilletAt(8, dblSpess / 2)


            Path.AddFilletAt(12, dblSpess / 2)
            Path.AddFilletAt(14, dblSpess / 2)
            Path.AddFilletAt(16, dblSpess / 2)
            Path.AddFilletAt(18, dblSpess / 2)
        Else

            If dRadiusExt > 0 Then
                Path.AddFilletAt(2, dRadiusExt)
                Path.AddFilletAt(4, dRadiusExt)
                Path.AddFilletAt(6, dRadiusExt)
                Path.AddFilletAt(8, dRadiusExt)

                If dRadiusInt > 0 Then
                    Path.AddFilletAt(12, dRadiusInt)
                    Path.AddFilletAt(14, dRadiusInt)
                    Path.AddFilletAt(16, dRadiusInt)
                    Path.AddFilletAt(18, dRadiusInt)
                End If
            Else

                If dRadiusInt > 0 Then
                    ' With no outer fillets the inner corners sit four positions earlier, hence 8
                    ' to 14 instead of 12 to 18.
                    Path.AddFilletAt(8, dRadiusInt)
                    Path.AddFilletAt(10, dRadiusInt)
                    Path.AddFilletAt(12, dRadiusInt)
                    Path.AddFilletAt(14, dRadiusInt)
                End If

            End If

        End If

        SizeBox = Shape.Components(EyeShapeComponentTypes.triSizeBox).Item(1)

        SizeBox.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
        SizeBox.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles

        Dim NoMove As Object

        ' An existing behaviour component is reused so repeated calls do not stack duplicates.
        If Shape.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            NoMove = Shape.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            NoMove = Shape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        NoMove.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove
        ' Update rebuilds the geometry from the new path before the size box is reset to fit it.
        Shape.Update()
        Shape.ResetSizeBox()
        Return Shape
    End Function
End Module
