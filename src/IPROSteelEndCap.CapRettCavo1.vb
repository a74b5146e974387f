' Builds or rebuilds the extruded end cap of a rectangular hollow section inside an IronCAD part.
' It reuses the part's first history shape or creates an extrude shape, resets its position,
' rotation and bevels, then clears the profile and draws one new rectangular path. With placement
' 0 the path is a centred cap-sized plate with holes. Otherwise the path is an insert sized from
' the section less twice the offset and the wall thickness. Bevels, handles and updates run last,
' after the path exists.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal


Imports IPROSteelsC
Imports Microsoft.Win32

Partial Public Class IPROSteelEndCap

    '-------------------------------------------------------------------------------
    ' Sub:Create the end cap of a rectangular hollow section
    '-------------------------------------------------------------------------------
    Private Sub CreateCapRettCavo_1(ByVal objPart As Object, _
                                 ByVal dblA As Double, ByVal dblB As Double, _
                                 ByVal dblSpess As Double, _
                                 ByVal dRadiusExt As Double, ByVal dRadiusInt As Double, ByVal bOpen As Boolean)


        Dim objshapeHis As Object
        Dim objShape As Object
        Dim objComponent As Object
        Dim objProfile As Object
        Dim objPath As Object
        Dim bR As Boolean = True

        ' Radii are ignored only when both are negative; with one negative the other can still be
        ' used.
        If dRadiusInt < 0 And dRadiusExt < 0 Then
            bR = False
        End If


        objshapeHis = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        ' An empty history gets a new extrude shape, so a second call edits the same shape instead
        ' of adding another.
        If objshapeHis.Shapes.Count = 0 Then
            objShape = objshapeHis.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add
        Else
            objShape = objshapeHis.Shapes.Item(1)
        End If

        Utils.UnlockPosition(objShape)
        Utils.InitializeSizebox(objShape, dblB, dblA, m_dblThickness)
        Utils.SetShapePosition(objShape, 0, 0, 0)
        Utils.SetShapeAnchorPosition(objShape, 0, 0, 0)
        If m_iPlacement = 0 Then
            Utils.SetShapeAnchorPosition(objShape, 0, 0, 0)
        Else
            Utils.SetShapeAnchorPosition(objShape, -m_dblOffset, 0, 0)
        End If


        Utils.SetShapeRotation(objShape, 0, 0, 0, 0)
        ClearBevels(objShape)

        ' Flips the cap 180 degrees about X when the found end matches the placement (0 with 0, or
        ' 1 with 1), so the extrusion faces away from the section.
        If (m_iEndFound = 0 And m_iPlacement = 0) Or (m_iEndFound = 1 And m_iPlacement = 1) Then
            Utils.SetShapeRotation(objShape, 1, 0, 0, 180)
        End If
        objShape.name = "SteelCap"

        'Create Path for the shape
        objComponent = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        objProfile = objComponent.Profile
        Utils.SetShapePosition(objProfile, dblA / 2, 0, 0)

        ' The count is read once and Item(1) is removed on each pass, so every old path is deleted
        ' before the new one is drawn.
        For j As Integer = 1 To objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Count
            objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Remove(objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Item(1))
        Next


        If m_iPlacement = 0 Then

            ' With no usable outer radius, the corner radius falls back to half the wall. For
            ' example, wall 6 and outer radius -1 give r = 3.
            Dim r As Double = dblSpess / 2
            If bR = True Then
                If dRadiusExt > 0 Then
                    r = dRadiusExt
                End If

            End If

            'Create Path for the shape
            objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
            objPath.SetStartPoint(-m_dblCapWidth / 2, m_dblCapHeight / 2)

            objPath.AddLineTo(m_dblCapWidth / 2, m_dblCapHeight / 2)
            objPath.AddLineTo(m_dblCapWidth / 2, -m_dblCapHeight / 2)
            objPath.AddLineTo(-m_dblCapWidth / 2, -m_dblCapHeight / 2)
            objPath.AddLineTo(-m_dblCapWidth / 2, m_dblCapHeight / 2)

            If m_iCapType = 0 Then
                objPath.AddFilletAt(1, r)
                objPath.AddFilletAt(3, r)
                objPath.AddFilletAt(5, r)
                objPath.AddFilletAt(7, r)

            ElseIf m_iCapType = 2 Then
                SetBevelChamfer(objShape)
            ElseIf m_iCapType = 3 Then
                SetBevelRound(objShape)
            End If

            'Add Holes
            Call CreateHoles(objPart, dblA / 2, 0, m_dblCapWidth, m_dblCapHeight)


        Else

            'Create Path for the shape
            Utils.SetShapePosition(objProfile, 0, 0, 0)

            ' Shrinks the section by the offset on each side. For example, A=100, B=50, offset 5
            ' and wall 4 give a path from x=4 to 86 with y at ±16, or out to x=90 when bOpen makes
            ' t zero.
            dblA -= m_dblOffset * 2
            dblB -= m_dblOffset * 2
            Dim t As Double = dblSpess
            If bOpen = True Then
                t = 0
            End If

            Dim r As Double = dblSpess / 2
            If bR = True Then
                If dRadiusInt > 0 Then
                    r = dRadiusInt
                End If

            End If

            objPath = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add

            objPath.SetStartPoint(dblA - t, dblB / 2 - dblSpess)

            objPath.AddLineTo(dblSpess, dblB / 2 - dblSpess)
            objPath.AddLineTo(dblSpess, -dblB / 2 + dblSpess)
            objPath.AddLineTo(dblA - t, -dblB / 2 + dblSpess)
            objPath.AddLineTo(dblA - t, dblB / 2 - dblSpess)

            ' Type 1 is filleted here but not in the outside plate. Types 2 and 3 get bevels below
            ' instead.
            If m_iCapType = 0 Or m_iCapType = 1 Then
                objPath.AddFilletAt(1, r)
                objPath.AddFilletAt(3, r)
                objPath.AddFilletAt(5, r)
                objPath.AddFilletAt(7, r)

            End If

        End If


        If m_iCapType = 2 Then
            SetBevelChamfer(objShape)
        ElseIf m_iCapType = 3 Then
            SetBevelRound(objShape)
        End If

        SetIShapeHandles(objShape)

        ' The shape is updated before its size box is reset, and the part is updated last, so the
        ' box follows the new geometry.
        objShape.Update()
        objShape.ResetSizeBox()
        objPart.update()


    End Sub


End Class
