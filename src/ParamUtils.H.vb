' CreateParamH, moved out of ParamUtils.TubOpenAndUPE.vb: it writes the parameters of an H profile (PROF_TYPE_H), a steel
' type of another code base that exists nowhere here, and nothing calls it. Left out of the build.
Option Strict Off
Option Explicit On

Partial Module ParamUtils

	''' <summary>
	''' Writes H beam dimensions with the same tag-then-positions layout.
	''' </summary>
	Public Sub CreateParamH(ByVal objPart As Object, ByVal dblB As Double, ByVal dblH As Double, ByVal dblT As Double)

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


			' Only the first parameters component is ever read or written.
			triPar = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)

			'Se non esistono i parametri, li creo e li assegno
			If triPar.NumberOfParameters = 0 Then
				bCreateAuto = True
			Else

				varTriParNum = triPar.GetParameterAt(1)
				iVerifyCurrentTypeShape = triPar.ParameterValue(varTriParNum)
				If Not (iVerifyCurrentTypeShape = Profilati.BradeTo.SteelTypes.PROF_TYPE_H) Then
					'Riposizionement
					ParamUtils.RemoveParams(objPart)
					bCreateAuto = True
				End If

			End If
		End If


		Try

			If bCreateAuto = True Then

				'Scrivo i parametri
				' Tipo Sagoma
				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", Profilati.BradeTo.SteelTypes.PROF_TYPE_H)

				' Stored as H, B, T at positions 2, 3 and 4, which differs from the argument order
				' B, H, T.
				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)

				triPar.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "T", dblT)

				'aggiorno i parametri
			Else

				objValue = triPar.GetParameterAt(2)
				triPar.ParameterValue(objValue) = dblH

				objValue = triPar.GetParameterAt(3)
				triPar.ParameterValue(objValue) = dblB

				objValue = triPar.GetParameterAt(4)
				triPar.ParameterValue(objValue) = dblT

			End If

		Catch ex As Exception

		End Try

	End Sub

End Module
