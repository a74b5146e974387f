' Keeps a stair's run, rise, width, angle and inclined length in step with an IronCAD preview part
' built as a size box, and places the two side stringers along it. The box Length holds the
' horizontal run, its Width the rise and its Height the stair width. Getters convert box sizes
' through IPROUnits from system length units to page units and cache them in fields. Setters
' convert the other way, write the box, update the part and the active document, then redraw. The
' height, length and width getters also copy the part's position transform into m_cIZMtrxPart,
' which the change check and both stringer routines build on, so one of those getters must run
' before them.
Option Strict Off
Option Explicit On

Imports System.Math
Imports BradeToC
Imports interop

Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinListView

Partial Public Class IPROSteelStairs

    ''' <summary>
    ''' Takes the inclined length and pushes only its horizontal projection to the box: 5000 at a
    ''' 30° angle gives 5000 × cos 30° ≈ 4330 as the box Length. Only the inclined-length field
    ''' takes dl; the run field is left as it was. An exception lands in the empty Catch, so the
    ''' function returns False.
    ''' </summary>
    Public Function SetStairRealLength(dl As Double) As Boolean
        Try
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview

                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)
                ' m_dblStairsAngle is in degrees, so it is turned into radians before the cosine.
                Dim dRealH As Double = dl * Math.Cos(m_dblStairsAngle * Math.PI / 180)
                Dim dH = cGARSAVIKUnits.ConvertUnits(Nothing, dRealH, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

                cIZSizeBox.Length = dH

                Dim cIZPart As ICApiIronCAD.IZPart = m_cIZPartPreview
                cIZPart.Update()

                Dim cTmpIZSceneDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
                cTmpIZSceneDoc.Update()
                cTmpIZSceneDoc.Redraw()
            End If

            m_dblStairsRealLength = dl

            Return True
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reads the rise from the box Width. Outside user-set step mode it rejects any rise that
    ''' yields two steps or fewer by writing the cached height back into the box. On an exception it
    ''' returns 0.
    ''' </summary>
    Public Function GetStairHeight() As Double
        Try
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSceneElement As ICApiIronCAD.IZSceneElement
                cIZSceneElement = m_cIZPartPreview

                ' Caching the transform here gives IsMatrixPositionChanged and the stringer
                ' placement a reference position.
                Dim cIZMathMatrix As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform
                m_cIZMtrxPart = cIZMathMatrix.Copy


                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview
                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)

                Dim dH = cGARSAVIKUnits.ConvertUnits(Nothing, cIZSizeBox.Width, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                Try
                    If m_bNumStepSetByUser = False Then
                        ' With a climb of 180, a rise of 500 gives Int(2.78) = 2 and is rejected,
                        ' while 600 gives 3 and is accepted. With a climb of zero the division
                        ' gives infinity, the Integer conversion overflows, and the inner Try
                        ' leaves the cached height as it was.
                        Dim iStep As Integer = Int(dH / m_dblClimbing)
                        If iStep <= 2 Then
                            Dim rW = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                            cIZSizeBox.Width = rW
                        Else
                            m_dblStairsHeight = dH
                        End If
                    Else
                        m_dblStairsHeight = dH
                    End If
                Catch ex As Exception

                End Try


            End If
            Return m_dblStairsHeight
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Applies the same more-than-two-steps rule as GetStairHeight, then derives angle and inclined
    ''' length from the cached height. If the new value is rejected, the box is rewritten with the
    ''' old height, yet the function still returns True.
    ''' </summary>
    Public Function SetStairHeight(dH As Double) As Boolean
        Try
            Try
                If m_bNumStepSetByUser = False Then
                    Dim iStep As Integer = Int(dH / m_dblClimbing)
                    If iStep > 2 Then
                        m_dblStairsHeight = dH
                    End If
                Else
                    m_dblStairsHeight = dH
                End If
            Catch ex As Exception

            End Try
            Try
                ' Run 3000 and rise 1800 give tan = 0.6, so the angle is about 30.96°. Double
                ' division by a zero run gives infinity rather than an error, and the angle
                ' becomes 90°.
                Dim dTagent = (m_dblStairsHeight) / (m_dblStairsLength)
                Dim dAngleRad = Math.Atan(dTagent)
                m_dblStairsAngle = (dAngleRad) * 180 / Math.PI
            Catch ex As Exception

            End Try

            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview

                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)
                ' Uses the field rather than dH, so a rejected value never reaches the box.
                Dim rW = cGARSAVIKUnits.ConvertUnits(Nothing, m_dblStairsHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

                cIZSizeBox.Width = rW
                Dim cIZPart As ICApiIronCAD.IZPart = m_cIZPartPreview
                cIZPart.Update()

                Dim cTmpIZSceneDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
                cTmpIZSceneDoc.Update()
                cTmpIZSceneDoc.Redraw()
            End If

            ' Same example: √(3000² + 1800²) ≈ 3498.6, the inclined length that SetStairAngle
            ' later keeps fixed.
            m_dblStairsRealLength = Math.Sqrt(m_dblStairsLength * m_dblStairsLength + m_dblStairsHeight * m_dblStairsHeight)

            Return True
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reports True only when the part has moved beyond a 1e-7 tolerance since the last getter
    ''' cached its transform. Otherwise it falls through and returns the default False.
    ''' m_cIZMtrxPart must already be set whenever a preview part exists.
    ''' </summary>
    Public Function IsMatrixPositionChanged() As Boolean
        If Not m_cIZPartPreview Is Nothing Then
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement
            cIZSceneElement = m_cIZPartPreview

            Dim cIZMathMatrix As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform

            If Not (m_cIZMtrxPart.IsEqual(cIZMathMatrix, 0.0000001)) Then
                Return True
            Else

            End If

        Else

        End If
    End Function
    ''' <summary>
    ''' Reads the horizontal run from the box Length and also refreshes the cached transform.
    ''' Without a preview part it returns the cached run.
    ''' </summary>
    Public Function GetStairLength() As Double
        Try
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSceneElement As ICApiIronCAD.IZSceneElement
                cIZSceneElement = m_cIZPartPreview

                Dim cIZMathMatrix As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform
                m_cIZMtrxPart = cIZMathMatrix.Copy

                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview
                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)

                m_dblStairsLength = cGARSAVIKUnits.ConvertUnits(Nothing, cIZSizeBox.Length, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)

            End If

            Return m_dblStairsLength
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Writes the run, then recomputes inclined length and angle from the cached height. A zero run
    ''' gives a 90° angle, not an exception.
    ''' </summary>
    Public Function SetStairLength(dL As Double) As Boolean
        Try
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview

                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)
                Dim dL1 = cGARSAVIKUnits.ConvertUnits(Nothing, dL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

                cIZSizeBox.Length = dL1

                Dim cIZPart As ICApiIronCAD.IZPart = m_cIZPartPreview
                cIZPart.Update()

                Dim cTmpIZSceneDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
                cTmpIZSceneDoc.Update()
                cTmpIZSceneDoc.Redraw()
            End If

            m_dblStairsLength = dL

            m_dblStairsRealLength = Math.Sqrt(m_dblStairsLength * m_dblStairsLength + m_dblStairsHeight * m_dblStairsHeight)
            Try
                Dim dTagent = (m_dblStairsHeight) / (m_dblStairsLength)
                Dim dAngleRad = Math.Atan(dTagent)
                m_dblStairsAngle = (dAngleRad) * 180 / Math.PI
            Catch ex As Exception

            End Try

            Return True
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' The stair width lives in the box Height, the third box dimension, not its Width.
    ''' </summary>
    Public Function GetStairWidth() As Double
        Try
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSceneElement As ICApiIronCAD.IZSceneElement
                cIZSceneElement = m_cIZPartPreview

                Dim cIZMathMatrix As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform
                m_cIZMtrxPart = cIZMathMatrix.Copy

                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview
                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)

                m_dblStairsWidth = cGARSAVIKUnits.ConvertUnits(Nothing, cIZSizeBox.Height, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)

            End If

            Return m_dblStairsWidth
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Writes the stair width into the box Height. The stringer routines later use it to offset the
    ''' right stringer.
    ''' </summary>
    Public Function SetStairWidth(dW As Double) As Boolean
        Try
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview

                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)
                Dim dW1 = cGARSAVIKUnits.ConvertUnits(Nothing, dW, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

                cIZSizeBox.Height = dW1

                Dim cIZPart As ICApiIronCAD.IZPart = m_cIZPartPreview
                cIZPart.Update()

                Dim cTmpIZSceneDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
                cTmpIZSceneDoc.Update()
                cTmpIZSceneDoc.Redraw()
            End If
            m_dblStairsWidth = dW
            Return True
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Outside user-set mode the count is recomputed each call: rise 3000 and climb 180 give
    ''' Int(16.67) = 16, or 15 when no landing is placed. In user-set mode the stored count is
    ''' returned unchanged. −1 signals an exception, such as the overflow from a zero climb.
    ''' </summary>
    Public Function GetNumberOfSteps() As Integer
        Try
            If m_bNumStepSetByUser = False Then
                m_iStepNumber = Int(m_dblStairsHeight / m_dblClimbing)
                'se non devo mettere pianerottolo tolgo lo spazio di pianerottolo
                If m_bPlaceLanding = False Then
                    m_iStepNumber -= 1
                End If
                Return m_iStepNumber
            Else
                Return m_iStepNumber
            End If
        Catch ex As Exception
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Spreads the leftover rise over the step count so the climbs add up to the full height. In
    ''' user-set mode the height is split into count + 1 risers.
    ''' </summary>
    Public Function GetRealClimb() As Double
        If m_bNumStepSetByUser = False Then
            Dim dClimb = m_dblClimbing
            Dim iTot As Integer = Int(m_dblStairsHeight / m_dblClimbing)
            Dim dStairRemaing = m_dblStairsHeight Mod m_dblClimbing
            ' Rise 3000, climb 180: iTot = 16, remainder 3000 Mod 180 = 120, climb = 180 + 120/16
            ' = 187.5 = 3000/16. This divides by the count before the landing adjustment in
            ' GetNumberOfSteps.
            dClimb += dStairRemaing / iTot
            Return dClimb
        Else
            ' Fifteen user-set steps over 3000 give 3000 / 16 = 187.5.
            Return m_dblStairsHeight / (m_iStepNumber + 1)
        End If
    End Function
    ''' <summary>
    ''' Prefers the live box sizes, rise over run, so an interactive resize is reflected even when
    ''' the fields are stale. Without a preview part it uses the cached fields.
    ''' </summary>
    Public Function GetStairAngle() As Double
        Try
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview
                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)
                Dim dL = cGARSAVIKUnits.ConvertUnits(Nothing, cIZSizeBox.Length, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                Dim dW = cGARSAVIKUnits.ConvertUnits(Nothing, cIZSizeBox.Width, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                Dim dTagent = dW / (dL)
                Dim dAngleRad = Math.Atan(dTagent)
                m_dblStairsAngle = (dAngleRad) * 180 / Math.PI
            Else
                Dim dTagent = (m_dblStairsHeight) / (m_dblStairsLength)
                Dim dAngleRad = Math.Atan(dTagent)
                m_dblStairsAngle = (dAngleRad) * 180 / Math.PI
            End If
            Return m_dblStairsAngle
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Keeps the inclined length fixed and derives the rise from the new angle: 3498.6 × sin 30° ≈
    ''' 1749.3. The run field is not recomputed, and the rise is not checked against the step-count
    ''' rule.
    ''' </summary>
    Public Function SetStairAngle(dAngle As Double) As Boolean
        Try
            Dim dH = m_dblStairsRealLength * Math.Sin(dAngle * Math.PI / 180)
            If Not m_cIZPartPreview Is Nothing Then
                Dim cIZSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview

                Dim cGARSAVIKUnits As New IPROUnits(m_cIZPartPreview)
                Dim dW1 = cGARSAVIKUnits.ConvertUnits(Nothing, dH, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

                cIZSizeBox.Width = dW1

                Dim cIZPart As ICApiIronCAD.IZPart = m_cIZPartPreview
                cIZPart.Update()

                Dim cTmpIZSceneDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
                cTmpIZSceneDoc.Update()
                cTmpIZSceneDoc.Redraw()
            End If
            m_dblStairsAngle = dAngle
            m_dblStairsHeight = dH
            Return True
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Places the right-hand stringer. It starts from the cached part transform and moves the
    ''' element to part-local X = stair width minus the steel length, or to the full stair width
    ''' when m_iPosition is 1, with Y at half the steel width. It then tilts the element to the
    ''' stair angle and sets both end cuts.
    ''' </summary>
    Private Sub PlaceSteelLateralDX(cGARSAVIKSteel As IPROSteels)

        'edge destro della scala
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement
        cIZSceneElement = cGARSAVIKSteel.IZElementPart

        Dim Xpos As Double
        Dim YPos As Double
        Dim zPos As Double


        m_cIZMtrxPart.GetTranslation(Xpos, YPos, zPos)

        ' Aligning the element to the part first means the rotation of the later translation
        ' matrix is the part's own.
        cIZSceneElement.SetPositionTransform(m_cIZMtrxPart)

        Dim cGARSAVIKUnits As New IPROUnits(m_cIZSceneDoc)
        Dim dDX As Double = m_dblStairsWidth - m_dSteelL
        If m_iPosition = 1 Then
            dDX = m_dblStairsWidth
        End If


        Dim dblXPointMathematica As Double = cGARSAVIKUnits.ConvertUnits(Nothing, dDX, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dblYPointMathematica As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        Dim cIZMathPoint As ICApiIronCAD.ZMathPoint
        cIZMathPoint = New ICApiIronCAD.ZMathPoint

        cIZMathPoint.X = dblXPointMathematica
        cIZMathPoint.Y = dblYPointMathematica
        cIZMathPoint.Z = 0

        ' Moves the local offset into world coordinates, so only the translation of the element
        ' matrix is replaced and its orientation is kept.
        cIZMathPoint.TransformBy(m_cIZMtrxPart)

        Dim cTempIZMathMatrix As ICApiIronCAD.IZMathMatrix

        cTempIZMathMatrix = cIZSceneElement.GetPositionTransform

        cTempIZMathMatrix.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)

        cIZSceneElement.SetPositionTransform(cTempIZMathMatrix)

        Dim cIZMathUtility As ICApiIronCAD.IZMathUtility
        cIZMathUtility = m_cIZBaseApp

        ' Any point on the part's local X axis line defines the same rotation axis, so using dDX
        ' here matches the part-origin point used in PlaceSteelLateralSX.
        cIZMathPoint.X = dblXPointMathematica
        cIZMathPoint.Y = 0
        cIZMathPoint.Z = 0

        Dim cIZMathVector As ICApiIronCAD.ZMathVector
        cIZMathVector = New ICApiIronCAD.ZMathVector

        cIZMathVector.X = -1
        cIZMathVector.Y = 0
        cIZMathVector.Z = 0


        cIZMathVector.TransformBy(m_cIZMtrxPart)
        cIZMathPoint.TransformBy(m_cIZMtrxPart)
        ' Rotating by 90° minus the stair angle: a 30° stair tilts the stringer by 60°.
        Dim cIZMathMatrixRotate As ICApiIronCAD.IZMathMatrix = cIZMathUtility.CreateRotationMathMatrixAboutAxis((90 - m_dblStairsAngle) * Math.PI / 180, cIZMathPoint, cIZMathVector)

        cIZSceneElement.ApplyTransform(cIZMathMatrixRotate)

        cGARSAVIKSteel.StartTaperOrientation = IPROSteels.T_ORIENTATION.C_LSX
        ' The start cut takes the complement of the stair angle and the end cut takes the angle
        ' itself. The left stringer swaps the two orientations to mirror these cuts.
        cGARSAVIKSteel.StartTaperAngle = 90 - m_dblStairsAngle 'dal taglio del angolo superiore lo porto a 90

        cGARSAVIKSteel.EndTaperOrientation = IPROSteels.T_ORIENTATION.C_TDX
        cGARSAVIKSteel.EndTaperAngle = m_dblStairsAngle


        ' The taper settings take effect only through this reshape call, which must follow all
        ' four assignments.
        cGARSAVIKSteel.updateTaperReshape(cGARSAVIKSteel.ShapePart)


        Dim cIZPart As ICApiIronCAD.IZPart
        cIZPart = cIZSceneElement
        cIZPart.Update()
        ' The part update rebuilds the element, and the page update then refreshes the view with
        ' the new geometry.
        m_objPage.update()
    End Sub
    ''' <summary>
    ''' Places the left-hand stringer. It mirrors the right one by turning the element 180° about
    ''' the part's vertical axis before offsetting it and tilting it to the stair angle.
    ''' </summary>
    Private Sub PlaceSteelLateralSX(cGARSAVIKSteel As IPROSteels)

        'edge sinistro della scala
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement
        cIZSceneElement = cGARSAVIKSteel.IZElementPart

        Dim Xpos As Double
        Dim YPos As Double
        Dim zPos As Double


        ' The part's origin is read here and used as the pivot for both rotations below.
        m_cIZMtrxPart.GetTranslation(Xpos, YPos, zPos)

        cIZSceneElement.SetPositionTransform(m_cIZMtrxPart)

        Dim cGARSAVIKUnits As New IPROUnits(m_cIZSceneDoc)

        Dim cIZMathUtility As ICApiIronCAD.IZMathUtility
        cIZMathUtility = m_cIZBaseApp
        Dim cIZMathPoint As ICApiIronCAD.ZMathPoint
        cIZMathPoint = New ICApiIronCAD.ZMathPoint

        cIZMathPoint.X = Xpos
        cIZMathPoint.Y = YPos
        cIZMathPoint.Z = zPos

        Dim cIZMathVector As ICApiIronCAD.ZMathVector
        cIZMathVector = New ICApiIronCAD.ZMathVector

        cIZMathVector.X = 0
        cIZMathVector.Y = 0
        cIZMathVector.Z = 1

        cIZMathVector.TransformBy(m_cIZMtrxPart)

        ' The half turn about the part's local Z flips the profile so it faces the opposite way
        ' from the right stringer.
        Dim cIZMathMatrixRotate As ICApiIronCAD.IZMathMatrix = cIZMathUtility.CreateRotationMathMatrixAboutAxis(180 * Math.PI / 180, cIZMathPoint, cIZMathVector)

        cIZSceneElement.ApplyTransform(cIZMathMatrixRotate)


        Dim dblYPointMathematica As Double = cGARSAVIKUnits.ConvertUnits(Nothing, m_dSteelW / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

        ' Because of the flip, the offset equals the steel length, or 0 when m_iPosition is 1. The
        ' right stringer instead subtracts the steel length from the stair width.
        Dim dDX = cGARSAVIKUnits.ConvertUnits(Nothing, m_dSteelL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dblXPointMathematica = dDX
        If m_iPosition = 1 Then
            dblXPointMathematica = 0
        End If

        cIZMathPoint.X = dblXPointMathematica
        cIZMathPoint.Y = dblYPointMathematica
        cIZMathPoint.Z = 0

        cIZMathPoint.TransformBy(m_cIZMtrxPart)

        Dim cTempIZMathMatrix As ICApiIronCAD.IZMathMatrix

        cTempIZMathMatrix = cIZSceneElement.GetPositionTransform

        cTempIZMathMatrix.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)

        cIZSceneElement.SetPositionTransform(cTempIZMathMatrix)

        cIZMathPoint.X = Xpos
        cIZMathPoint.Y = YPos
        cIZMathPoint.Z = zPos

        cIZMathVector.X = -1
        cIZMathVector.Y = 0
        cIZMathVector.Z = 0

        cIZMathVector.TransformBy(m_cIZMtrxPart)

        Dim cIZMathMatrixRotate2 As ICApiIronCAD.IZMathMatrix = cIZMathUtility.CreateRotationMathMatrixAboutAxis((90 - m_dblStairsAngle) * Math.PI / 180, cIZMathPoint, cIZMathVector)

        cIZSceneElement.ApplyTransform(cIZMathMatrixRotate2)


        cGARSAVIKSteel.StartTaperOrientation = IPROSteels.T_ORIENTATION.C_TDX
        cGARSAVIKSteel.StartTaperAngle = 90 - m_dblStairsAngle 'dal taglio del angolo superiore lo porto a 90

        cGARSAVIKSteel.EndTaperOrientation = IPROSteels.T_ORIENTATION.C_LSX
        cGARSAVIKSteel.EndTaperAngle = m_dblStairsAngle

        cGARSAVIKSteel.updateTaperReshape(cGARSAVIKSteel.ShapePart)


        Dim cIZPart As ICApiIronCAD.IZPart
        cIZPart = cIZSceneElement
        cIZPart.Update()
        m_objPage.update()
    End Sub


End Class
