' Builds a subtractive extruded cut at the start or end of an HE or UPE steel part and returns the
' new shape. One function adds an extrude shape to the part's history and tags it with variables.
' It then places it at one end of the member, draws a closed outline whose depth depends on the
' steel type and a cut tolerance, and switches the sweep to subtract. It reads the shared fields
' m_objShapePart, m_iSteelType, m_dblL and m_dblCutToll, and writes the cut depth to
' m_dblDistStartCut or m_dblDistEndCut.
Option Strict Off
Option Explicit On 

Imports ICAOCommon
Imports ICAOCommon.UnitUtils
Imports System.Math
Imports IPROMain.MainFunctions
Imports IronCADCOMInterop

Partial Public Class IPROSteels

#Region "Variables"
#End Region

#Region "Functions"
    ''' <summary>
    ''' iType 0 makes the cut at Z = 0 (start); any other value places it at m_dblL (end) and
    ''' mirrors the outline to negative X.
    ''' </summary>
    Private Function Create_HE_UPE_Cut(ByVal iType As Integer,
                                       ByVal dblH As Double,
                                       ByVal dblB As Double,
                                       ByVal dblA As Double,
                                       ByVal dblE As Double,
                                       ByVal dblR As Double,
                                       ByVal iUnit As UnitUtils.ICUnit) As Object
        Dim objShapeMember As Object
        Dim objShapeSection As Object
        Dim objShapeSettings As Object
        Dim objSketch As Object
        Dim objCurve As Object
        Dim objHatching As Object
        Dim objSweepSolid As Object
        Dim dblCutToll As Double
        Dim dblDist As Double
        Dim dblTempW As Double

        'Profile is cut with a rectangular
        'box. The box is height = Sec. Height And width = Wid + tw + Toll
        objShapeMember = m_objShapePart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        ' The cut is added to the first history component of the part, so that component must
        ' already exist.
        objShapeSection = objShapeMember.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add

        ' Slot 0 and 1 names tag the shape; number slot 1 keeps the raw tolerance and slot 2 keeps
        ' iType, so the cut side can be read back from the shape.
        objShapeSettings = objShapeSection.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Add
        objShapeSettings.Variable(EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objShapeSettings.Variable(EyeVariableComponentVariables.triName, 1).Value = "EndCut"
        objShapeSettings.Variable(EyeVariableComponentVariables.triNumber, 1).Value = m_dblCutToll
        objShapeSettings.Variable(EyeVariableComponentVariables.triNumber, 2).Value = iType

        objShapeSection.name = "EndCut"

        'Dimensions through an automatic sizebox
        Utils.InitializeSizebox(objShapeSection, dblB, dblH, dblB)

        Utils.SetShapeAnchorPosition(objShapeSection, 0.0, 0.0, 0.0)

        If iType = 0 Then
            Utils.SetShapeRotation(objShapeSection, 0.0, 1.0, 0.0, -90.0)
            Utils.SetShapePosition(objShapeSection, dblB / 2, 0.0, 0.0)

            ' UPE overrides the centred X position with the full width, matching its one-sided
            ' depth below.
            If m_iSteelType = SteelTypes.PROF_TYPE_UPE Then Utils.SetShapePosition(objShapeSection, dblB, 0.0, 0.0)

            Dim objPositionComp As Object = objShapeSection.Components(EyeShapeComponentTypes.triPosition).Item(1)
            ' Z follows the parent's first shape by expression, so the cut moves when that shape
            ' moves; locking all three axes keeps it fixed relative to it.
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Position\Z"
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Lock = True
        Else
            Utils.SetShapeRotation(objShapeSection, 0.0, 1.0, 0.0, -90.0)
            Utils.SetShapePosition(objShapeSection, dblB / 2, 0.0, m_dblL)

            If m_iSteelType = SteelTypes.PROF_TYPE_UPE Then Utils.SetShapePosition(objShapeSection, dblB, 0.0, m_dblL)


            Dim objPositionComp As Object = objShapeSection.Components(EyeShapeComponentTypes.triPosition).Item(1)
            ' The end cut follows the parent shape's far face, its Z position plus its sizebox
            ' height.
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Sizebox\Height + Parent\Shape1\Position\Z"
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPositionComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Lock = True
        End If

        objSketch = objShapeSection.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        objCurve = objSketch.Profile

        dblCutToll = m_dblCutToll
        ' A zero tolerance falls back to 0.002 inch, expressed in the caller's unit.
        If dblCutToll = 0 Then dblCutToll = Utils.ConvertFromUnitToUnit(m_objShapePart.page, 0.002, UnitUtils.ICUnit.icInch, iUnit)

        ' The tolerance is in iUnit and is converted to scene units before it is mixed with the
        ' profile dimensions.
        dblTempW = Utils.ConvertToSceneUnit(m_objShapePart.page, dblCutToll, iUnit)

        ' Example: dblB = 200, dblA = 10 and a tolerance of 0.5 give 95.5 for HE; for UPE the
        ' depth below becomes 200 - 10 + 0.5 = 190.5.
        dblDist = ((dblB - dblA) / 2) + dblTempW

        If m_iSteelType = SteelTypes.PROF_TYPE_UPE Then
            dblDist = dblB - dblA + dblTempW
        End If

        If iType = 0 Then
            'Start Cut
            m_dblDistStartCut = dblDist

            ' The closed outline spans the full height, stepping in to x = tolerance between the
            ' two bands of thickness dblE plus tolerance, so material within those bands is left
            ' uncut.
            objHatching = objCurve.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
            objHatching.SetStartPoint(0, dblH / 2)

            objHatching.AddLineTo(dblDist, dblH / 2)

            objHatching.AddLineTo(dblDist, ((dblH / 2) - dblE) - dblTempW)
            objHatching.AddLineTo(dblTempW, ((dblH / 2) - dblE) - dblTempW)
            objHatching.AddLineTo(dblTempW, -(dblH / 2) + dblE + dblTempW)
            objHatching.AddLineTo(dblDist, -(dblH / 2) + dblE + dblTempW)
            objHatching.AddLineTo(dblDist, -dblH / 2)
            objHatching.AddLineTo(0, -dblH / 2)
            objHatching.AddLineTo(0, dblH / 2)

            'Filet.
            objHatching.AddFilletAt(4, dblR)
            ' Fillets are set by path vertex index, so adding or reordering AddLineTo calls
            ' changes which corners get radius dblR.
            objHatching.AddFilletAt(6, dblR)

        Else
            'End Cut
            m_dblDistEndCut = dblDist

            objHatching = objCurve.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
            objHatching.SetStartPoint(0, dblH / 2)

            ' Same outline as the start cut with X negated, so it extends back from the end face.
            objHatching.AddLineTo(-dblDist, dblH / 2)

            objHatching.AddLineTo(-dblDist, ((dblH / 2) - dblE) - dblTempW)
            objHatching.AddLineTo(-dblTempW, ((dblH / 2) - dblE) - dblTempW)
            objHatching.AddLineTo(-dblTempW, -(dblH / 2) + dblE + dblTempW)
            objHatching.AddLineTo(-dblDist, -(dblH / 2) + dblE + dblTempW)
            objHatching.AddLineTo(-dblDist, -dblH / 2)
            objHatching.AddLineTo(0, -dblH / 2)
            objHatching.AddLineTo(0, dblH / 2)

            'Filet.
            objHatching.AddFilletAt(4, dblR)
            objHatching.AddFilletAt(6, dblR)
        End If

        objSweepSolid = objShapeSection.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
        objSweepSolid.Variable(EyeSolidComponentVariables.triActivatedEditHandles).value = EyeActivatedEditHandles.triNoEditHandles
        ' Subtract makes the extrusion remove material from the parent instead of adding a solid.
        objSweepSolid.Variable(EyeSolidComponentVariables.triOperationType) = EyeShapeOperationTypes.triSubtract

        objShapeSection.Update()
        ' The sizebox is reset after Update so it fits the drawn outline rather than the initial
        ' dblB by dblH by dblB box.
        objShapeSection.ResetSizeBox()
        Create_HE_UPE_Cut = objShapeSection

    End Function


#End Region

End Class
