Imports System.IO


Partial Module ParamUtils

#Region "Create Param"
	''' <summary>
	''' Metodo per la creazione dei parametri per il componente Profilato a L
	''' </summary>
	''' <param name="objPart">Componente Part su cui creare il param file</param>
	''' <param name="dblA">Dimensione A del componente</param>
	''' <param name="dblB">Dimensione B del componente</param>
	''' <param name="dblSpess">Spessore del componente</param>
	Public Sub CreateParamLF(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, _
							 ByVal dblSpess As Double, ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)
		'creating data is a PARAMETERS (data added in triPARAMETERS COMPONENT) 

		If dRadiusExt < 0 And dRadiusInt < 0 Then
			' Defaults apply only when both radii are negative: each becomes half the thickness,
			' e.g. S = 3 gives RExt = RInt = 1.5. If only one is negative, both are kept as
			' passed.
			dRadiusExt = dblSpess / 2
			dRadiusInt = dblSpess / 2
		End If

		Dim bCreaParam As Boolean = False

		Dim objParam As Object = Nothing

		' A part without a parameters component gets a new one. Otherwise only the first
		' component, Item(1), is read or written.
		If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
			objParam = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add

			bCreaParam = True
		Else
			objParam = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1) 'dico primo elemento

			' An existing but empty component is filled in place without calling RemoveParams.
			If objParam.NumberOfParameters = 0 Then
				bCreaParam = True
			Else
				Dim obparamType As Object

				obparamType = objParam.GetParameterAt(1)

				Dim type As Int32
				type = objParam.ParameterValue(obparamType)

				' Only the first parameter's value decides reuse. Any value other than 15 removes
				' the part's parameters and rebuilds the full set, so values of another profile
				' kind are never overwritten by position.
				If type <> 15 Then
					RemoveParams(objPart)
					bCreaParam = True
				End If
			End If
		End If

		' Any exception during creation or update ends the method without reaching the caller.
		' Parameters written before the failure stay, so the set may be partial.
		Try
			If bCreaParam = True Then
				' The type parameter must be created first, because the kind check on the next
				' call reads position 1.
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, _
															   "GARSAVIKSteelType", _
															   IPROSteels.SteelTypes.PROF_TYPE_LF)


				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "S", dblSpess)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "RExt", dRadiusExt)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "RInt", dRadiusInt)

			Else
				'1st parameter is GARSAVIKSteelType
				Dim obparamType As Object
				' Positions are 1-based and follow the creation order: 1 type, 2 A, 3 B, 4 S, 5
				' RExt, 6 RInt. Reordering or inserting a CreateNewParameter call above shifts
				' every index used here.
				obparamType = objParam.GetParameterAt(2)
				objParam.ParameterValue(obparamType) = dblA
				obparamType = objParam.GetParameterAt(3)
				objParam.ParameterValue(obparamType) = dblB
				obparamType = objParam.GetParameterAt(4)
				objParam.ParameterValue(obparamType) = dblSpess
				obparamType = objParam.GetParameterAt(5)
				objParam.ParameterValue(obparamType) = dRadiusExt
				obparamType = objParam.GetParameterAt(6)
				objParam.ParameterValue(obparamType) = dRadiusInt
			End If

		Catch ex As Exception
			' PARAMETERS already present
		End Try

	End Sub

	''' <summary>
	''' Metodo per la creazione dei paramtri per Profilato a Zeta
	''' </summary>
	''' <param name="objPart">Componente Part del componente Profilato a Zeta</param>
	''' <param name="dblA">Dimensione A del componente Profilato a Zeta</param>
	''' <param name="dblB">Dimensione B del componente Profilato a Zeta</param>
	''' <param name="dblC">Dimensione C del componente Profilato a Zeta</param>
	''' <param name="dblSpess">Spessore del componente Profilato a Zeta</param>
	Public Sub CreateParamZ(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblC As Double, _
							 ByVal dblSpess As Double, ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)
		'creating data is a PARAMETERS (data added in triPARAMETERS COMPONENT) 

		If dRadiusExt < 0 And dRadiusInt < 0 Then
			' Same default as for L: both negative gives half the thickness for each radius.
			dRadiusExt = dblSpess / 2
			dRadiusInt = dblSpess / 2
		End If

		Dim bCreaParam As Boolean = False

		Dim objParam As Object = Nothing

		If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then

			objParam = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add

			bCreaParam = True
		Else
			objParam = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1) 'dico primo elemento

			If objParam.NumberOfParameters = 0 Then
				bCreaParam = True
			Else
				Dim obparamType As Object

				obparamType = objParam.GetParameterAt(1)

				Dim type As Int32

				type = objParam.ParameterValue(obparamType)

				' Same rule as for L: any first value other than 16 removes the part's parameters
				' and rebuilds the Z set.
				If type <> 16 Then
					RemoveParams(objPart)
					bCreaParam = True
				End If
			End If
		End If

		Try
			If bCreaParam = True Then
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, _
															   "GARSAVIKSteelType", _
															   IPROSteels.SteelTypes.PROF_TYPE_Z)

				' C comes between B and S here, which is why the Z update path uses one more
				' position.
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "C", dblC)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "S", dblSpess)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "RExt", dRadiusExt)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "RInt", dRadiusInt)

			Else
				'1st parameter is GARSAVIKSteelType
				Dim obparamType As Object
				' The Z layout has C at position 4, so S, RExt and RInt sit one slot later (5, 6,
				' 7) than in the L and U layouts.
				obparamType = objParam.GetParameterAt(2)
				objParam.ParameterValue(obparamType) = dblA
				obparamType = objParam.GetParameterAt(3)
				objParam.ParameterValue(obparamType) = dblB
				obparamType = objParam.GetParameterAt(4)
				objParam.ParameterValue(obparamType) = dblC
				obparamType = objParam.GetParameterAt(5)
				objParam.ParameterValue(obparamType) = dblSpess
				obparamType = objParam.GetParameterAt(6)
				objParam.ParameterValue(obparamType) = dRadiusExt
				obparamType = objParam.GetParameterAt(7)
				objParam.ParameterValue(obparamType) = dRadiusInt
			End If

		Catch ex As Exception
			' PARAMETERS already present
		End Try

	End Sub

	''' <summary>
	''' Metodo per la creazione dei paramtri per Profilato a U
	''' </summary>
	''' <param name="objPart">Componente Part del componente Profilato a U</param>
	''' <param name="dblA">Dimensione A del componente Profilato a U</param>
	''' <param name="dblB">Dimensione B del componente Profilato a U</param>
	''' <param name="dblSpess">Spessore del componente Profilato a U</param>
	Public Sub CreateParamU(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, _
							 ByVal dblSpess As Double, ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)
		'creating data is a PARAMETERS (data added in triPARAMETERS COMPONENT) 

		If dRadiusExt < 0 And dRadiusInt < 0 Then
			' Same default as for L: both negative gives half the thickness for each radius.
			dRadiusExt = dblSpess / 2
			dRadiusInt = dblSpess / 2
		End If

		Dim bCreaParam As Boolean = False

		Dim objParam As Object = Nothing

		If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then

			objParam = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add

			bCreaParam = True
		Else
			objParam = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1) 'dico primo elemento

			If objParam.NumberOfParameters = 0 Then
				bCreaParam = True
			Else
				Dim obparamType As Object

				obparamType = objParam.GetParameterAt(1)

				Dim type As Int32
				type = objParam.ParameterValue(obparamType)

				' Same rule as for L: any first value other than 17 removes the part's parameters
				' and rebuilds the U set.
				If type <> 17 Then
					RemoveParams(objPart)
					bCreaParam = True
				End If
			End If
		End If

		Try
			If bCreaParam = True Then

				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, _
															   "GARSAVIKSteelType", _
															   IPROSteels.SteelTypes.PROF_TYPE_U)


				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "S", dblSpess)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "RExt", dRadiusExt)
				objParam.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
				                            "RInt", dRadiusInt)

			Else
				'1st parameter is GARSAVIKSteelType
				Dim obparamType As Object
				obparamType = objParam.GetParameterAt(2)
				objParam.ParameterValue(obparamType) = dblA
				obparamType = objParam.GetParameterAt(3)
				objParam.ParameterValue(obparamType) = dblB
				obparamType = objParam.GetParameterAt(4)
				objParam.ParameterValue(obparamType) = dblSpess
				obparamType = objParam.GetParameterAt(5)
				objParam.ParameterValue(obparamType) = dRadiusExt
				obparamType = objParam.GetParameterAt(6)
				objParam.ParameterValue(obparamType) = dRadiusInt
			End If

		Catch ex As Exception
			' PARAMETERS already present
		End Try

	End Sub

#End Region

End Module
