' Builds the placement matrices for a steel profile's side faces and end cuts, and sets or resets
' the profile's length. Each matrix method follows the same path: it reads the profile's size box,
' position and anchor; builds an ICMatrix4d from a rotation plus a translation converted out of
' page units; and flattens it row by row into the 16-value array the IronCAD math utility needs to
' create a ZMathMatrix. Length changes write the size box height and then refresh the connectors.
' The stair helpers reuse the same size box and position components.
Option Strict Off
Option Explicit On

Imports ICAOCommon
Imports System.Math
Imports IPROMain

Partial Public Class IPROSteels

#Region "Calculate Path"

    ''' <summary>
    ''' Returns a frame on one of the four long faces near the profile's start, chosen by iIdx 1 to
    ''' 4, or Nothing when no steel shape is found. Any other iIdx sets no rotation or translation,
    ''' so the result is whatever a new ICMatrix4d holds.
    ''' </summary>
    Private Function getBottomLatMatrix(ByVal iIdx As Integer) As interop.ICApiIronCAD.ZMathMatrix
        Dim objMatrix As ICMatrix4d = Nothing
        Dim actMatrix As interop.ICApiIronCAD.ZMathMatrix = Nothing
        Dim objISteel As Object = GetIShapeSteel()
        Dim x As Double, y As Double, z As Double
        Dim xc As Double, yc As Double, zc As Double
        Dim xa As Double, ya As Double, za As Double

        If objISteel Is Nothing Then
            Exit Function
        End If

        'Proviamo a capire come costruire un asse
        objMatrix = New ICMatrix4d()
        ' The size box fills x, y and z with its length, width and height; z is the extrusion
        ' length that SetSteelLength writes.
        GetSizeBox(objISteel, x, y, z)

        GetShapePosition(objISteel, xc, yc, zc)
        GetShapeAnchorPosition(objISteel, xa, ya, za)

        ' dx and dy are the offsets from the anchor to the centre of the section. For example,
        ' with x = 200 and xa = 50, dx = 50, so the face offsets below are measured from the
        ' section centre.
        Dim dx As Double = x / 2.0 - xa
        Dim dy As Double = y / 2.0 - ya

        Dim vtAxisRot As New ICVector4d

        Select Case iIdx
            Case 1 ' Face 1
                ' Face 1 turns 90 degrees about +Y and moves half the X size to the +X side. Its Z
                ' is zc plus that same half size, so with x = 200 the frame sits 100 above zc.
                vtAxisRot.SetPosition(0, 1.0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dx + x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dy, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
            Case 2 ' Face 2
                ' Face 2 turns about -X and moves to the +Y side, using half the Y size for both
                ' the side offset and the height above zc.
                vtAxisRot.SetPosition(-1.0, 0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dx, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dy + y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
            Case 3 ' Face 3
                ' Face 3 mirrors face 1 on the -X side: with x = 200 and dx = 0, X becomes -100.
                vtAxisRot.SetPosition(0, -1.0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dx - x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dy, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
            Case 4 ' Face 4
                ' Face 4 mirrors face 2 on the -Y side.
                vtAxisRot.SetPosition(1.0, 0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dx, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dy - y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
        End Select

        ' The 4x4 matrix is copied row by row, so entry (row r, column c) lands at index r*4 + c;
        ' for example, Value(1, 2) goes to index 6.
        Dim dTransfMatrix(15) As Double
        Dim i As Integer = 0
        For iC1 As Integer = 0 To 3
            For iC2 As Integer = 0 To 3
                dTransfMatrix(i) = objMatrix.Value(iC1, iC2)
                i = i + 1
            Next
        Next

        ' m_cIZElement.Application is used through its IZMathUtility interface to turn the flat
        ' array into the API's matrix type.
        Dim iZUtility As interop.ICApiIronCAD.IZMathUtility = m_cIZElement.Application
        Dim zMatrix As interop.ICApiIronCAD.ZMathMatrix = iZUtility.CreateMathMatrix(dTransfMatrix)
        actMatrix = zMatrix

        Return actMatrix
    End Function

    ''' <summary>
    ''' Same four face frames as getBottomLatMatrix, but placed near the far end of the profile
    ''' rather than near its start.
    ''' </summary>
    Private Function getTopLatMatrix(ByVal iIdx As Integer) As interop.ICApiIronCAD.ZMathMatrix
        Dim objMatrix As ICMatrix4d = Nothing
        Dim actMatrix As interop.ICApiIronCAD.ZMathMatrix = Nothing
        Dim objISteel As Object = GetIShapeSteel()
        Dim x As Double, y As Double, z As Double
        Dim xc As Double, yc As Double, zc As Double
        Dim xa As Double, ya As Double, za As Double

        If objISteel Is Nothing Then
            Exit Function
        End If

        'Proviamo a capire come costruire un asse
        objMatrix = New ICMatrix4d()
        GetSizeBox(objISteel, x, y, z)

        GetShapePosition(objISteel, xc, yc, zc)
        GetShapeAnchorPosition(objISteel, xa, ya, za)

        Dim dx As Double = x / 2.0 - xa
        Dim dy As Double = y / 2.0 - ya

        Dim vtAxisRot As New ICVector4d

        Select Case iIdx
            Case 1 ' Face 1
                vtAxisRot.SetPosition(0, 1.0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dx + x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dy, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                ' Height is measured back from the end, zc + z minus half the face size. For
                ' example, z = 1000 and x = 200 give zc + 900.
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + z - x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
            Case 2 ' Face 2
                vtAxisRot.SetPosition(-1.0, 0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dx, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dy + y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                ' Faces 2 and 4 step back by half the Y size instead of the X size.
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + z - y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
            Case 3 ' Face 3
                vtAxisRot.SetPosition(0, -1.0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dx - x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dy, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + z - x / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
            Case 4 ' Face 4
                vtAxisRot.SetPosition(1.0, 0, 0)
                Dim dAngle As Double = 90
                objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle)

                Dim dX1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, dx, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dY1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (dy - y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                Dim dZ1 As Double = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + z - y / 2.0), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                objMatrix.SetTranslation(dX1, dY1, dZ1)
        End Select

        Dim dTransfMatrix(15) As Double
        Dim i As Integer = 0
        For iC1 As Integer = 0 To 3
            For iC2 As Integer = 0 To 3
                dTransfMatrix(i) = objMatrix.Value(iC1, iC2)
                i = i + 1
            Next
        Next

        Dim iZUtility As interop.ICApiIronCAD.IZMathUtility = m_cIZElement.Application
        Dim zMatrix As interop.ICApiIronCAD.ZMathMatrix = iZUtility.CreateMathMatrix(dTransfMatrix)
        actMatrix = zMatrix

        Return actMatrix
    End Function

    ' Nel caso delle conicità inizio/fine la funzione non viene più utilizzata
    ' Vengono utilizzate le proprietà ICutMatrix e ICutAxis dell'elemento
    Private Function getStartPointMatrix() As interop.ICApiIronCAD.ZMathMatrix
        ' Builds the cut frame at the profile's start, tilted by m_dStartTaperAngle when it is
        ' non-zero and flipped 180 degrees about X when it is zero.
        Dim objMatrix As ICMatrix4d = Nothing
        Dim actMatrix As interop.ICApiIronCAD.ZMathMatrix = Nothing
        Dim objISteel As Object = GetIShapeSteel()
        Dim x As Double, y As Double, z As Double
        Dim xc As Double, yc As Double, zc As Double
        Dim xa As Double, ya As Double, za As Double

        If objISteel Is Nothing Then
            Exit Function
        End If

        'Proviamo a capire come costruire un asse
        objMatrix = New ICMatrix4d()
        GetSizeBox(objISteel, x, y, z)

        GetShapeAnchorPosition(objISteel, xa, ya, za)
        GetShapePosition(objISteel, xc, yc, zc)

        Dim dx As Double = x / 2.0 - xa
        Dim dy As Double = y / 2.0 - ya

        Dim dThicknessRotation As Double
        Dim dAngle As Double
        Dim vtAxisRot As New ICVector4d

        ' Orientations 0 and 2 tilt across the X size, and 1 and 3 across the Y size. The frame's
        ' Z is raised by half the height the taper covers, so the tilted plane passes through the
        ' section's mid-depth.
        If m_dStartTaperAngle <> 0 Then
            If m_iStartTaperOrientation = 0 Or m_iStartTaperOrientation = 2 Then
                ' Degrees are converted to radians before Tan. For example, x = 200 and 10 degrees
                ' give 200 × 0.1763 ≈ 35.27, and halving that makes dThicknessRotation ≈ 17.63.
                dThicknessRotation = x * Tan(Abs(m_dStartTaperAngle) * (PI / 180))
                dThicknessRotation = dThicknessRotation / 2.0

                If m_iStartTaperOrientation = 0 Then
                    vtAxisRot.SetPosition(0, 1.0, 0)
                    ' For orientations 0 and 2, the start adds 180 to the taper angle so the frame
                    ' faces back along the profile; the sign of the axis picks the tilt direction.
                    dAngle = 180 + (m_dStartTaperAngle)
                Else
                    vtAxisRot.SetPosition(0, -1.0, 0)
                    dAngle = 180 + (m_dStartTaperAngle)
                End If
            ElseIf m_iStartTaperOrientation = 1 Or m_iStartTaperOrientation = 3 Then
                dThicknessRotation = y * Tan(Abs(m_dStartTaperAngle) * (PI / 180))
                dThicknessRotation = dThicknessRotation / 2.0

                If m_iStartTaperOrientation = 3 Then
                    vtAxisRot.SetPosition(1.0, 0, 0)
                    ' For orientations 1 and 3, only the negated taper angle is used; the 180
                    ' degree flip for these comes from the extra rotations applied further down.
                    dAngle = -m_dStartTaperAngle
                Else
                    vtAxisRot.SetPosition(-1.0, 0, 0)
                    dAngle = -m_dStartTaperAngle
                End If
            End If
        Else
            ' With no taper, the frame is flipped about X. When a start cut is requested, the cut
            ' distance is used as the Z offset, so the cut plane sits m_dblDistStartCut past zc.
            dThicknessRotation = 0
            vtAxisRot.SetPosition(1.0, 0, 0)
            dAngle = 180

            If m_bCreateStartCut = True Then
                dThicknessRotation = m_dblDistStartCut
            End If
        End If

        Dim vtAxisOut As New ICVector4d
        Dim dX1 As Double, dY1 As Double, dZ1 As Double

        If m_dStartTaperAngle <> 0 Then
            Dim vtAxisTest As New ICVector4d
            If m_iStartTaperOrientation = 1 Then
                ' Orientations 1 and 3 get two extra rotations on the matrix before the taper
                ' rotation is applied below; orientations 0 and 2 get none.
                objMatrix.SetRotation(3, -90.0#, True)

                objMatrix.SetRotation(2, 180.0#, True)
            ElseIf m_iStartTaperOrientation = 3 Then
                objMatrix.SetRotation(3, 270.0#, True)

                objMatrix.SetRotation(2, 180.0#, True)
            ElseIf m_iStartTaperOrientation = 0 Then
            ElseIf m_iStartTaperOrientation = 2 Then
            End If
        End If

        dX1 = ConvertFromPageUnitToUnit(m_objShapePart.page, dx, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dY1 = ConvertFromPageUnitToUnit(m_objShapePart.page, dy, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        ' Only Z carries the taper or cut offset; X and Y stay at the section centre.
        dZ1 = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + dThicknessRotation), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        ' The rotation is applied before the translation, so the translation is set on the already
        ' rotated matrix.
        objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle, True)

        objMatrix.SetTranslation(dX1, dY1, dZ1)

        Dim dAngleOut As Double
        objMatrix.GetVectorAxisAndAngle(vtAxisOut, dAngleOut)


        ' Same row-by-row flattening as the face matrices.
        Dim dTransfMatrix(15) As Double
        Dim i As Integer = 0
        For iC1 As Integer = 0 To 3
            For iC2 As Integer = 0 To 3
                dTransfMatrix(i) = objMatrix.Value(iC1, iC2)
                i = i + 1
            Next
        Next

        Dim iZUtility As interop.ICApiIronCAD.IZMathUtility = m_cIZElement.Application
        Dim zMatrix As interop.ICApiIronCAD.ZMathMatrix = iZUtility.CreateMathMatrix(dTransfMatrix)
        actMatrix = zMatrix

        Return actMatrix
    End Function


    ''' <summary>
    ''' Builds the cut frame at the profile's end. It mirrors getStartPointMatrix, but the offset is
    ''' taken back from zc + z and no 180 degree flip about X is added when there is no taper.
    ''' </summary>
    Private Function getEndPointMatrix() As interop.ICApiIronCAD.ZMathMatrix
        Dim objMatrix As ICMatrix4d = Nothing
        Dim actMatrix As interop.ICApiIronCAD.ZMathMatrix = Nothing
        Dim objISteel As Object = GetIShapeSteel()
        Dim x As Double, y As Double, z As Double
        Dim xc As Double, yc As Double, zc As Double
        Dim xa As Double, ya As Double, za As Double

        If objISteel Is Nothing Then
            Exit Function
        End If

        'Proviamo a capire come costruire un asse
        objMatrix = New ICMatrix4d()
        GetSizeBox(objISteel, x, y, z)

        GetShapeAnchorPosition(objISteel, xa, ya, za)
        GetShapePosition(objISteel, xc, yc, zc)

        Dim dx As Double = x / 2.0 - xa
        Dim dy As Double = y / 2.0 - ya

        Dim dThicknessRotation As Double
        Dim dAngle As Double
        Dim vtAxisRot As New ICVector4d

        ' The taper height is computed as at the start. Here every orientation uses the negated
        ' angle, and only the axis sign differs between the two members of each pair.
        If m_dEndTaperAngle <> 0 Then
            If m_iEndTaperOrientation = 0 Or m_iEndTaperOrientation = 2 Then
                dThicknessRotation = x * Tan(Abs(m_dEndTaperAngle) * (PI / 180))
                dThicknessRotation = dThicknessRotation / 2.0

                If m_iEndTaperOrientation = 0 Then
                    vtAxisRot.SetPosition(0, 1.0, 0)
                    dAngle = -m_dEndTaperAngle
                Else
                    vtAxisRot.SetPosition(0, -1.0, 0)
                    dAngle = -m_dEndTaperAngle
                End If
            ElseIf m_iEndTaperOrientation = 1 Or m_iEndTaperOrientation = 3 Then
                dThicknessRotation = y * Tan(Abs(m_dEndTaperAngle) * (PI / 180))
                dThicknessRotation = dThicknessRotation / 2.0

                If m_iEndTaperOrientation = 3 Then
                    vtAxisRot.SetPosition(1.0, 0, 0)
                    dAngle = -m_dEndTaperAngle
                Else
                    vtAxisRot.SetPosition(-1.0, 0, 0)
                    dAngle = -m_dEndTaperAngle
                End If
            End If
        Else
            ' With no taper, the end cut distance alone sets the offset, and the rotation gets a
            ' zero axis and an angle of 0.
            dThicknessRotation = 0
            If m_bCreateEndCut = True Then
                dThicknessRotation = m_dblDistEndCut
            End If
            vtAxisRot.SetPosition(0, 0, 0)
            dAngle = 0
        End If

        Dim dX1 As Double, dY1 As Double, dZ1 As Double

        ' Each non-zero taper orientation gets a rotation before the taper rotation. Orientations
        ' 0 and 2 both turn 180; orientation 1 turns -90 and orientation 3 turns 270, which is the
        ' same turn.
        If m_dEndTaperAngle <> 0 Then
            Dim vtAxisTest As New ICVector4d

            If m_iEndTaperOrientation = 1 Then
                objMatrix.SetRotation(3, -90.0#, True)
            ElseIf m_iEndTaperOrientation = 3 Then
                objMatrix.SetRotation(3, 270.0#, True)
            ElseIf m_iEndTaperOrientation = 0 Then
                objMatrix.SetRotation(3, 180.0#, True)
            ElseIf m_iEndTaperOrientation = 2 Then
                objMatrix.SetRotation(3, 180.0#, True)
            End If
        End If

        Dim vtAxisOut As New ICVector4d

        objMatrix.SetRotationAboutArbitraryAxis(vtAxisRot, dAngle, True)

        dX1 = ConvertFromPageUnitToUnit(m_objShapePart.page, dx, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        dY1 = ConvertFromPageUnitToUnit(m_objShapePart.page, dy, ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        ' The frame is pulled back from the end. For example, z = 1000 with a 20 end cut gives zc
        ' + 980, and a taper uses its half height instead.
        dZ1 = ConvertFromPageUnitToUnit(m_objShapePart.page, (zc + z - dThicknessRotation), ICAOCommon.UnitUtils.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        objMatrix.SetTranslation(dX1, dY1, dZ1)

        Dim dAngleOut As Double
        objMatrix.GetVectorAxisAndAngle(vtAxisOut, dAngleOut)

        Dim dTransfMatrix(15) As Double
        Dim i As Integer = 0
        For iC1 As Integer = 0 To 3
            For iC2 As Integer = 0 To 3
                dTransfMatrix(i) = objMatrix.Value(iC1, iC2)
                i = i + 1
            Next
        Next

        Dim iZUtility As interop.ICApiIronCAD.IZMathUtility = m_cIZElement.Application
        Dim zMatrix As interop.ICApiIronCAD.ZMathMatrix = iZUtility.CreateMathMatrix(dTransfMatrix)
        actMatrix = zMatrix

        Return actMatrix
    End Function


#End Region 'Calculate Path

#Region "Set Length"

    ''' <summary>
    ''' Sets the extrusion length of the given steel by writing dLen into the height of its first
    ''' size box, then refreshes the connectors.
    ''' </summary>
    Public Sub SetSteelLength(ByVal objShapeSteel As Object, ByVal dLen As Double)

        Dim objISteel As Object = GetIShapeSteel(objShapeSteel)
        ' Only the first size box component is used, the same one GetSizeBox reads.
        Dim objBaseProfile As Object = objISteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        objBaseProfile.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value = dLen

        'Aggiorno tutti i connettori
        Try
            ' Any error from the connector refresh is swallowed, so the new length stays in place
            ' even when the connectors cannot be updated.
            UpdateConnectors()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads length, width and height from the shape's first size box into the three ByRef
    ''' arguments; the matrix methods call it first to get x, y and z.
    ''' </summary>
    Private Sub GetSizeBox(ByVal objISHape As Object, ByRef dl As Double, ByRef dW As Double, ByRef dH As Double)
        Dim objBaseProfile As Object = objISHape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)

        dl = objBaseProfile.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triLength).Value
        dW = objBaseProfile.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triWidth).Value
        dH = objBaseProfile.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value
    End Sub


#End Region 'Set Length

#Region "Stairs"

    ''' <summary>
    ''' Taper orientations (0, 90, 180, 270 degrees as 0 to 3) a stair stringer's cuts take. Both
    ''' tilt the cut about the profile's X axis, the axis the stringer is turned about, one each way.
    ''' </summary>
    Public Enum T_ORIENTATION
        ''' <summary>
        ''' The values 1 and 3 match the orientation codes that the start and end matrix methods
        ''' handle with the Y size and a rotation about the X axis.
        ''' </summary>
        C_LSX = 1
        C_TDX = 3
    End Enum

    ''' <summary>
    ''' The thickness, in page units, of the profile face the steps and railing posts are screwed
    ''' to: the profile's own thickness when it has one, else the web value (field 4) of its data row.
    ''' </summary>
    Public ReadOnly Property ThicknessForStairs() As Double
        Get
            ' A positive m_dblS is returned directly, converted from m_iUnit to scene units; the
            ' data file is read only when it is zero or negative.
            If m_dblS > 0 Then Return ConvertToSceneUnit(m_objShapePart.page, m_dblS, m_iUnit)
            Dim strFolder As String = GetLibraryDataFolder(m_iIDNorma)
            ' When the norm has no library data folder, the path falls back to the user norm
            ' folder built from m_strUserNormative.
            If strFolder = "" Then strFolder = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
            Dim iUnit As ICAOCommon.UnitUtils.ICUnit
            Dim vElement() As String = Nothing
            ' AndAlso keeps vElement untouched when the lookup fails, and the length test ensures
            ' index 4 exists. Val turns a non-numeric field into 0, and the value is converted
            ' from the unit the file row reports.
            If GetComponentData(strFolder & GetLibraryCompFolder(0) & m_strDataFile, m_strCodice, iUnit, vElement) AndAlso vElement.Length > 4 Then
                Return ConvertToSceneUnit(m_objShapePart.page, Val(vElement(4)), iUnit)
            End If
            ' The result is 0 when the row is missing or has fewer than five fields.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Gives the profile the length dLen again from its own start: the extrude goes back to Z 0,
    ''' where an extend may have moved it, and takes the new length.
    ''' </summary>
    Public Sub ResetSteelLength(ByVal objShapeSteel As Object, ByVal dLen As Double)
        Dim objISteel As Object = GetIShapeSteel(objShapeSteel)
        ' The position Z is zeroed before the length is written, so the connector refresh inside
        ' SetSteelLength sees both changes together.
        objISteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1).Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Value = 0
        SetSteelLength(objShapeSteel, dLen)
    End Sub

#End Region

End Class
