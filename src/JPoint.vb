''' <summary>
''' Builds coordinate frames at the start (bottom) and end (top) faces of one extrude shape of a
''' part, each kept in sizebox-local form and in parent space. The constructor picks the shape from
''' the part's history, then calls calcStartPoint and calcEndPoint. Each of these reads the shape's
''' sizebox size, anchor position and the bottom or top draft angle and orientation. Each builds a
''' local matrix from a rotation by the draft angle and a translation to the sizebox center, shifted
''' by half the slant rise. It then combines that matrix with the part's sizebox-to-parent
''' transform. For a nonzero draft, the combined matrix's rotation is set again about an axis
''' carried into the combined orientation while its position is kept. All four matrices are computed
''' once in the constructor and exposed read-only.
''' </summary>
Public Class JPoint
    ''' <summary>
    ''' These are the parent-space frames at the start and end faces, the results of combining the
    ''' local frames with the part's sizebox-to-parent transform.
    ''' </summary>
    Private m_cMtrxStart As ICAOCommon.ICMatrix4d
    Private m_cMtrxEnd As ICAOCommon.ICMatrix4d
    ''' <summary>
    ''' These are the frames relative to the shape's sizebox: a draft rotation plus a translation
    ''' from the anchor to the face center.
    ''' </summary>
    Private m_cLocMtrxStart As ICAOCommon.ICMatrix4d
    Private m_cLocMtrxEnd As ICAOCommon.ICMatrix4d
    ''' <summary>
    ''' This is the part passed in, whose sizebox-to-parent transform places the local frames.
    ''' </summary>
    Private m_objShapePart As Object
    ''' <summary>
    ''' This is the extrude shape selected in the constructor. It is the source of every size,
    ''' anchor and draft value.
    ''' </summary>
    Private m_objISHape As Object

    Public Sub New(ByVal objShapePart As Object)
        m_objShapePart = objShapePart
        m_cMtrxStart = New ICAOCommon.ICMatrix4d
        m_cMtrxEnd = New ICAOCommon.ICMatrix4d
        m_cLocMtrxStart = New ICAOCommon.ICMatrix4d
        m_cLocMtrxEnd = New ICAOCommon.ICMatrix4d

        Dim nshapes, i As Integer
        ' Only the first history component's shapes are scanned.
        nshapes = m_objShapePart.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
        For i = 1 To nshapes
            m_objISHape = m_objShapePart.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
            ' The loop stops at the first unsuppressed extrude whose sizebox height exceeds 1. If
            ' none qualifies, m_objISHape keeps the last shape visited. If the history holds no
            ' shapes, it stays Nothing and the calculations fail on member access.
            If m_objISHape.suppressed = False And m_objISHape.type = IronCADCOMInterop.EyeShapeTypes.triExtrudeShape Then
                Dim objSizeBox As Object = m_objISHape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
                Dim dSW As Double = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value

                If dSW > 1 Then
                    Exit For
                End If
            End If
        Next

        ' Both calculations must run after the shape is chosen, since they read m_objISHape.
        calcStartPoint()
        calcEndPoint()
    End Sub

    Public ReadOnly Property StartMatrix() As ICAOCommon.ICMatrix4d
        Get
            Return m_cMtrxStart
        End Get
    End Property

    Public ReadOnly Property LocalStartMatrix() As ICAOCommon.ICMatrix4d
        Get
            Return m_cLocMtrxStart
        End Get
    End Property


    Public ReadOnly Property EndMatrix() As ICAOCommon.ICMatrix4d
        Get
            Return m_cMtrxEnd
        End Get
    End Property

    Public ReadOnly Property LocalEndMatrix() As ICAOCommon.ICMatrix4d
        Get
            Return m_cLocMtrxEnd
        End Get
    End Property

    Private Sub calcStartPoint()
        Dim cIcad As New ICAOCommon.ICShape
        cIcad.Shape = m_objISHape
        m_cMtrxStart = cIcad.PositionTransform
        Dim dAngle As Double, dOrientation As Double, dRotate As Double, dEndOrientation As Double
        Dim dX As Double, dY As Double, dZ As Double
        ' dZ, the shape's own Z position, is used only while the draft offset is computed.
        m_cMtrxStart.GetTranslation(dX, dY, dZ)

        Dim dVX As Double, dVY As Double, dVZ As Double
        GetSizeBox(dVX, dVY, dVZ)
        getTaperReshapeInfo(dAngle, dOrientation, dRotate, dEndOrientation)

        Dim dXs As Double, dYs As Double, dZs As Double
        ' The anchor offset is subtracted so the frame sits at the sizebox center. With length 200
        ' and anchor X 0, dXTrans is 100.
        Utils.GetShapeAnchorPosition(m_objISHape, dXs, dYs, dZs)

        Dim dXTrans As Double = (dVX / 2) - dXs
        Dim dYTrans As Double = (dVY / 2) - dYs
        Dim dZTrans As Double
        Dim vB As New ICAOCommon.ICVector4d
        Dim dAngleB As Double

        ' A sloped bottom face raises the frame by half the rise across the sloped side. With dVX
        ' 200 and a 45° draft at orientation 0, dZTrans = 200 * tan(45°) / 2 = 100. Orientations
        ' 0/180 slope along the length and tilt about ±Y. Orientations 90/270 slope along the
        ' width and tilt about ±X.
        If dAngle <> 0 Then
            If (dOrientation = 0) Or (dOrientation = 180) Then
                dZTrans = dVX * Math.Tan(Math.Abs(dAngle) * (Math.PI / 180))
                dZTrans = dZTrans / 2
                m_cMtrxStart.SetTranslation(0, 0, dZ + dZTrans)
                If dOrientation = 0 Then
                    vB.SetPosition(0, -1, 0)
                    dAngleB = -(dAngle)
                Else
                    vB.SetPosition(0, 1, 0)
                    dAngleB = -(dAngle)
                End If
            ElseIf (dOrientation = 90) Or (dOrientation = 270) Then
                dZTrans = dVY * Math.Tan(Math.Abs(dAngle) * (Math.PI / 180))
                dZTrans = dZTrans / 2
                m_cMtrxStart.SetTranslation(0, 0, dZ + dZTrans)
                If dOrientation = 270 Then
                    vB.SetPosition(1, 0, 0)
                    dAngleB = (Math.Abs(dAngle))
                Else
                    vB.SetPosition(-1, 0, 0)
                    dAngleB = (Math.Abs(dAngle))
                End If
            End If
        Else
            ' With no draft the frame stays at z 0 and gets a 0.0001 rotation about +Y. An
            ' unlisted orientation with a nonzero draft leaves dZTrans and dAngleB at 0.
            dZTrans = 0
            vB.SetPosition(0, 1, 0)
            dAngleB = 0.0001
        End If

        ' The local frame is the tilt followed by the move to the bottom face center.
        m_cLocMtrxStart.SetRotationAboutArbitraryAxis(vB, dAngleB)
        m_cLocMtrxStart.SetTranslation(dXTrans, dYTrans, dZTrans)

        Dim dFita As Double
        Dim vRot As New ICAOCommon.ICVector4d
        cIcad.Shape = m_objShapePart
        ' The part, not the shape, supplies the sizebox-to-parent transform.
        Dim m_cSize As ICAOCommon.ICMatrix4d = cIcad.SizeboxToParentTransform
        m_cMtrxStart = m_cLocMtrxStart.MultiplyByMatrix(m_cSize)
        ' The combined rotation's axis and angle are extracted so that axes defined locally can be
        ' turned into the combined orientation.
        m_cMtrxStart.GetVectorAxisAndAngle(vRot, dFita)

        ' For a drafted bottom face, the translation is read first and reapplied last so that the
        ' rotation calls end with the position computed from the combination. Angles become 180 -
        ' 3 * dAngleB, or 180 + 3 * dAngleB for orientation 270. A 10° draft at orientation 0
        ' gives dAngleB -10 and 210.
        If dAngle <> 0 Then
            Dim vRotB As New ICAOCommon.ICVector4d
            m_cMtrxStart.GetTranslation(dX, dY, dZ)
            vRotB.SetPosition(0, 0, 1)
            vRotB.RotateAboutArbitraryAxis(vRot, dFita)
            If dOrientation = 180 Then
                ' For orientations 0 and 180, a 180 rotation about the carried Z axis is set
                ' before the tilt about the carried ±Y axis.
                m_cMtrxStart.SetRotationAboutArbitraryAxis(vRotB, 180)
                vRotB.SetPosition(0, 1, 0)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxStart.SetRotationAboutArbitraryAxis(vRotB, 180 - (dAngleB * 3))
            ElseIf dOrientation = 0 Then
                m_cMtrxStart.SetRotationAboutArbitraryAxis(vRotB, 180)
                vRotB.SetPosition(0, -1, 0)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxStart.SetRotationAboutArbitraryAxis(vRotB, 180 - (dAngleB * 3))
            ElseIf dOrientation = 90 Then
                vRotB.SetPosition(-1, 0, 0)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxStart.SetRotationAboutArbitraryAxis(vRotB, 180 - (dAngleB * 3))
            ElseIf dOrientation = 270 Then
                vRotB.SetPosition(-1, 0, 0)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxStart.SetRotationAboutArbitraryAxis(vRotB, 180 + (dAngleB * 3))
            End If
            m_cMtrxStart.SetTranslation(dX, dY, dZ)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors calcStartPoint for the top face using the top draft, called dRotate here, and its
    ''' orientation. The local frame sits at height dVZ - dZTrans, so a height of 500 with a rise of
    ''' 100 gives 400.
    ''' </summary>
    Private Sub calcEndPoint()
        Dim cIcad As New ICAOCommon.ICShape
        cIcad.Shape = m_objISHape
        m_cMtrxEnd = cIcad.PositionTransform
        Dim dAngle As Double, dOrientation As Double, dRotate As Double, dEndOrientation As Double
        Dim dX As Double, dY As Double, dZ As Double
        m_cMtrxEnd.GetTranslation(dX, dY, dZ)

        Dim dVX As Double, dVY As Double, dVZ As Double
        GetSizeBox(dVX, dVY, dVZ)
        getTaperReshapeInfo(dAngle, dOrientation, dRotate, dEndOrientation)
        Dim dXs As Double, dYs As Double, dZs As Double
        Utils.GetShapeAnchorPosition(m_objISHape, dXs, dYs, dZs)
        Dim dXTrans As Double = (dVX / 2) - dXs
        Dim dYTrans As Double = (dVY / 2) - dYs
        Dim dZTrans As Double
        Dim vB As New ICAOCommon.ICVector4d
        Dim dAngleB As Double
        ' Unlike the start frame, dAngleB is -dRotate for all four orientations, including 90 and
        ' 270.
        If dRotate <> 0 Then
            If (dEndOrientation = 0) Or (dEndOrientation = 180) Then
                dZTrans = dVX * Math.Tan(Math.Abs(dRotate) * (Math.PI / 180))
                dZTrans = dZTrans / 2
                m_cMtrxEnd.SetTranslation(0, 0, dZ + (dVZ - dZTrans))
                If (dEndOrientation = 0) Then
                    vB.SetPosition(0, 1, 0)
                    dAngleB = -(dRotate)
                Else
                    vB.SetPosition(0, -1, 0)
                    dAngleB = -(dRotate)
                End If

            ElseIf (dEndOrientation = 90) Or (dEndOrientation = 270) Then
                dZTrans = dVY * Math.Tan(Math.Abs(dRotate) * (Math.PI / 180))
                dZTrans = dZTrans / 2
                m_cMtrxEnd.SetTranslation(0, 0, dZ + (dVZ - dZTrans))

                If dEndOrientation = 270 Then
                    vB.SetPosition(1, 0, 0)
                    dAngleB = -(dRotate)
                Else
                    vB.SetPosition(-1, 0, 0)
                    dAngleB = -(dRotate)
                End If
            End If
        Else
            dZTrans = 0
            vB.SetPosition(0, 1, 0)
            dAngleB = 0.0001
        End If
        m_cLocMtrxEnd.SetRotationAboutArbitraryAxis(vB, dAngleB)
        ' The end frame's Z is the top of the sizebox minus half the slant rise.
        m_cLocMtrxEnd.SetTranslation(dXTrans, dYTrans, dVZ - dZTrans)

        Dim dFita As Double
        Dim vRot As New ICAOCommon.ICVector4d
        cIcad.Shape = m_objShapePart
        Dim m_cSize As ICAOCommon.ICMatrix4d = cIcad.SizeboxToParentTransform
        m_cMtrxEnd = m_cLocMtrxEnd.MultiplyByMatrix(m_cSize)
        m_cMtrxEnd.GetVectorAxisAndAngle(vRot, dFita)

        ' For a drafted top face the angle is ±3 * dAngleB with no 180 base. At orientation 0 with
        ' dRotate 10, dAngleB is -10 and the angle set is 30. Each branch saves and restores the
        ' translation around the rotation call.
        If dRotate <> 0 Then
            Dim vRotB As New ICAOCommon.ICVector4d
            If dEndOrientation = 180 Then
                vRotB.SetPosition(0, 1, 0)
                m_cMtrxEnd.GetTranslation(dX, dY, dZ)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxEnd.SetRotationAboutArbitraryAxis(vRotB, (dAngleB * 3))
                m_cMtrxEnd.SetTranslation(dX, dY, dZ)
            ElseIf dEndOrientation = 0 Then
                vRotB.SetPosition(0, 1, 0)
                m_cMtrxEnd.GetTranslation(dX, dY, dZ)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxEnd.SetRotationAboutArbitraryAxis(vRotB, -(dAngleB * 3))
                m_cMtrxEnd.SetTranslation(dX, dY, dZ)
            ElseIf dEndOrientation = 90 Then
                vRotB.SetPosition(1, 0, 0)
                m_cMtrxEnd.GetTranslation(dX, dY, dZ)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxEnd.SetRotationAboutArbitraryAxis(vRotB, (dAngleB * 3))
                m_cMtrxEnd.SetTranslation(dX, dY, dZ)
            ElseIf dEndOrientation = 270 Then
                vRotB.SetPosition(1, 0, 0)
                m_cMtrxEnd.GetTranslation(dX, dY, dZ)
                vRotB.RotateAboutArbitraryAxis(vRot, dFita)
                m_cMtrxEnd.SetRotationAboutArbitraryAxis(vRotB, -(dAngleB * 3))
                m_cMtrxEnd.SetTranslation(dX, dY, dZ)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the chosen shape's sizebox length, width and height, which are used as X, Y and Z
    ''' extents.
    ''' </summary>
    Private Sub GetSizeBox(ByRef dl As Double, ByRef dW As Double, ByRef dH As Double)
        Dim objSizeBox As Object = _
            m_objISHape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        dl = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triLength).Value
        dW = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triWidth).Value
        dH = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value
    End Sub

    ''' <summary>
    ''' Outputs are, in order, bottom angle, bottom orientation, top angle and top orientation, all
    ''' read from the shape's first sweep component. The callers branch on orientations of exactly
    ''' 0, 90, 180 or 270.
    ''' </summary>
    Public Sub getTaperReshapeInfo(ByRef dSAngle As Double, ByRef dOrientation As Double, ByRef dEndAngle As Double, ByRef dEndOrientation As Double)
        Dim cSweepComp As Object = m_objISHape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)

        dEndAngle = cSweepComp.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneTop).Value
        dSAngle = cSweepComp.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneBottom).Value

        dEndOrientation = cSweepComp.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientTop).Value
        dOrientation = cSweepComp.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientBottom).Value
    End Sub

End Class
