#Region "Imports"

Imports IronCADCOMInterop
Imports System.IO
Imports IRO = IRONCADLib.EyeCommonUtilities.Utilities

#End Region


Partial Public Class IPRONewTrimExtend

#Region "Function"

#Region "Crea Forme IPN"

	'Metodo per il profilo IPN
	Private Function CreateCutIPN(ByVal Parent As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double,
						  ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblLen As Double)

		Dim dblT As Double
		Dim dblTr As Double

		' Both variables get the same first history item of Parent, and the extrude is added to
		' it.
		Dim dependentBody = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)
		Dim indBod = Parent.Components(EyeShapeComponentTypes.triHistory).Item(1)

		' SHAPE Extrude
		Dim objExtSb As Object
		Dim objExtProf As Object
		Dim objExtPath As Object
		Dim objSweepSpine As Object
		Dim objShape As Object
		Dim objSizeBoxComp As Object
		Dim objBehaviorComp As Object
		Dim X, Y, Z As Double
		' Estrude
		objExtSb = dependentBody.Shapes(EyeShapeTypes.triExtrudeShape).Add
		Utils.InitializeSizebox(objExtSb, dblB, dblH, dblLen)
		' The shape's own X and Y are discarded; only Z is kept, then the position is locked.
		Utils.GetShapePosition(objExtSb, X, Y, Z)
		Utils.SetShapePosition(objExtSb, 0, 0, Z)
		Utils.SetLockPosition(objExtSb)
		Utils.SetShapeAnchorPosition(objExtSb, dblH, dblB, 0)
		objExtSb.name = "Steel"

		objExtProf = objExtSb.Components(EyeShapeComponentTypes.triProfile).Item(1)
		objSweepSpine = objExtProf.Profile
		Utils.SetShapePosition(objSweepSpine, dblH, dblB, 0)
		'Rimuovo il path standard
		Dim intCount As Integer
		' Each pass removes Item(1) because the collection shrinks after every removal, so
		' indexing by i would run past its end.
		intCount = objSweepSpine.Components(EyeShapeComponentTypes.triPath).Count
		For i = 1 To intCount
			objSweepSpine.Components(EyeShapeComponentTypes.triPath).Remove(objSweepSpine.Components(EyeShapeComponentTypes.triPath).Item(1))
		Next

		'Nuovo path

		dblT = dblE - (dblB / 4) * 0.14
		' Flange thickness changes by 0.14 per unit of width: with B=100, A=10 and E=10, dblT = 10
		' - 3.5 = 6.5 at the tips and dblTr = 6.5 + 6.3 = 12.8 where the flange meets the web.
		dblTr = dblT + ((dblB / 2) - (dblA / 2)) * 0.14
		objExtPath = objSweepSpine.Components(EyeShapeComponentTypes.triPath).Add
		' The outline starts at the top-left corner and goes round both flanges and the web faces,
		' ending at its start so the profile is closed.
		objExtPath.SetStartPoint(-dblB / 2, dblH / 2)
		objExtPath.AddLineTo(dblB / 2, dblH / 2)
		objExtPath.AddLineTo(dblB / 2, dblH / 2 - (dblT))
		objExtPath.AddLineTo(dblA / 2, dblH / 2 - (0 + dblTr))
		objExtPath.AddLineTo(dblA / 2, -dblH / 2 + (0 + dblTr))
		objExtPath.AddLineTo(dblB / 2, -dblH / 2 + (dblT))
		objExtPath.AddLineTo(dblB / 2, -dblH / 2)
		objExtPath.AddLineTo(-dblB / 2, -dblH / 2)
		objExtPath.AddLineTo(-dblB / 2, -dblH / 2 + (dblT))
		objExtPath.AddLineTo(-dblA / 2, -dblH / 2 + (0 + dblTr))
		objExtPath.AddLineTo(-dblA / 2, dblH / 2 - (0 + dblTr))
		objExtPath.AddLineTo(-dblB / 2, dblH / 2 - (dblT))
		objExtPath.AddLineTo(-dblB / 2, dblH / 2)

		'Nuovo raccordo
		objExtPath.AddFilletAt(3, dblR1)
		' Fillet indices point into the path as built above, so changing the AddLineTo order moves
		' them; R1 goes on 3, 9, 13 and 19, and R goes on 5, 7, 15 and 17.
		objExtPath.AddFilletAt(5, dblR)
		objExtPath.AddFilletAt(7, dblR)
		objExtPath.AddFilletAt(9, dblR1)
		objExtPath.AddFilletAt(13, dblR1)
		objExtPath.AddFilletAt(15, dblR)
		objExtPath.AddFilletAt(17, dblR)
		objExtPath.AddFilletAt(19, dblR1)

		objSizeBoxComp = objExtSb.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
		objSizeBoxComp.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 0
		objSizeBoxComp.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triHandles

		'Rimuove il moviemnet
		If objExtSb.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
			objBehaviorComp = objExtSb.Components(EyeShapeComponentTypes.triUIBehavior).Add
		Else
			objBehaviorComp = objExtSb.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
		End If
		' An existing behavior component is reused, or one is added, so no-move is set either way.
		objBehaviorComp.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove
		objExtSb.Update()
		objExtSb.ResetSizeBox()

		CreateCutIPN = objExtSb

	End Function


#End Region

#End Region


End Class
