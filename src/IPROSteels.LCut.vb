' Builds and returns the extruded shape that cuts one end of an L section in the part held by
' m_objShapePart. Create_L_Cut adds an extrusion to the part's first history group, tags it with
' variable values, turns it -90 degrees about X and ties its Z position by expression to
' Parent\Shape1: before its start for iType 0, past its far end otherwise. It then draws a closed
' L profile grown by the cut tolerance and adds fillets. It stores the cut offset in
' m_dblDistStartCut or m_dblDistEndCut, and sets the sweep to subtract so the shape removes
' material.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ICAOCommon.UnitUtils

Imports PartUtils = ICAOCommon.PartUtils
Imports Infragistics.Win

Partial Public Class IPROSteels



#Region "Private Functions and Shapes"


    Private Function Create_L_Cut(ByVal iType As Integer, _
                                           ByVal dblB As Double, _
                                           ByVal dblA As Double, _
                                           ByVal dblE As Double, _
                                           ByVal dblR As Double, _
                                           ByVal dblR1 As Double, _
                                           ByVal iUnit As ICUnit) As Object

        Dim objShapeGroup As Object, _
            objShape As Object, _
            objComp As Object, objFeature As Object, objProf As Object


        objShapeGroup = m_objShapePart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)
        objShape = objShapeGroup.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add

        objComp = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Add()
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "EndCut"
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value = m_dblCutToll
        ' Stores iType as variable 2, so the shape records which end it cuts.
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value = iType

        objShape.name = "EndCut"
        ' The size box set here is only a starting size; ResetSizeBox at the end refits it to the
        ' profile.
        Call Utils.InitializeSizebox(objShape, dblA, dblB, dblA)

        'rotaz e translazione dell'oggetto
        Call Utils.SetShapeAnchorPosition(objShape, 0, 0, 0)

        'variabili locali
        Dim objShapeComp As Object
        Dim dblCutToll As Double 'tolleranza
        Dim dblBo As Double 'offset applicato per la geometria, diverso per uno sfrido in testa o uno in coda

        If iType = 0 Then 'sfrido iniziale
            'rotazione dell'oggetto
            Call Utils.SetShapeRotation(objShape, 1, 0, 0, -90)

            ' The origin is only a starting position: the Z expression below then drives Z,
            ' putting the cut dblE before Shape1's Z.
            Call Utils.SetShapePosition(objShape, 0, 0, 0)

            'vincoli posizione
            objShapeComp = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            'vincola
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Position\Z - " & dblE.ToString.Replace(",", ".") & " mm"
            'seleziona, e blocca anche le coordinate
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Lock = True
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Lock = True
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Lock = True


        Else  'sfrido finale
            'rotazione dell'oggetto
            Call Utils.SetShapeRotation(objShape, 1, 0, 0, -90)

            ' Starts at m_dblL, but the expression then puts Z at Shape1's Z plus its height plus
            ' dblE, beyond the far end.
            Call Utils.SetShapePosition(objShape, 0, 0, m_dblL)

            'vincoli posizione
            objShapeComp = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            'vincola
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Expression = _
                "Parent\Shape1\Sizebox\Height + Parent\Shape1\Position\Z + " & dblE.ToString.Replace(",", ".") & " mm"
            'seleziona, e blocca anche le coordinate
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Lock = True
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Lock = True
            objShapeComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Lock = True

        End If


        'profilo
        objFeature = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)
        objProf = objFeature.Profile

        ' Zero tolerance means unset, so a default of 0.002 m, in iUnit, is used; variable number 1
        ' above still stores the unset zero.
        dblCutToll = m_dblCutToll

        If dblCutToll = 0 Then
            dblCutToll = Utils.ConvertFromUnitToUnit(m_objShapePart.page, 0.002, ICUnit.Metre, iUnit)
        End If

        ' dblBo is the tolerance in the page's scene unit. It is added to the profile's outer
        ' coordinates, so the cut grows by that amount past the section.
        dblBo = Utils.ConvertToSceneUnit(m_objShapePart.page, dblCutToll, iUnit)

        If iType = 0 Then
            ' Half the difference of the two legs plus the tolerance. For example, dblB = 100,
            ' dblA = 60 and dblBo = 2 give (100 - 60) / 2 + 2 = 22.
            m_dblDistStartCut = (dblB - dblA) / 2 + dblBo

            objFeature = objProf.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
            ' Six line segments trace an L in negative Y, with outer edges on x = 0 and y = 0 and
            ' inner edges at dblE + dblBo. The last segment returns to the start point, closing
            ' the loop.
            objFeature.SetStartPoint(0, -(dblA + dblBo))
            objFeature.AddLineTo(dblE + dblBo, -(dblA + dblBo))
            objFeature.AddLineTo(dblE + dblBo, -(dblE + dblBo))
            objFeature.AddLineTo(dblB + dblBo, -(dblE + dblBo))
            objFeature.AddLineTo(dblB + dblBo, 0)
            objFeature.AddLineTo(0, 0)
            objFeature.AddLineTo(0, -(dblA + dblBo))

            ' With dblR1 above zero, three fillets go at path indices 2, 4 and 6 (dblR1, dblR,
            ' dblR1). With zero or negative dblR1, only dblR is applied, at index 3.
            If dblR1 > 0 Then
                objFeature.AddFilletAt(2, dblR1)

                objFeature.AddFilletAt(4, dblR)

                objFeature.AddFilletAt(6, dblR1)
            Else
                objFeature.AddFilletAt(3, dblR)
            End If

        Else
            ' Same formula as the start cut, kept separately for the far end.
            m_dblDistEndCut = (dblB - dblA) / 2 + dblBo

            objFeature = objProf.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add()
            ' Mirror of the start profile across x, with the L lying in positive Y.
            objFeature.SetStartPoint(0, dblA + dblBo)
            objFeature.AddLineTo(dblE + dblBo, dblA + dblBo)
            objFeature.AddLineTo(dblE + dblBo, dblE + dblBo)
            objFeature.AddLineTo(dblB + dblBo, dblE + dblBo)
            objFeature.AddLineTo(dblB + dblBo, 0)
            objFeature.AddLineTo(0, 0)
            objFeature.AddLineTo(0, dblA + dblBo)

            If dblR1 > 0 Then
                objFeature.AddFilletAt(2, dblR1)

                objFeature.AddFilletAt(4, dblR)

                objFeature.AddFilletAt(6, dblR1)
            Else
                objFeature.AddFilletAt(3, dblR)
            End If

        End If
        objComp = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
        ' Edit handles are switched off, so the cut shows no drag handles in the scene.
        objComp.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triActivatedEditHandles).value = IronCADCOMInterop.EyeActivatedEditHandles.triNoEditHandles
        ' Subtract makes the extrusion remove material from the part instead of adding a solid.
        objComp.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType) = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract


        ' Update rebuilds the shape from the new profile and position before the size box is
        ' refitted.
        objShape.Update()
        objShape.ResetSizeBox()

        Return objShape
    End Function


#End Region

End Class
