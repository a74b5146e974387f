' Places the landing steel members of a steel staircase and builds a red, partly transparent
' preview part. Each placement sub first sets the steel's scene element to the stair matrix
' m_cIZMtrxPart. It then converts an offset given in page units to system length units and maps
' that point into the stair's frame. Finally it moves the element there, turns it about axes also
' expressed in that frame, and updates the part and the page. Both placement subs double the steel
' length offset when m_iPosition is 1, or when it is 0 and m_iPlacement is 2. CreatePreviewPart
' makes a tiny extruded cylinder, stretches its size box to the stair dimensions and leaves it as
' the only selected element.
#Region "Imports"

Imports System.Math
Imports interop.ICApiIronCAD

#End Region
Partial Public Class IPROSteelStairs

#Region "Variables"

#End Region

#Region "Private Subs"
    ''' <summary>
    ''' Puts the steel at X = dDistX plus the steel offset, Y at the end of the flight and Z at
    ''' stair height minus half the steel width. It then turns the steel 90 degrees about the stair
    ''' X axis and 180 degrees about the stair Z axis, both through that point. For example, with
    ''' m_dSteelL = 10, m_iPosition = 1 and dDistX = 100, X is 120 page units before conversion.
    ''' </summary>
    Private Sub PlaceLandingSteelExtSX1(ByVal cIPROSteel As IPROSteels, ByVal dDistX As Double)
        Dim cSceneElement As IZSceneElement
        cSceneElement = cIPROSteel.IZElementPart
        Dim dPosX, dPosY, dPosZ As Double
        m_cIZMtrxPart.GetTranslation(dPosX, dPosY, dPosZ)

        ' Starting from the stair matrix gives the later rotations a known orientation;
        ' GetPositionTransform below keeps that orientation and replaces only the translation.
        cSceneElement.SetPositionTransform(m_cIZMtrxPart)

        Dim cIZMathUtil As IZMathUtility
        Dim cZMathPoint As ZMathPoint
        Dim cZMathVect As ZMathVector
        Dim cZMathMtrx As IZMathMatrix

        cIZMathUtil = m_cIZBaseApp
        cZMathPoint = New ZMathPoint
        cZMathVect = New ZMathVector

        Dim dSteelL As Double
        dSteelL = m_dSteelL
        'se dispari gradini rispetto al pianerottolo allora lo steel si trova distanziato di 
        'piu' rispetto al pianerottolo e quindi prendo un valore maggiore  
        If m_iPosition = 1 Or (m_iPosition = 0 And m_iPlacement = 2) Then
            dSteelL = m_dSteelL * 2
        End If

        Dim cUnits As New IPROUnits(m_cIZSceneDoc)

        ' The offsets are worked out in page units, while ZMath points and transforms take system
        ' length units.
        Dim dX As Double = cUnits.ConvertUnits(Nothing, dDistX + dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dY As Double = cUnits.ConvertUnits(Nothing, m_dblStairsLength + m_dblStepDepth + m_dblStepOffsetY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dZ As Double = cUnits.ConvertUnits(Nothing, m_dblStairsHeight - m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        cZMathPoint.X = dX
        cZMathPoint.Y = dY
        cZMathPoint.Z = dZ

        ' The point is built in stair-local coordinates, so it must go through the stair matrix
        ' before being used as the element position and rotation pivot.
        cZMathPoint.TransformBy(m_cIZMtrxPart)

        Dim cPosMathMatrix As IZMathMatrix
        cPosMathMatrix = cSceneElement.GetPositionTransform
        cPosMathMatrix.SetTranslation(cZMathPoint.X, cZMathPoint.Y, cZMathPoint.Z)
        cSceneElement.SetPositionTransform(cPosMathMatrix)

        cZMathVect.X = 1
        cZMathVect.Y = 0
        cZMathVect.Z = 0
        ' The axis is mapped into the stair frame so the turn follows the stair's own X direction
        ' rather than the world X direction.
        cZMathVect.TransformBy(m_cIZMtrxPart)

        ' Pivoting on the placed point keeps the steel in place while it turns; the 90 then 180
        ' order matters, since rotations about different axes do not commute.
        cZMathMtrx = cIZMathUtil.CreateRotationMathMatrixAboutAxis((90 / 180) * PI, cZMathPoint, cZMathVect)

        cSceneElement.ApplyTransform(cZMathMtrx)

        cZMathVect.X = 0
        cZMathVect.Y = 0
        cZMathVect.Z = 1
        cZMathVect.TransformBy(m_cIZMtrxPart)

        cZMathMtrx = cIZMathUtil.CreateRotationMathMatrixAboutAxis((180 / 180) * PI, cZMathPoint, cZMathVect)

        cSceneElement.ApplyTransform(cZMathMtrx)

        'don't change cSceneElement to IZSceneElement for update 
        Dim cElement As IZPart
        ' The same object is reached through IZPart so that Update can be called on it.
        cElement = cSceneElement
        cElement.Update()

        m_objPage.update()

    End Sub

    ''' <summary>
    ''' Turns the steel 180 degrees about the stair Z axis through the stair origin, then moves it
    ''' near the far side of the landing. It then turns it 90 degrees about the stair -X axis and 90
    ''' degrees about the stair -Z axis, both through the new position.
    ''' </summary>
    Private Sub PlaceLandingSteelPerp1(ByVal cIPROSteel As IPROSteels, ByVal dPositionX As Double)
        Dim cSceneElement As IZSceneElement
        cSceneElement = cIPROSteel.IZElementPart
        Dim dPosX, dPosY, dPosZ As Double
        m_cIZMtrxPart.GetTranslation(dPosX, dPosY, dPosZ)

        cSceneElement.SetPositionTransform(m_cIZMtrxPart)

        Dim cIZMathUtil As IZMathUtility
        Dim cZMathPoint As ZMathPoint
        Dim cZMathVect As ZMathVector
        Dim cZMathMtrx As IZMathMatrix

        Dim cUnits As New IPROUnits(m_cIZSceneDoc)

        cIZMathUtil = m_cIZBaseApp
        cZMathPoint = New ZMathPoint
        ' The pivot is the stair matrix translation, which is where the element sits after it was
        ' set to that matrix.
        cZMathPoint.X = dPosX
        cZMathPoint.Y = dPosY
        cZMathPoint.Z = dPosZ
        cZMathVect = New ZMathVector
        cZMathVect.X = 0
        cZMathVect.Y = 0
        cZMathVect.Z = 1
        cZMathVect.TransformBy(m_cIZMtrxPart)

        cZMathMtrx = cIZMathUtil.CreateRotationMathMatrixAboutAxis((180 / 180) * PI, cZMathPoint, cZMathVect)

        cSceneElement.ApplyTransform(cZMathMtrx)

        Dim dSteelL As Double
        dSteelL = m_dSteelL
        If m_iPosition = 1 Or (m_iPosition = 0 And m_iPlacement = 2) Then
            dSteelL = m_dSteelL * 2
        End If

        ' Y always subtracts twice the base m_dSteelL, not the possibly doubled dSteelL. For
        ' example, with length 3000, landing depth 1000, step depth 250, offset 0 and steel length
        ' 50, Y is 4150 page units.
        Dim dY As Double = cUnits.ConvertUnits(Nothing, m_dblStairsLength + m_dblLandingDepth + m_dblStepDepth + m_dblStepOffsetY - m_dSteelL * 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dX As Double = cUnits.ConvertUnits(Nothing, dPositionX + dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dZ As Double = cUnits.ConvertUnits(Nothing, m_dblStairsHeight - m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        cZMathPoint.X = dX
        cZMathPoint.Y = dY
        cZMathPoint.Z = dZ

        cZMathPoint.TransformBy(m_cIZMtrxPart)

        Dim cPosMathMatrix As IZMathMatrix
        cPosMathMatrix = cSceneElement.GetPositionTransform
        cPosMathMatrix.SetTranslation(cZMathPoint.X, cZMathPoint.Y, cZMathPoint.Z)
        cSceneElement.SetPositionTransform(cPosMathMatrix)

        cZMathVect.X = -1
        cZMathVect.Y = 0
        cZMathVect.Z = 0
        cZMathVect.TransformBy(m_cIZMtrxPart)

        cZMathMtrx = cIZMathUtil.CreateRotationMathMatrixAboutAxis((90 / 180) * PI, cZMathPoint, cZMathVect)

        cSceneElement.ApplyTransform(cZMathMtrx)

        cZMathVect.X = 0
        cZMathVect.Y = 0
        cZMathVect.Z = -1
        cZMathVect.TransformBy(m_cIZMtrxPart)

        cZMathMtrx = cIZMathUtil.CreateRotationMathMatrixAboutAxis((90 / 180) * PI, cZMathPoint, cZMathVect)

        cSceneElement.ApplyTransform(cZMathMtrx)

        'don't change cSceneElement to IZSceneElement for update 
        Dim cElement As IZPart
        cElement = cSceneElement
        cElement.Update()

        m_objPage.update()

    End Sub

    ''' <summary>
    ''' Builds the preview as a real part in the stair assembly and keeps it in m_cIZPartPreview.
    ''' </summary>
    Private Sub CreatePreviewPart()
        Try
            Dim cUnits As IPROUnits = New IPROUnits(m_cIZSceneDoc)

            Dim dStairsWidth As Double = cUnits.ConvertUnits(Nothing, m_dblStairsWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            Dim dStairsLength As Double = cUnits.ConvertUnits(Nothing, m_dblStairsLength, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            Dim dStairsHeight As Double = cUnits.ConvertUnits(Nothing, m_dblStairsHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

            Dim cIZProfileFoot As IZProfile
            cIZProfileFoot = m_cIZAssStairs.CreateProfile

            Dim dFCenter(1) As Double
            Dim dF2Center(1) As Double
            Dim dStartPoint(1) As Double
            Dim dEndPoint(1) As Double

            dFCenter(0) = 0
            dFCenter(1) = 0
            dF2Center(0) = 0.0001
            dF2Center(1) = 0
            ' The radius and extrusion length of 0.0001 only seed the geometry; the size box below
            ' sets the real dimensions.
            cIZProfileFoot.CreateCircle(dFCenter, 0.0001, 1)
            Dim cIZPart As IZPart

            cIZPart = m_cIZAssStairs.CreatePart
            Dim cIZPartFM As IZPartFeatureMgr
            cIZPartFM = cIZPart
            cIZPartFM.CreateExtrudeFeature(eZOperationType.Z_UNITE, False, 0.0001, 0, _
            0, cIZProfileFoot, eZFeatureProfileRelType.Z_FEATURE_PROFILE_ABSORB)

            Dim cIZSizeBox As IZSizeBox
            cIZSizeBox = cIZPart
            ' Height and length grow from the opposite handle, while width resizes about the
            ' anchor.
            cIZSizeBox.HeightResizeBehavior = eZResizeBehaviorType.Z_RESIZE_FROM_OPPOSITE_HANDLE
            cIZSizeBox.LengthResizeBehavior = eZResizeBehaviorType.Z_RESIZE_FROM_OPPOSITE_HANDLE
            cIZSizeBox.WidthResizeBehavior = eZResizeBehaviorType.Z_RESIZE_ABOUT_ANCHOR
            cIZSizeBox.SetDisplayHandle(True, True, True, True)
            cIZSizeBox.ResizeAspectLock = eZResizeAspectLockType.Z_RESIZE_LOCK_NONE

            ' The box axes do not match the stair axes directly, so height goes to Width and width
            ' goes to Height; the anchor rotation below lines them up.
            cIZSizeBox.Width = dStairsHeight
            cIZSizeBox.Height = dStairsWidth
            cIZSizeBox.Length = dStairsLength

            Dim cIZSurfFinish As IZSurfaceFinish
            cIZSurfFinish = cIZPart.SurfaceFinish
            cIZSurfFinish.Color = RGB(255, 0, 0)
            cIZSurfFinish.Transparency = 0.2

            m_cIZPartPreview = cIZPart
            m_cIZPartPreview.Name = "StairPreview"

            Dim cSceneEl As IZSceneElement
            cSceneEl = m_cIZPartPreview

            cSceneEl.SetPositionTransform(m_cIZMtrxPart)

            Dim cIZMathUtility As IZMathUtility
            Dim cZMathPoint As ZMathPoint
            Dim cZMathVector As ZMathVector
            Dim cIZMathMatrix As IZMathMatrix

            cIZMathUtility = m_cIZBaseApp
            cZMathPoint = New ZMathPoint
            cZMathVector = New ZMathVector
            ' 0.57735 is about 1/sqrt(3), so this is the unit vector along (1,1,1). A 240-degree
            ' turn about it permutes the axes cyclically, sending x to z, y to x and z to y.
            cZMathVector.X = 0.57735
            cZMathVector.Y = 0.57735
            cZMathVector.Z = 0.57735
            cIZMathMatrix = cIZMathUtility.CreateRotationMathMatrixAboutAxis((240 / 180) * PI, cZMathPoint, cZMathVector)

            cSceneEl.SetAnchorTransform(cIZMathMatrix)

            Dim cIZSelMgr As IZSelectionMgr
            cIZSelMgr = m_cIZSceneDoc.SelectionMgr
            ' Clearing the selection first leaves the preview as the only selected element.
            cIZSelMgr.RemoveAllFromSelection()
            cIZSelMgr.AddElementToSelection(m_cIZPartPreview, True)


        Catch ex As Exception

        End Try


    End Sub

#End Region

End Class
