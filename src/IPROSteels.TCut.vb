Option Explicit On

Imports ICAOCommon.UnitUtils
Imports System.Math

Partial Public Class IPROSteels

#Region "CUT METHODS"
    '==================================================
    ' Crea il taglio di estremità di un profilo a T
    '==================================================
    Private Function Create_T_Cut(ByVal iType As Integer, ByVal dblA As Double, ByVal dblB As Double, ByVal dblE As Double, ByVal dblR As Double, ByVal iUnit As ICUnit) As Object
        Dim objHistory As Object
        Dim objShape As Object
        Dim objVarComp As Object
        Dim objProfile As Object
        Dim objSizeBox As Object
        Dim objProfileComp As Object
        Dim objPos As Object
        Dim objSolid As Object
        Dim dblTemp As Double
        Dim dblTemp2 As Double
        Dim dblPos As Double

        'get the model 
        objHistory = m_objShapePart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        'add a object Shape
        objShape = objHistory.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add

        ' add componente variabile
        objVarComp = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Add
        'Assegna nome al componente variabile
        objVarComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        ' Both start and end cuts share this name. Number variable 2 tells them apart.
        objVarComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "EndCut"
        'NumericValue
        objVarComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value = m_dblCutToll
        'Valore. = 0 Cut di inizio profilo, =1 Cut di fine profilo
        objVarComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value = iType

        objShape.Name = "EndCut"

        'Inizializzo il sizebox
        Utils.InitializeSizebox(objShape, dblA, dblB, dblA)

        'Inizializzo il nodo del sizebox
        Utils.SetShapeAnchorPosition(objShape, 0, 0, 0)

        If iType = 0 Then
            Utils.SetShapeRotation(objShape, 0, 1, 0, -90)
            Utils.SetShapePosition(objShape, dblB / 2, 0, 0)
            objPos = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            ' Z follows Shape1's position, and the lock keeps the cut at the profile start if the
            ' profile moves.
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Position\Z"
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Lock = True
        Else
            Utils.SetShapeRotation(objShape, 0, 1, 0, -90)
            Utils.SetShapePosition(objShape, dblB / 2, 0, m_dblL)
            objPos = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            ' Z is Shape1's height plus its position, so the cut stays at the profile end when the
            ' length changes.
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Sizebox\Height + Parent\Shape1\Position\Z"
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Lock = True

        End If

        'get the profile component
        objProfileComp = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        'Get the extruded profile
        objProfile = objProfileComp.Profile

        'controlla la tolleranza di taglio.
        dblTemp = m_dblCutToll
        ' A zero tolerance falls back to 0.002 cm expressed in iUnit, so the notch always
        ' clears the profile by a small amount.
        If dblTemp = 0 Then
            dblTemp = Utils.ConvertFromUnitToUnit(m_objShapePart.page, 0.002, ICUnit.icCM, iUnit)
        End If

        ' The tolerance is taken as being in iUnit and converted to scene units, so it matches the
        ' dimensions used by the path below.
        dblTemp2 = Utils.ConvertToSceneUnit(m_objShapePart.page, dblTemp, iUnit)
        ' For example, B = 100, A = 60 and a tolerance of 1 give a cut distance of 20 + 1 = 21.
        dblPos = ((dblB - dblA) / 2) + dblTemp2

        ' Only 0 selects the start cut. Any other value builds the end cut.
        If iType = 0 Then

            'At start flange width - B.
            m_dblDistStartCut = dblPos

            'AddPath - set start at B.
            objSizeBox = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
            objSizeBox.SetStartPoint(0, dblB)

            'add a segment from B to topLeft.
            objSizeBox.AddLineTo(dblTemp2, dblB)
            'add a segment to top corner.
            objSizeBox.AddLineTo(dblTemp2, dblE + dblTemp2)
            objSizeBox.AddLineTo(((dblA / 2) - (dblE / 2)) + dblTemp2, dblE + dblTemp2)
            'add a segment to bottom corner.
            objSizeBox.AddLineTo(((dblA / 2) - (dblE / 2)) + dblTemp2, 0)
            'add a segment to bottom corner.
            objSizeBox.AddLineTo(0, 0)
            'add a segment to A.
            objSizeBox.AddLineTo(0, dblB)

            ' A fillet is added only for a positive R. Zero or a negative R leaves a sharp corner.
            If dblR > 0 Then objSizeBox.AddFilletAt(3, dblR)
        Else

            ' At exit flange g + (width - B).
            m_dblDistEndCut = dblPos

            objSizeBox = objProfile.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
            objSizeBox.SetStartPoint(0, dblB)

            'add a segment from B to topLeft.
            objSizeBox.AddLineTo(-dblTemp2, dblB)
            'add a segment to top corner.
            objSizeBox.AddLineTo(-dblTemp2, dblE + dblTemp2)
            ' This path mirrors the start-cut path across X = 0, with the tolerance also negated,
            ' so the notch faces the other way.
            objSizeBox.AddLineTo(-((dblA / 2) - (dblE / 2) + dblTemp2), dblE + dblTemp2)
            'add a segment to bottom corner.
            objSizeBox.AddLineTo(-((dblA / 2) - (dblE / 2) + dblTemp2), 0)
            'add a segment to bottom corner.
            objSizeBox.AddLineTo(0, 0)
            'add a segment to A.
            objSizeBox.AddLineTo(0, dblB)

            If dblR > 0 Then objSizeBox.AddFilletAt(3, dblR)

        End If

        objSolid = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
        objSolid.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triActivatedEditHandles).value = IronCADCOMInterop.EyeActivatedEditHandles.triNoEditHandles
        ' Subtract makes this extrusion remove material from the profile instead of adding a
        ' solid.
        objSolid.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType) = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract

        ' The shape is rebuilt from the new path before its sizebox is reset.
        objShape.Update()
        ' RESET Sizebox
        objShape.ResetSizeBox()

        Return objShape

    End Function
#End Region

End Class
