' Stores a steel profile's dimensions as named parameters on an IronCAD part, for an open tube or
' a UPE channel. Each routine first picks the part's parameters component, adding one if none
' exists. It then decides whether to create a full new parameter set or overwrite the existing one
' in place. Both routines use the same fixed layout: position 1 holds a steel-type marker and the
' dimensions follow in the order they were created. Existing values are updated by position, so
' the creation order and the update order must match.
Option Strict Off
Option Explicit On


Imports PROEXCELLib
Imports IronCADCOMInterop
Imports System.Math
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports Microsoft.Win32

Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win

Partial Module ParamUtils

	''''Creazione dei parametri:
	Public Sub CreateParamTubOpen(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblSpess As Double, ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)

		Dim triPar As Object
		Dim varTriParNum As Object
		Dim iVerifyCurrentTypeShape As Integer
		Dim bCreateAuto As Boolean
		Dim objValue As Object
		' When True, the whole parameter set is written from scratch; when False, the existing
		' values are overwritten by position.
		bCreateAuto = False

		'Se non esistono i parametri, li creo e li assegno
		If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
			' The part has no parameters component, so one is added and every parameter must be
			' created.
			triPar = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add
			bCreateAuto = True

			'Se esiste la shape, riassegno i parametri
		Else
			' Reuses the part's first parameters component; any further components are not
			' touched.
			triPar = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)

			'Se non esistono i parametri, li creo e li assegno
			If triPar.NumberOfParameters = 0 Then
				bCreateAuto = True
			Else

				' Position 1 holds the steel-type marker written at creation, so its value shows
				' which profile layout the stored parameters follow.
				varTriParNum = triPar.GetParameterAt(1)
				iVerifyCurrentTypeShape = triPar.ParameterValue(varTriParNum)
				' A different profile type means the stored positions follow another layout, so
				' the parameters are removed and created again rather than overwritten.
				If Not (iVerifyCurrentTypeShape = Profilati.IPROSteels.SteelTypes.PROF_TYPE_TUBOPEN) Then
					'Riposizionement
					ParamUtils.RemoveParams(objPart)
					bCreateAuto = True
				End If

			End If
		End If


		' Exceptions raised by the COM calls below are caught and ignored, so the method returns
		' normally even if only some parameters were written.
		Try

			' The creation order fixes each position: type marker 1, A 2, B 3, S 4, RExt 5, RInt
			' 6.
			If bCreateAuto = True Then

				'Scrivo i parametri
				' Tipo Sagoma
				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", Profilati.IPROSteels.SteelTypes.PROF_TYPE_TUBOPEN)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "S", dblSpess)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "RExt", dRadiusExt)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "RInt", dRadiusInt)

				'Aggiorno i parametri
			Else

				' Positions 2 to 6 must keep the same order as the creation branch above, or
				' dimensions would be written into the wrong parameter.
				objValue = triPar.GetParameterAt(2)
				triPar.ParameterValue(objValue) = dblA

				objValue = triPar.GetParameterAt(3)
				triPar.ParameterValue(objValue) = dblB

				objValue = triPar.GetParameterAt(4)
				triPar.ParameterValue(objValue) = dblSpess

				objValue = triPar.GetParameterAt(5)
				triPar.ParameterValue(objValue) = dRadiusExt

				objValue = triPar.GetParameterAt(6)
				triPar.ParameterValue(objValue) = dRadiusInt

			End If

		Catch ex As Exception

		End Try


	End Sub

	''' <summary>
	''' Follows the same create-or-update steps as the open-tube routine, but with the UPE type
	''' marker and a seven-value layout.
	''' </summary>
	Public Sub CreateParamUPE(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, _
							  ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double)

		Dim triPar As Object
		Dim varTriParNum As Object
		Dim iVerifyCurrentTypeShape As Integer
		Dim bCreateAuto As Boolean
		Dim objValue As Object
		bCreateAuto = False

		'Se non esistono i parametri, li creo e li assegno
		If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
			triPar = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add
			bCreateAuto = True

			'Se esiste la shape, riassegno i parametri
		Else
			triPar = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)

			'Se non esistono i parametri, li creo e li assegno
			If triPar.NumberOfParameters = 0 Then
				bCreateAuto = True
			Else

				varTriParNum = triPar.GetParameterAt(1)
				iVerifyCurrentTypeShape = triPar.ParameterValue(varTriParNum)
				' A part that holds open-tube parameters, for example, fails this check and gets a
				' fresh UPE set.
				If Not (iVerifyCurrentTypeShape = Profilati.IPROSteels.SteelTypes.PROF_TYPE_UPE) Then
					'Riposizionement
					ParamUtils.RemoveParams(objPart)
					bCreateAuto = True
				End If

			End If
		End If


		Try

			If bCreateAuto = True Then

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", Profilati.IPROSteels.SteelTypes.PROF_TYPE_UPE)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)
				' LRib starts with the same value as B, taken from the same argument.
				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "LRib", dblB)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "E", dblE)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R", dblR)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R1", dblR1)

			Else

				' The update positions follow the creation order: H 2, B 3, LRib 4, A 5, E 6, R 7,
				' R1 8.
				objValue = triPar.GetParameterAt(2)
				triPar.ParameterValue(objValue) = dblH

				objValue = triPar.GetParameterAt(3)
				triPar.ParameterValue(objValue) = dblB

				' Position 4 is LRib, which is set to dblB again so it stays equal to B.
				objValue = triPar.GetParameterAt(4)
				triPar.ParameterValue(objValue) = dblB

				objValue = triPar.GetParameterAt(5)
				triPar.ParameterValue(objValue) = dblA

				objValue = triPar.GetParameterAt(6)
				triPar.ParameterValue(objValue) = dblE

				objValue = triPar.GetParameterAt(7)
				triPar.ParameterValue(objValue) = dblR

				objValue = triPar.GetParameterAt(8)
				triPar.ParameterValue(objValue) = dblR1

			End If

		Catch ex As Exception

		End Try

	End Sub


End Module
