' Places the steel profiles of a stair landing in the CAD scene, one profile per method, sharing
' one pattern. Each method resets the element to the stair part matrix m_cIZMtrxPart and computes
' an offset from the stair and steel dimensions. It converts that offset from page units to system
' length units, maps it into world space with the same matrix, and writes it as the element's
' translation. It then turns the element with quarter or half turns about axes through that point.
' Some methods next extend the profile against a neighbouring steel (m_cIPROSteelLeft,
' m_cIPROSteelRight or m_cLandingSteels) via IPROExtend, and every method finishes by updating the
' part and then the page.
Imports Commons
Imports Commons.CommonClass
Imports Commons.Utility
Imports CommonServices
Imports IPRODialogMgr.clsDataField
Imports IPRODialogMgr.clsESDDialog
Imports IPROMain
Imports IPROMain.clsNT
Imports IPROMain.IPROMessaging
Imports IPROSteelsC.clsIPROSteels
Imports IPROSteelsC.Commons
Imports IPROSteelsC.Commons.CommonClass
Imports IPROSteelsC.Commons.Utility
Imports LibraryData
Imports IZCAD = interop.ICApiIronCAD

Partial Public Class IPROSteelStairs

    #Region "Private Member"

    #End Region

    
    ''' <summary>
    ''' Places the left landing profile. It first flips the element half a turn about the part's
    ''' vertical axis, then moves it to the landing edge, then tips it a quarter turn about its own
    ''' X axis.
    ''' </summary>
    Private Sub PlaceLandingSteelSX(cIPROSteel As IPROSteels)

        Dim cIZSceneElem As IZCAD.IZSceneElement = cIPROSteel.IZElementPart
        Dim dTLX, dTLY, dTLZ As Double
        ' The part translation is read before the reset so that it can serve as the pivot for the
        ' half-turn flip. Resetting to m_cIZMtrxPart makes the result independent of wherever the
        ' element was before.
        m_cIZMtrxPart.GetTranslation(dTLX, dTLY, dTLZ)
        cIZSceneElem.SetPositionTransform(m_cIZMtrxPart)

        Dim cUnit As New IPROUnits(m_cIZSceneDoc)
        Dim cIZMath As IZCAD.IZMathUtility
        cIZMath = CType(m_cIZBaseApp, IZCAD.IZMathUtility)

        Dim cPointCentroid As IZCAD.ZMathPoint
        cPointCentroid = (New IZCAD.ZMathPoint)
        cPointCentroid.X = dTLX
        cPointCentroid.Y = dTLY
        cPointCentroid.Z = dTLZ

        Dim cVectAxis As IZCAD.ZMathVector
        cVectAxis = (New IZCAD.ZMathVector)
        cVectAxis.X = 0
        cVectAxis.Y = 0
        cVectAxis.Z = 1
        ' The local +Z axis is mapped through the part matrix so that the flip follows the stair's
        ' orientation rather than the world axes.
        cVectAxis.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrix As IZCAD.IZMathMatrix
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        Dim dblDistX As Double
        Dim dblDistY As Double
        Dim dblDistZ As Double

        ' Y lies half a steel width beyond the end of the flight, so the profile's centre line
        ' sits on the landing edge. For example, a width of 80 and a length of 3000 give 3040 page
        ' units.
        dblDistY = cUnit.ConvertUnits(Nothing, m_dSteelW / 2 + m_dblStairsLength, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dblStepDepth As Double = cUnit.ConvertUnits(Nothing, m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dblDistZ = cUnit.ConvertUnits(Nothing, m_dblStairsHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        dblDistX = dblStepDepth

        ' By default X is offset by one steel length. When m_iPosition is 1 or m_iPlacement is 1,
        ' the profile starts at the stair's X origin instead.
        If m_iPosition = 1 Or m_iPlacement = 1 Then
            dblDistX = 0
        End If
        
        cPointCentroid.X = dblDistX
        cPointCentroid.Y = dblDistY
        cPointCentroid.Z = dblDistZ
        ' The offsets are local to the stair, so the point must pass through the part matrix
        ' before it can be used as a world translation.
        cPointCentroid.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrixPosRotVert As IZCAD.IZMathMatrix
        ' The current transform keeps the half-turn rotation applied above. Only its translation
        ' is replaced, so the flip survives the move.
        cIZMatrixPosRotVert = cIZSceneElem.GetPositionTransform()
        cIZMatrixPosRotVert.SetTranslation(cPointCentroid.X, cPointCentroid.Y, cPointCentroid.Z)
        cIZSceneElem.SetPositionTransform(cIZMatrixPosRotVert)

        'inclinazione a dx intorno all'asse x
        cPointCentroid.X = 0
        ' The pivot sits half a steel width along the element's own Y axis. It is mapped through
        ' the new position matrix, so the quarter turn hinges on the profile's edge and not on its
        ' centre.
        cPointCentroid.Y = cUnit.ConvertUnits(Nothing, m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        cPointCentroid.Z = 0
        cPointCentroid.TransformBy(cIZMatrixPosRotVert)

        cVectAxis.X = 1
        cVectAxis.Y = 0
        cVectAxis.Z = 0
        cVectAxis.TransformBy(cIZMatrixPosRotVert)

        ' A quarter turn about the element's local +X tips the profile over. This step must come
        ' after the move, because both the pivot and the axis were taken from the moved transform.
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        ' When a left steel exists, the new profile is extended to meet it; the neighbour is
        ' passed as Steel1 and this profile as Steel2. This runs after placement, so it works on
        ' the final geometry. With no left steel, the step is skipped.
        If Not m_cIPROSteelLeft Is Nothing Then
            Dim cIPROExtend As New IPROExtend
            With cIPROExtend
                .ICPage = m_objPage
                .IZBaseApp = m_cIZBaseApp
                .Steel1 = m_cIPROSteelLeft.ShapePart
                .Steel2 = cIPROSteel.ShapePart
                .ApplyExtendCmd()
            End With
        End If
        ' The part is updated before the page, so the page redraw sees the moved and extended
        ' geometry.
        Dim cIZPart As IZCAD.IZPart = cIZSceneElem
        cIZPart.Update()

        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Mirror of the left placement for the right side. There is no initial half turn; the tip is a
    ''' quarter turn about local -X through a pivot at -W/2, and the extension pairs with
    ''' m_cIPROSteelRight.
    ''' </summary>
    Private Sub PlaceLandingSteelDX(cIPROSteel As IPROSteels)

        Dim cIZSceneElem As IZCAD.IZSceneElement = cIPROSteel.IZElementPart
        Dim dTLX, dTLY, dTLZ As Double
        m_cIZMtrxPart.GetTranslation(dTLX, dTLY, dTLZ)
        cIZSceneElem.SetPositionTransform(m_cIZMtrxPart)

        'sposto il punto di riferimento dell'applicazione rispetto al centroide dell'estrusore in gradini
        Dim cUnit As New IPROUnits(m_cIZSceneDoc)
        Dim dblDistX As Double
        Dim dblDistY As Double
        Dim dblDistZ As Double

        ' By default X is one steel length inside the stair width: a width of 1000 and a steel
        ' length of 50 give 950. When m_iPosition is 1 or m_iPlacement is 2, X moves to the full
        ' width, 1000.
        dblDistX = m_dblStairsWidth - m_dSteelL
        If m_iPosition = 1 Or m_iPlacement = 2 Then
            dblDistX = m_dblStairsWidth
        End If

        dblDistX = cUnit.ConvertUnits(Nothing, dblDistX, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dblDistY = cUnit.ConvertUnits(Nothing, m_dSteelW / 2 + m_dblStairsLength, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dblDistZ = cUnit.ConvertUnits(Nothing, m_dblStairsHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        Dim cPointCentroid As IZCAD.ZMathPoint = New IZCAD.ZMathPoint
        cPointCentroid.X = dblDistX
        cPointCentroid.Y = dblDistY
        cPointCentroid.Z = dblDistZ
        cPointCentroid.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrixPosRotVert As IZCAD.IZMathMatrix
        cIZMatrixPosRotVert = cIZSceneElem.GetPositionTransform()
        cIZMatrixPosRotVert.SetTranslation(cPointCentroid.X, cPointCentroid.Y, cPointCentroid.Z)
        cIZSceneElem.SetPositionTransform(cIZMatrixPosRotVert)

        'inclinazione a dx intorno all'asse x
        Dim cIZMath As IZCAD.IZMathUtility
        cIZMath = CType(m_cIZBaseApp, IZCAD.IZMathUtility)

        cPointCentroid.X = 0
        ' The pivot and axis are the negatives of those in the left case. With the quarter turn
        ' this tips the profile the opposite way, toward the right side.
        cPointCentroid.Y = cUnit.ConvertUnits(Nothing, -(m_dSteelW / 2), IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        cPointCentroid.Z = 0
        cPointCentroid.TransformBy(cIZMatrixPosRotVert)

        Dim cVectAxis As IZCAD.ZMathVector = New IZCAD.ZMathVector
        cVectAxis.X = -1
        cVectAxis.Y = 0
        cVectAxis.Z = 0
        cVectAxis.TransformBy(cIZMatrixPosRotVert)

        Dim cIZMatrix As IZCAD.IZMathMatrix
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        ' Extends the profile against the right steel if there is one; otherwise the profile is
        ' left at its placed length.
        If Not m_cIPROSteelRight Is Nothing Then
            Dim cIPROExtend As New IPROExtend
            With cIPROExtend
                .ICPage = m_objPage
                .IZBaseApp = m_cIZBaseApp
                .Steel1 = m_cIPROSteelRight.ShapePart
                .Steel2 = cIPROSteel.ShapePart
                .ApplyExtendCmd()
            End With
        End If

        Dim cIZPart As IZCAD.IZPart = cIZSceneElem
        cIZPart.Update()

        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Places a profile that runs across the landing. It flips the element half a turn about Z,
    ''' positions it near the far landing edge, then applies two quarter turns about the same world
    ''' pivot.
    ''' </summary>
    Private Sub PlaceLandingSteelPerpR(cIPROSteel As IPROSteels)

        Dim cIZSceneElem As IZCAD.IZSceneElement = cIPROSteel.IZElementPart
        Dim dTLX, dTLY, dTLZ As Double
        m_cIZMtrxPart.GetTranslation(dTLX, dTLY, dTLZ)
        cIZSceneElem.SetPositionTransform(m_cIZMtrxPart)

        Dim cUnit As New IPROUnits(m_cIZSceneDoc)

        Dim cIZMath As IZCAD.IZMathUtility
        cIZMath = CType(m_cIZBaseApp, IZCAD.IZMathUtility)

        Dim cPointCentroid As IZCAD.ZMathPoint
        cPointCentroid = (New IZCAD.ZMathPoint)
        cPointCentroid.X = dTLX
        cPointCentroid.Y = dTLY
        cPointCentroid.Z = dTLZ

        Dim cVectAxis As IZCAD.ZMathVector
        cVectAxis = (New IZCAD.ZMathVector)
        cVectAxis.X = 0
        cVectAxis.Y = 0
        cVectAxis.Z = 1
        cVectAxis.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrix As IZCAD.IZMathMatrix
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        Dim dblDistX As Double
        Dim dblDistY As Double
        Dim dblDistZ As Double

        ' Y runs past the flight, landing depth, step depth and step offset, then steps back one
        ' steel length. For example, 3000 + 1000 + 300 + 20 - 50 = 4270 page units.
        dblDistY = cUnit.ConvertUnits(Nothing, m_dblStairsLength + m_dblLandingDepth + m_dblStepDepth + m_dblStepOffsetY - m_dSteelL * 1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        ' Modifica 11/05/2021 per allineare gli estrusori trave con i gradini e con l'angolo del corrimano
        Dim dblStepDepth As Double = cUnit.ConvertUnits(Nothing, m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        ' Z is lowered by half a steel width, so the profile is centred on the stair height rather
        ' than resting on top of it.
        dblDistZ = cUnit.ConvertUnits(Nothing, m_dblStairsHeight - m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        dblDistX = dblStepDepth

        If m_iPosition = 1 Or m_iPlacement = 1 Then
            dblDistX = 0
        End If

        cPointCentroid.X = dblDistX
        cPointCentroid.Y = dblDistY
        cPointCentroid.Z = dblDistZ
        cPointCentroid.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrixPosRotVert As IZCAD.IZMathMatrix
        cIZMatrixPosRotVert = cIZSceneElem.GetPositionTransform()
        cIZMatrixPosRotVert.SetTranslation(cPointCentroid.X, cPointCentroid.Y, cPointCentroid.Z)
        cIZSceneElem.SetPositionTransform(cIZMatrixPosRotVert)

        ' inclinazione a 90 intorno all'asse x
        cVectAxis.X = -1
        cVectAxis.Y = 0
        cVectAxis.Z = 0
        cVectAxis.TransformBy(m_cIZMtrxPart)

        ' The turn about -X is applied before the turn about -Z, and that order matters because
        ' rotations do not commute. Swapping the two blocks would leave the profile facing a
        ' different way.
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        ' inclinazione a 90 intorno all'asse z
        cVectAxis.X = 0
        cVectAxis.Y = 0
        cVectAxis.Z = -1
        cVectAxis.TransformBy(m_cIZMtrxPart)

        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        Dim cIZPart As IZCAD.IZPart = cIZSceneElem
        cIZPart.Update()

        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Same steps as PlaceLandingSteelPerpR, except that Y steps back two steel lengths instead of
    ''' one. This shifts the profile one steel length closer to the flight.
    ''' </summary>
    Private Sub PlaceLandingSteelPerp0(cIPROSteel As IPROSteels)
        'Posiziona il profilo perpendicolare da estrudere fino allo spigolo esterno finale

        Dim cIZSceneElem As IZCAD.IZSceneElement = cIPROSteel.IZElementPart
        Dim dTLX, dTLY, dTLZ As Double
        m_cIZMtrxPart.GetTranslation(dTLX, dTLY, dTLZ)
        cIZSceneElem.SetPositionTransform(m_cIZMtrxPart)

        Dim cUnit As New IPROUnits(m_cIZSceneDoc)

        Dim cIZMath As IZCAD.IZMathUtility
        cIZMath = CType(m_cIZBaseApp, IZCAD.IZMathUtility)

        Dim cPointCentroid As IZCAD.ZMathPoint
        cPointCentroid = (New IZCAD.ZMathPoint)
        cPointCentroid.X = dTLX
        cPointCentroid.Y = dTLY
        cPointCentroid.Z = dTLZ

        Dim cVectAxis As IZCAD.ZMathVector
        cVectAxis = (New IZCAD.ZMathVector)
        cVectAxis.X = 0
        cVectAxis.Y = 0
        cVectAxis.Z = 1
        cVectAxis.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrix As IZCAD.IZMathMatrix
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        Dim dblDistX As Double
        Dim dblDistY As Double
        Dim dblDistZ As Double

        ' With the same sample values as the right-hand variant, Y is 3000 + 1000 + 300 + 20 - 100
        ' = 4220 page units.
        dblDistY = cUnit.ConvertUnits(Nothing, m_dblStairsLength + m_dblLandingDepth + m_dblStepDepth + m_dblStepOffsetY - m_dSteelL * 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        ' Modifica 10/05/2021 per allineare gli estrusori trave con i gradini e con l'angolo del corrimano
        Dim dblStepDepth As Double = cUnit.ConvertUnits(Nothing, m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dblDistZ = cUnit.ConvertUnits(Nothing, m_dblStairsHeight - m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        dblDistX = dblStepDepth

        If m_iPosition = 1 Or m_iPlacement = 1 Then
            dblDistX = 0
        End If

        cPointCentroid.X = dblDistX
        cPointCentroid.Y = dblDistY
        cPointCentroid.Z = dblDistZ
        cPointCentroid.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrixPosRotVert As IZCAD.IZMathMatrix
        cIZMatrixPosRotVert = cIZSceneElem.GetPositionTransform()
        cIZMatrixPosRotVert.SetTranslation(cPointCentroid.X, cPointCentroid.Y, cPointCentroid.Z)
        cIZSceneElem.SetPositionTransform(cIZMatrixPosRotVert)

        ' inclinazione a 90 intorno all'asse x
        cVectAxis.X = -1
        cVectAxis.Y = 0
        cVectAxis.Z = 0
        cVectAxis.TransformBy(m_cIZMtrxPart)

        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        ' inclinazione a 90 intorno all'asse z
        cVectAxis.X = 0
        cVectAxis.Y = 0
        cVectAxis.Z = -1
        cVectAxis.TransformBy(m_cIZMtrxPart)

        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        Dim cIZPart As IZCAD.IZPart = cIZSceneElem
        cIZPart.Update()

        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Places the right-side L profile at the landing's outer corner. It moves the profile there,
    ''' turns it a quarter turn about -Z and then about +Y, then extends it against
    ''' m_cLandingSteels(1).
    ''' </summary>
    Private Sub PlaceLandingSteelExtDX(cIPROSteel As IPROSteels)
        'Posiziona il profilo a L perpendicolare vincolandolo allo spigolo esterno finale

        Dim cIZSceneElem As IZCAD.IZSceneElement = cIPROSteel.IZElementPart
        Dim dTLX, dTLY, dTLZ As Double
        m_cIZMtrxPart.GetTranslation(dTLX, dTLY, dTLZ)
        cIZSceneElem.SetPositionTransform(m_cIZMtrxPart)

        Dim cUnit As New IPROUnits(m_cIZSceneDoc)

        Dim dblDistX As Double
        Dim dblDistY As Double
        Dim dblDistZ As Double
        ' The base X is the stair width less one steel length; when m_iPosition is 1 it is less
        ' two. The next conversion adds one steel length back, so a width of 1000 and a steel
        ' length of 50 give 1000, or 950 when m_iPosition is 1.
        dblDistX = m_dblStairsWidth - m_dSteelL
        If m_iPosition = 1 Then
            dblDistX = m_dblStairsWidth - m_dSteelL * 2
        End If

        dblDistX = cUnit.ConvertUnits(Nothing, dblDistX + m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        ' Y omits the landing depth used by the perpendicular profiles. The L profile therefore
        ' sits at the start of the landing, just past the step depth and offset.
        dblDistY = cUnit.ConvertUnits(Nothing, m_dblStairsLength + m_dblStepDepth + m_dblStepOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dblDistZ = cUnit.ConvertUnits(Nothing, m_dblStairsHeight - m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        Dim cPointCentroid As IZCAD.ZMathPoint = New IZCAD.ZMathPoint
        cPointCentroid.X = dblDistX
        cPointCentroid.Y = dblDistY
        cPointCentroid.Z = dblDistZ
        cPointCentroid.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrixPosRotVert As IZCAD.IZMathMatrix
        cIZMatrixPosRotVert = cIZSceneElem.GetPositionTransform()
        cIZMatrixPosRotVert.SetTranslation(cPointCentroid.X, cPointCentroid.Y, cPointCentroid.Z)
        cIZSceneElem.SetPositionTransform(cIZMatrixPosRotVert)

        'inclinazione a dx intorno all'asse verticale
        Dim cIZMath As IZCAD.IZMathUtility
        cIZMath = CType(m_cIZBaseApp, IZCAD.IZMathUtility)

        Dim cVectAxis As IZCAD.ZMathVector = New IZCAD.ZMathVector
        ' A quarter turn about the stair's -Z through the placement point turns the profile
        ' sideways. It must come before the turn about +Y because the two do not commute.
        cVectAxis.X = 0
        cVectAxis.Y = 0
        cVectAxis.Z = -1
        cVectAxis.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrix As IZCAD.IZMathMatrix
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        'inclinazione a dx intorno all'asse y
        cVectAxis.X = 0
        cVectAxis.Y = 1
        cVectAxis.Z = 0
        cVectAxis.TransformBy(m_cIZMtrxPart)

        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        ' The extension needs m_cLandingSteels(1) to be filled before this call; if that slot is
        ' Nothing, the profile is not extended.
        If Not m_cLandingSteels(1) Is Nothing Then
            Dim cIPROSteelPrev As IPROSteels = m_cLandingSteels(1)
            Dim cIPROExtend As New IPROExtend
            With cIPROExtend
                .ICPage = m_objPage
                .IZBaseApp = m_cIZBaseApp
                .Steel1 = cIPROSteelPrev.ShapePart
                .Steel2 = cIPROSteel.ShapePart
                .ApplyExtendCmd()
            End With
        End If

        Dim cIZPart As IZCAD.IZPart = cIZSceneElem
        cIZPart.Update()

        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Variant of the right L placement that takes its X reference from the caller as dDistX, page
    ''' units before conversion. It applies a single quarter turn about -X and performs no
    ''' extension.
    ''' </summary>
    Private Sub PlaceLandingSteelExtDX1(cIPROSteel As IPROSteels, dDistX As Double)
        'Posiziona il profilo a L perpendicolare vincolandolo allo spigolo esterno finale

        Dim cIZSceneElem As IZCAD.IZSceneElement = cIPROSteel.IZElementPart
        Dim dTLX, dTLY, dTLZ As Double
        m_cIZMtrxPart.GetTranslation(dTLX, dTLY, dTLZ)
        cIZSceneElem.SetPositionTransform(m_cIZMtrxPart)

        Dim cUnit As New IPROUnits(m_cIZSceneDoc)

        Dim dblDistX As Double
        Dim dblDistY As Double
        Dim dblDistZ As Double

        ' The offset back from dDistX is one steel length, or two when m_iPosition is 1, or when
        ' m_iPlacement is 1 with m_iPosition 0. For example, dDistX 1000 with a steel length of 50
        ' gives 950, or 900 in those cases.
        Dim dblStepDepth As Double = m_dSteelL
        If m_iPosition = 1 Then
            dblStepDepth = m_dSteelL * 2
        End If

        If m_iPlacement = 1 And m_iPosition = 0 Then
            dblStepDepth = m_dSteelL * 2

        End If

        dblDistX = cUnit.ConvertUnits(Nothing, dDistX - dblStepDepth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dblDistY = cUnit.ConvertUnits(Nothing, m_dblStairsLength + m_dblStepDepth + m_dblStepOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dblDistZ = cUnit.ConvertUnits(Nothing, m_dblStairsHeight - m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        Dim cPointCentroid As IZCAD.ZMathPoint = New IZCAD.ZMathPoint
        cPointCentroid.X = dblDistX
        cPointCentroid.Y = dblDistY
        cPointCentroid.Z = dblDistZ
        cPointCentroid.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrixPosRotVert As IZCAD.IZMathMatrix
        cIZMatrixPosRotVert = cIZSceneElem.GetPositionTransform()
        cIZMatrixPosRotVert.SetTranslation(cPointCentroid.X, cPointCentroid.Y, cPointCentroid.Z)
        cIZSceneElem.SetPositionTransform(cIZMatrixPosRotVert)

        'inclinazione a 90 intorno all'asse x
        Dim cIZMath As IZCAD.IZMathUtility
        cIZMath = CType(m_cIZBaseApp, IZCAD.IZMathUtility)

        ' Only one quarter turn is applied here, about the stair's -X through the placement point,
        ' so the result is oriented unlike PlaceLandingSteelExtDX.
        Dim cVectAxis As IZCAD.ZMathVector = New IZCAD.ZMathVector
        cVectAxis.X = -1
        cVectAxis.Y = 0
        cVectAxis.Z = 0
        cVectAxis.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrix As IZCAD.IZMathMatrix
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)

        Dim cIZPart As IZCAD.IZPart = cIZSceneElem
        cIZPart.Update()

        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Left-side counterpart of the right L placement. It positions the profile at the landing's
    ''' outer corner, turns it about -Z and then about -Y, and extends it against
    ''' m_cLandingSteels(0).
    ''' </summary>
    Private Sub PlaceLandingSteelExtSX(cIPROSteel As IPROSteels)

        Dim cIZSceneElem As IZCAD.IZSceneElement = cIPROSteel.IZElementPart
        Dim dTLX, dTLY, dTLZ As Double
        m_cIZMtrxPart.GetTranslation(dTLX, dTLY, dTLZ)
        cIZSceneElem.SetPositionTransform(m_cIZMtrxPart)

        Dim cUnit As New IPROUnits(m_cIZSceneDoc)
        ' X is dblStepDepth minus one steel length. That is 0 by default and minus one steel
        ' length when m_iPosition is 1; with a steel length of 50 this gives 0 or -50, so the
        ' profile starts at or just outside the stair's X origin.
        Dim dblStepDepth As Double = m_dSteelL
        If m_iPosition = 1 Then
            dblStepDepth = 0
        End If
        Dim dblDistX As Double = cUnit.ConvertUnits(Nothing, dblStepDepth - m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dblDistY As Double = cUnit.ConvertUnits(Nothing, m_dblStairsLength + m_dblStepDepth + m_dblStepOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dblDistZ As Double = cUnit.ConvertUnits(Nothing, m_dblStairsHeight - m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        Dim cPointCentroid As IZCAD.ZMathPoint = New IZCAD.ZMathPoint
        cPointCentroid.X = dblDistX
        cPointCentroid.Y = dblDistY
        cPointCentroid.Z = dblDistZ
        cPointCentroid.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrixPosRotVert As IZCAD.IZMathMatrix
        cIZMatrixPosRotVert = cIZSceneElem.GetPositionTransform()
        cIZMatrixPosRotVert.SetTranslation(cPointCentroid.X, cPointCentroid.Y, cPointCentroid.Z)
        cIZSceneElem.SetPositionTransform(cIZMatrixPosRotVert)

        'inclinazione a sx intorno all'asse verticale
        Dim cIZMath As IZCAD.IZMathUtility
        cIZMath = CType(m_cIZBaseApp, IZCAD.IZMathUtility)

        Dim cVectAxis As IZCAD.ZMathVector = New IZCAD.ZMathVector
        cVectAxis.X = 0
        cVectAxis.Y = 0
        cVectAxis.Z = -1
        cVectAxis.TransformBy(m_cIZMtrxPart)

        Dim cIZMatrix As IZCAD.IZMathMatrix
        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)
        ' aggiunto 18.03.2020 per allineare il profilo alla trave principale
        'inclinazione intorno all'asse y
        cVectAxis.X = 0
        cVectAxis.Y = -1
        cVectAxis.Z = 0
        cVectAxis.TransformBy(m_cIZMtrxPart)

        cIZMatrix = cIZMath.CreateRotationMathMatrixAboutAxis(System.Math.PI / 2, cPointCentroid, cVectAxis)
        cIZSceneElem.ApplyTransform(cIZMatrix)
        ' The extension needs m_cLandingSteels(0) to be filled before this call; if that slot is
        ' Nothing, the extension is skipped.
        If Not m_cLandingSteels(0) Is Nothing Then
            Dim cIPROSteelPrev As IPROSteels = m_cLandingSteels(0)
            Dim cIPROExtend As New IPROExtend
            With cIPROExtend
                .ICPage = m_objPage
                .IZBaseApp = m_cIZBaseApp
                .Steel1 = cIPROSteelPrev.ShapePart
                .Steel2 = cIPROSteel.ShapePart
                .ApplyExtendCmd()
            End With
        End If

        Dim cIZPart As IZCAD.IZPart = cIZSceneElem
        cIZPart.Update()

        m_objPage.update()
    End Sub

End Class
