' Builds, positions and removes the side stringers of the stair model in the IronCAD scene, either
' as parametric steel profiles (PlaceSteelLaterals) or as inserted library parts
' (PlaceLibraryLaterals). Both paths work out the sloped length from the shared run and rise. Each
' deletes what the other path or a changed setting left behind. Each then builds only the sides
' that m_iPlacement asks for. Library parts are set on the part matrix m_cIZMtrxPart and shifted
' across the stair width; unless a front model is used they are also tilted, and the left part is
' always mirrored. The setters at the end convert page units to system length units before writing
' named scene parameters.
Imports Commons.BrowseObj
Imports System.IO
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Partial Public Class IPROSteelStairs

#Region "Posizionamento dei profilati laterali"
	''' <summary>
	''' Returns True once the steel profiles are placed; any exception is swallowed and the function
	''' returns False. Profiles are reused across calls while the norm and steel type are unchanged,
	''' so the previous-value fields decide what gets rebuilt.
	''' </summary>
	Public Function PlaceSteelLaterals() As Boolean
		Try
			' Sloped stringer length is the hypotenuse of run and rise; for example, a length of
			' 3000 and a height of 4000 give 5000.
			m_dblStairsRealLength = Math.Sqrt(m_dblStairsLength * m_dblStairsLength + m_dblStairsHeight * m_dblStairsHeight)

			'Se la normativa e' la stessa non cancella i Laterali precedenti
			'ridisegna sempre i laterali altrimenti l'orientamento non e' corretto
			m_strModelLateral = ""
			' Library laterals are always dropped because the steel path replaces them.
			If Not m_cIZLateralDx Is Nothing Then
				m_cIZLateralDx.RemoveEx(False)
				m_cIZLateralDx = Nothing
			End If
			If Not m_cIZLateralSx Is Nothing Then
				m_cIZLateralSx.RemoveEx(False)
				m_cIZLateralSx = Nothing
			End If

			' A different norm or steel type means the existing profiles are not re-measured.
			' Instead both profiles and the landing are deleted here and recreated below.
			If m_iIDPrevNorma <> m_iIDNorma Or m_iPrevSteelType <> m_iSteelType Then
				If Not m_cIPROSteelLeft Is Nothing Then
					Dim iz As IZElement = CType(m_cIPROSteelLeft.IZElementPart, IZElement)
					iz.RemoveEx(False)
					m_cIPROSteelLeft = Nothing
				End If
				If Not m_cIPROSteelRight Is Nothing Then
					Dim iz As IZElement = CType(m_cIPROSteelRight.IZElementPart, IZElement)
					iz.RemoveEx(False)
					m_cIPROSteelRight = Nothing
				End If
				RemoveLanding()
			End If

			' An empty previous measure skips the resize, and only profiles that survived the
			' check above are resized.
			If m_strPreviousMeasure <> "" Then
				If m_strPreviousMeasure <> m_strMeasure Then
					If Not m_cIPROSteelRight Is Nothing Then
						m_cIPROSteelRight.ChangeMeasure(m_cIPROSteelRight.ShapePart, m_strMeasure)
						m_dblThicknessForScrew = m_cIPROSteelRight.ThicknessForStairs
					End If
					If Not m_cIPROSteelLeft Is Nothing Then
						m_cIPROSteelLeft.ChangeMeasure(m_cIPROSteelLeft.ShapePart, m_strMeasure)
						' Left runs last, so when both sides exist the screw thickness comes from
						' the left profile.
						m_dblThicknessForScrew = m_cIPROSteelLeft.ThicknessForStairs
					End If
					If Not m_cLandingSteels Is Nothing Then
						Dim nCount As Integer = m_cLandingSteels.Length - 1
						' Each landing profile is resized on its own, and a failure on one is
						' ignored so the rest still get the new measure.
						For i As Integer = nCount To 0 Step -1
							Try
								Dim cLanding As IPROSteels = m_cLandingSteels(i)
								cLanding.ChangeMeasure(cLanding.ShapePart, m_strMeasure)
							Catch ex As Exception
							End Try
						Next
					End If
				End If
			End If

			' Previous values are recorded before placement, so the next call treats them as
			' applied even if placement below throws.
			m_strPreviousMeasure = m_strMeasure
			m_iIDPrevNorma = m_iIDNorma
			m_iPrevSteelType = m_iSteelType

			' A value of 0 builds both sides, 1 only the right (DX) side and 2 only the left (SX)
			' side. Any other value places nothing but still runs the length update.
			If m_iPlacement = 0 Then
				If m_cIPROSteelRight Is Nothing Then
					' New profiles are created already at the sloped length.
					m_cIPROSteelRight = CreateSteelElement(m_dblStairsRealLength)
				End If

				' In this branch the bounding box is read before the end cut is removed; branches
				' 1 and 2 read it afterwards.
				GetSteelBoundingBox(CType(m_cIPROSteelRight.IZElementPart, IZElement), m_dSteelL, m_dSteelW, m_dSteelH)

				Dim cTrimExtend As New IPRONewTrimExtend
				'TRIM-EXTEND
				cTrimExtend.RemoveEndCut(m_cIPROSteelRight.ShapePart, 1)
				'END TRIM-EXTEND
				PlaceSteelLateralDX(m_cIPROSteelRight)

				If m_cIPROSteelLeft Is Nothing Then
					m_cIPROSteelLeft = CreateSteelElement(m_dblStairsRealLength)
				End If
				'TRIM-EXTEND
				cTrimExtend.RemoveEndCut(m_cIPROSteelLeft.ShapePart, 1)
				'END TRIM-EXTEND
				PlaceSteelLateralSX(m_cIPROSteelLeft)

				' The suffixes tell the two sides apart in the BOM, and the EndsWith checks keep
				' repeated calls from appending them twice.
				Dim iz As IZPart = CType(m_cIPROSteelRight.IZElementPart, IZPart)
				If Not iz.BOMPartNumber.EndsWith(" (R)") Then iz.BOMPartNumber = iz.BOMPartNumber & " (R)"
				iz = CType(m_cIPROSteelLeft.IZElementPart, IZPart)
				If Not iz.BOMPartNumber.EndsWith(" (L)") Then iz.BOMPartNumber = iz.BOMPartNumber & " (L)"
			ElseIf m_iPlacement = 1 Then
				' Right-only placement deletes any leftover left profile.
				If Not m_cIPROSteelLeft Is Nothing Then
					Dim iz As IZElement = CType(m_cIPROSteelLeft.IZElementPart, IZElement)
					iz.RemoveEx(False)
					m_cIPROSteelLeft = Nothing
				End If
				If m_cIPROSteelRight Is Nothing Then
					m_cIPROSteelRight = CreateSteelElement(m_dblStairsRealLength)
				End If
				Dim cTrimExtend As New IPRONewTrimExtend
				'TRIM-EXTEND
				cTrimExtend.RemoveEndCut(m_cIPROSteelRight.ShapePart, 1)
				'END TRIM-EXTEND

				GetSteelBoundingBox(CType(m_cIPROSteelRight.IZElementPart, IZElement), m_dSteelL, m_dSteelW, m_dSteelH)

				PlaceSteelLateralDX(m_cIPROSteelRight)
			ElseIf m_iPlacement = 2 Then
				' Left-only placement deletes any leftover right profile.
				If Not m_cIPROSteelRight Is Nothing Then
					Dim iz As IZElement = CType(m_cIPROSteelRight.IZElementPart, IZElement)
					iz.RemoveEx(False)
					m_cIPROSteelRight = Nothing
				End If
				If m_cIPROSteelLeft Is Nothing Then
					m_cIPROSteelLeft = CreateSteelElement(m_dblStairsRealLength)
				End If

				Dim cTrimExtend As New IPRONewTrimExtend
				'TRIM-EXTEND
				cTrimExtend.RemoveEndCut(m_cIPROSteelLeft.ShapePart, 1)
				'END TRIM-EXTEND

				GetSteelBoundingBox(CType(m_cIPROSteelLeft.IZElementPart, IZElement), m_dSteelL, m_dSteelW, m_dSteelH)

				PlaceSteelLateralSX(m_cIPROSteelLeft)
			End If

			' Length is pushed to existing profiles only when the sloped length differs from the
			' last pushed value, for example after a height edit.
			If m_dblPreviousLenght = m_dblStairsRealLength Then

			Else
				If Not m_cIPROSteelRight Is Nothing Then m_cIPROSteelRight.SetSteelLength(m_cIPROSteelRight.ShapePart, m_dblStairsRealLength)
				If Not m_cIPROSteelLeft Is Nothing Then m_cIPROSteelLeft.SetSteelLength(m_cIPROSteelLeft.ShapePart, m_dblStairsRealLength)
				m_dblPreviousLenght = m_dblStairsRealLength
			End If

			Return True
		Catch ex As Exception
		End Try
	End Function

#End Region

#Region "Posizionamento dei profilati libreria laterali"
	''' <summary>
	''' Counterpart of PlaceSteelLaterals for library parts. Steel profiles are always deleted, and
	''' library parts are reinserted only when the model name changes. Returns False if anything
	''' throws.
	''' </summary>
	Public Function PlaceLibraryLaterals() As Boolean
		Try
			m_dblStairsRealLength = Math.Sqrt(m_dblStairsLength * m_dblStairsLength + m_dblStairsHeight * m_dblStairsHeight)
			If Not m_cIPROSteelLeft Is Nothing Then
				Dim iz As IZElement = CType(m_cIPROSteelLeft.IZElementPart, IZElement)
				iz.RemoveEx(False)
				m_cIPROSteelLeft = Nothing
			End If
			If Not m_cIPROSteelRight Is Nothing Then
				Dim iz As IZElement = CType(m_cIPROSteelRight.IZElementPart, IZElement)
				iz.RemoveEx(False)
				m_cIPROSteelRight = Nothing
			End If

			' An empty previous model name skips the deletion; otherwise a different model forces
			' both parts to be removed and inserted again.
			If m_strPreviousLateral <> "" Then
				If m_strPreviousLateral <> m_strModelLateral Then
					If Not m_cIZLateralDx Is Nothing Then
						m_cIZLateralDx.RemoveEx(False)
						m_cIZLateralDx = Nothing
					End If
					If Not m_cIZLateralSx Is Nothing Then
						m_cIZLateralSx.RemoveEx(False)
						m_cIZLateralSx = Nothing
					End If
				End If
			End If

			m_strPreviousLateral = m_strModelLateral

			' Same placement codes as the steel path. After positioning, the geometry parameters
			' are pushed to whichever lateral parts exist.
			If m_iPlacement = 0 Then
				If m_cIZLateralDx Is Nothing Then
					m_cIZLateralDx = InsertLateral()
				End If
				PlaceLateralDX(m_cIZLateralDx)

				If m_cIZLateralSx Is Nothing Then
					m_cIZLateralSx = InsertLateral()
				End If
				PlaceLateralSX(m_cIZLateralSx)

				SetLateralLength(m_dblStairsRealLength)
				SetLateralHeight(m_dblLateralHeight)
				SetLateralWidth(m_dblLateralWidth)
				SetLateralThickness(m_dblLateralThickness)
				SetLateralFlangeC(m_dblLateralFlangeC)
				SetLateralAngle()
				SetLateralStairValues()
			ElseIf m_iPlacement = 1 Then
				If Not m_cIZLateralSx Is Nothing Then
					m_cIZLateralSx.RemoveEx(False)
					m_cIZLateralSx = Nothing
				End If
				If m_cIZLateralDx Is Nothing Then
					m_cIZLateralDx = InsertLateral()
				End If

				PlaceLateralDX(m_cIZLateralDx)

				SetLateralLength(m_dblStairsRealLength)
				SetLateralHeight(m_dblLateralHeight)
				SetLateralWidth(m_dblLateralWidth)
				SetLateralThickness(m_dblLateralThickness)
				SetLateralFlangeC(m_dblLateralFlangeC)
				SetLateralAngle()
				SetLateralStairValues()
			ElseIf m_iPlacement = 2 Then
				If Not m_cIZLateralDx Is Nothing Then
					m_cIZLateralDx.RemoveEx(False)
					m_cIZLateralDx = Nothing
				End If
				If m_cIZLateralSx Is Nothing Then
					m_cIZLateralSx = InsertLateral()
				End If
				PlaceLateralSX(m_cIZLateralSx)

				SetLateralLength(m_dblStairsRealLength)
				SetLateralHeight(m_dblLateralHeight)
				SetLateralWidth(m_dblLateralWidth)
				SetLateralThickness(m_dblLateralThickness)
				SetLateralFlangeC(m_dblLateralFlangeC)
				SetLateralAngle()
				SetLateralStairValues()
			End If


			Return True
		Catch ex As Exception
		End Try
	End Function

	''' <summary>
	''' Sets the right lateral on the part matrix, then moves it across the stair width. For a
	''' non-front model it is also lifted by half its height and tilted.
	''' </summary>
	Private Sub PlaceLateralDX(ByVal cIZElement As IZElement)
		Dim cIZPlaceStep As IZSceneElement = cIZElement
		Dim dX As Double, dY As Double, dZ As Double
		m_cIZMtrxPart.GetTranslation(dX, dY, dZ)
		cIZPlaceStep.SetPositionTransform(m_cIZMtrxPart)

		If Not m_bFrontLateralModel Then
			Dim iUnits As New IPROUnits(m_cIZSceneDoc)
			' The right side starts at the stair width minus the lateral width; for example, 1000
			' and 80 give 920, while m_iPosition 1 uses the full 1000.
			Dim dblLateralWidth As Double = m_dblStairsWidth - m_dblLateralWidth
			If m_iPosition = 1 Then dblLateralWidth = m_dblStairsWidth

			Dim dX1 As Double = iUnits.ConvertUnits(Nothing, dblLateralWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
			Dim dY1 As Double = iUnits.ConvertUnits(Nothing, m_dblLateralHeight / 2.0#, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

			Dim iMathPoint As New ZMathPoint
			iMathPoint.X = dX1
			iMathPoint.Y = dY1
			iMathPoint.Z = 0
			' The offsets are in part space, so they pass through the part matrix before becoming
			' the element's translation.
			iMathPoint.TransformBy(m_cIZMtrxPart)

			Dim cIZMtrx As IZMathMatrix
			cIZMtrx = cIZPlaceStep.GetPositionTransform
			cIZMtrx.SetTranslation(iMathPoint.X, iMathPoint.Y, iMathPoint.Z)
			cIZPlaceStep.SetPositionTransform(cIZMtrx)

			Dim cIZUtils As IZMathUtility = m_cIZBaseApp
			iMathPoint.X = dX1
			iMathPoint.Y = 0
			iMathPoint.Z = 0
			Dim iVect As New ZMathVector
			iVect.X = -1
			iVect.Y = 0
			iVect.Z = 0
			iVect.TransformBy(m_cIZMtrxPart)
			iMathPoint.TransformBy(m_cIZMtrxPart)
			' Rotates by 90 minus the stair angle about the transformed -X axis through the
			' shifted point at floor level. For example, a 40 degree stair gives 50 degrees, about
			' 0.873 rad.
			Dim cIZMathMtrxRotat As IZMathMatrix = cIZUtils.CreateRotationMathMatrixAboutAxis((90 - m_dblStairsAngle) * Math.PI / 180.0#, iMathPoint, iVect)
			cIZPlaceStep.ApplyTransform(cIZMathMtrxRotat)
		Else
			Dim iUnits As New IPROUnits(m_cIZSceneDoc)
			Dim dblLateralWidth As Double = m_dblStairsWidth - m_dblLateralWidth
			If m_iPosition = 1 Then dblLateralWidth = m_dblStairsWidth

			Dim dX1 As Double = iUnits.ConvertUnits(Nothing, dblLateralWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

			Dim iMathPoint As New ZMathPoint
			iMathPoint.X = dX1
			iMathPoint.Y = 0
			iMathPoint.Z = 0
			iMathPoint.TransformBy(m_cIZMtrxPart)

			Dim cIZMtrx As IZMathMatrix
			cIZMtrx = cIZPlaceStep.GetPositionTransform
			cIZMtrx.SetTranslation(iMathPoint.X, iMathPoint.Y, iMathPoint.Z)
			cIZPlaceStep.SetPositionTransform(cIZMtrx)
		End If

		m_objPage.update()
	End Sub

	''' <summary>
	''' Left counterpart of PlaceLateralDX. The offset is the lateral width itself, or 0 when
	''' m_iPosition is 1, and the part is mirrored after it is positioned.
	''' </summary>
	Private Sub PlaceLateralSX(ByVal cIZelement As IZElement)
		Dim cIZPlaceStep As IZSceneElement = cIZelement
		Dim dX As Double, dY As Double, dZ As Double
		m_cIZMtrxPart.GetTranslation(dX, dY, dZ)
		cIZPlaceStep.SetPositionTransform(m_cIZMtrxPart)

		If Not m_bFrontLateralModel Then
			Dim iUnits As New IPROUnits(m_cIZSceneDoc)
			Dim dY1 As Double = iUnits.ConvertUnits(Nothing, m_dblLateralHeight / 2.0#, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
			Dim dblWidth As Double = iUnits.ConvertUnits(Nothing, m_dblLateralWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
			Dim dX1 As Double = dblWidth
			If m_iPosition = 1 Then dX1 = 0

			Dim iMathPoint As New ZMathPoint
			iMathPoint.X = dX1
			iMathPoint.Y = dY1
			iMathPoint.Z = 0
			iMathPoint.TransformBy(m_cIZMtrxPart)

			Dim cIZMtrx As IZMathMatrix
			cIZMtrx = cIZPlaceStep.GetPositionTransform
			cIZMtrx.SetTranslation(iMathPoint.X, iMathPoint.Y, iMathPoint.Z)
			cIZPlaceStep.SetPositionTransform(cIZMtrx)

			Dim cIZUtils As IZMathUtility = m_cIZBaseApp
			Dim iVect As New ZMathVector
			' Unlike the right side, the pivot here is the part matrix translation read at the
			' start, not the shifted point.
			iMathPoint.X = dX
			iMathPoint.Y = dY
			iMathPoint.Z = dZ
			iVect.X = -1
			iVect.Y = 0
			iVect.Z = 0
			iVect.TransformBy(m_cIZMtrxPart)
			Dim cIZMathMtrxRotat As IZMathMatrix = cIZUtils.CreateRotationMathMatrixAboutAxis((90 - m_dblStairsAngle) * Math.PI / 180.0#, iMathPoint, iVect)
			cIZPlaceStep.ApplyTransform(cIZMathMtrxRotat)

			' The mirror is applied last, on the shape object returned by Utils, after the
			' position and tilt are set.
			Dim oShapeElement As Object = Utils.XformIZElementToTShape(m_objPage, cIZelement)
			oShapeElement.instanceshape.mirror(1)
		Else
			Dim iUnits As New IPROUnits(m_cIZSceneDoc)
			Dim dblLateralWidth As Double = iUnits.ConvertUnits(Nothing, m_dblLateralWidth, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
			Dim dX1 As Double = dblLateralWidth
			If m_iPosition = 1 Then dX1 = 0

			Dim iMathPoint As New ZMathPoint
			iMathPoint.X = dX1
			iMathPoint.Y = 0
			iMathPoint.Z = 0
			iMathPoint.TransformBy(m_cIZMtrxPart)

			Dim cIZMtrx As IZMathMatrix
			cIZMtrx = cIZPlaceStep.GetPositionTransform
			cIZMtrx.SetTranslation(iMathPoint.X, iMathPoint.Y, iMathPoint.Z)
			cIZPlaceStep.SetPositionTransform(cIZMtrx)

			Dim oShapeElement As Object = Utils.XformIZElementToTShape(m_objPage, cIZelement)
			oShapeElement.instanceshape.mirror(1)
		End If

		m_objPage.update()
	End Sub

#End Region

#Region "Rimuovi Laterali"
	''' <summary>
	''' Deletes every lateral of both kinds and zeroes the cached steel bounding box; errors are
	''' swallowed.
	''' </summary>
	Public Sub RemoveLaterals()
		Try
			If Not m_cIPROSteelLeft Is Nothing Then
				Dim iz As IZElement = CType(m_cIPROSteelLeft.IZElementPart, IZElement)
				iz.RemoveEx(False)
				m_cIPROSteelLeft = Nothing
			End If
			If Not m_cIPROSteelRight Is Nothing Then
				Dim iz As IZElement = CType(m_cIPROSteelRight.IZElementPart, IZElement)
				iz.RemoveEx(False)
				m_cIPROSteelRight = Nothing
			End If

			If Not m_cIZLateralDx Is Nothing Then
				m_cIZLateralDx.RemoveEx(False)
				m_cIZLateralDx = Nothing
			End If
			If Not m_cIZLateralSx Is Nothing Then
				m_cIZLateralSx.RemoveEx(False)
				m_cIZLateralSx = Nothing
			End If

			m_dSteelL = 0
			m_dSteelW = 0
			m_dSteelH = 0

			m_objPage.update()
		Catch ex As Exception
		End Try

	End Sub
#End Region

#Region "Inserisci Laterali Profilati"
	''' <summary>
	''' Builds a steel profile at the given length with the current norm, type, measure and
	''' material, and returns Nothing if any step throws.
	''' </summary>
	Private Function CreateSteelElement(ByVal dblLength As Double) As IPROSteels
		Dim oSteel As New IPROSteels
		Try
			oSteel.CreateConnectors = False
			oSteel.IDNormativa = m_iIDNorma
			oSteel.IDTypeComponent = m_iSteelType
			oSteel.Code = m_strMeasure
			oSteel.AddToBOM = True
			oSteel.Normative = m_strNormative
			oSteel.NumOfDecimalInLen = -1
			oSteel.Length = dblLength
			oSteel.FileData = m_strFileData
			oSteel.Material = m_strMaterial
			oSteel.FileMaterial = "Steel.dat"

			If m_strSteelUserLibrary <> "" Then
				' Only the last folder name of the user library path is passed on as the user
				' normative.
				Dim oInfo As New System.IO.DirectoryInfo(m_strSteelUserLibrary)
				oSteel.UserNormative = oInfo.Name
			End If

			Dim strFolder As String = Utils.GetMaterialFolder()
			' Adds the trailing separator so that Steel.dat joins the folder path.
			If Not strFolder.EndsWith("\") Then strFolder = strFolder & "\"
			Dim strSteelPath As String = strFolder & "Steel.dat"
			Dim strTexture As String = ""
			' Density is looked up in Steel.dat for the current material, and the texture name
			' comes back through strTexture.
			oSteel.Density = DataUtils.GetMaterialDensity(strSteelPath, m_strMaterial, strTexture)
			oSteel.Texture = strTexture

			Dim oUtils As New ICAOCommon.SceneUtils()
			Dim objHistory As Object = oUtils.GetShapeHistory(m_objShapeAssembly)
			' Each profile is created in a new compound shape added to the assembly's shape
			' history.
			Dim part As Object = objHistory.Shapes(EyeShapeTypes.triCompoundShape).Add()

			oSteel.CreateInPart(part)
			' Refreshes the shared screw thickness from the new profile.
			m_dblThicknessForScrew = oSteel.ThicknessForStairs

			m_objPage.update()
			Return oSteel
		Catch ex As Exception
		End Try
	End Function

#End Region

	''' <summary>
	''' Writes Depth in system length units when the step element and its parameter exist. The
	''' page-unit value is kept in m_dblStepDepth in every case, even when the write fails or no
	''' step exists.
	''' </summary>
	Public Sub SetStepDepth(ByVal dVal As Double)
		If Not m_cIZStepElement Is Nothing Then
			Dim iUnits As New IPROUnits(m_cIZStepElement)
			Dim cIZElement As IZSceneElement = m_cIZStepElement
			Try
				Dim iParamMgr As IZParameterMgr
				iParamMgr = cIZElement.ParameterMgr
				Dim iParam As IZParameter = iParamMgr.GetParameterByName("Depth")
				If Not iParam Is Nothing Then
					Dim dValue As Object = iUnits.ConvertUnits(Nothing, dVal, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
					iParam.Value = CDbl(dValue)
				End If
				m_objPage.update()
			Catch ex As Exception
			End Try
		End If
		m_dblStepDepth = dVal
	End Sub

	''' <summary>
	''' Same pattern as SetStepDepth, applied to the step's Thickness parameter and
	''' m_dblStepThickness.
	''' </summary>
	Public Sub SetStepThickness(ByVal dVal As Double)
		If Not m_cIZStepElement Is Nothing Then
			Dim iUnits As New IPROUnits(m_cIZStepElement)
			Dim cIZElement As IZSceneElement = m_cIZStepElement
			Try
				Dim iParamMgr As IZParameterMgr
				iParamMgr = cIZElement.ParameterMgr
				Dim iParam As IZParameter = iParamMgr.GetParameterByName("Thickness")
				If Not iParam Is Nothing Then
					Dim dValue As Object = iUnits.ConvertUnits(Nothing, dVal, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
					iParam.Value = CDbl(dValue)
				End If
				m_objPage.update()
			Catch ex As Exception

			End Try
		End If

		m_dblStepThickness = dVal

	End Sub

	''' <summary>
	''' Same pattern, applied to the landing element's Thickness parameter and
	''' m_dblLandingThickness.
	''' </summary>
	Public Sub SetLandingThickness(ByVal dVal As Double)
		If Not m_cIZLandingElm Is Nothing Then
			Dim iUnits As New IPROUnits(m_cIZLandingElm)
			Dim cIZElement As IZSceneElement = m_cIZLandingElm
			Try
				Dim iParamMgr As IZParameterMgr
				iParamMgr = cIZElement.ParameterMgr
				Dim iParam As IZParameter = iParamMgr.GetParameterByName("Thickness")
				If Not iParam Is Nothing Then
					Dim dValue As Object = iUnits.ConvertUnits(Nothing, dVal, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
					iParam.Value = CDbl(dValue)
				End If
				m_objPage.update()
			Catch ex As Exception

			End Try
		End If

		m_dblLandingThickness = dVal

	End Sub

	''' <summary>
	''' Sets Height on each lateral that exists, each in its own Try so that a failure on one does
	''' not block the other. No field is stored and the page is not refreshed here.
	''' </summary>
	Public Sub SetLateralHeight(ByVal dVal As Double)
		If Not m_cIZLateralDx Is Nothing Then
			Dim iUnits As New IPROUnits(m_cIZLateralDx)
			Dim cIZElement As IZSceneElement = m_cIZLateralDx
			Try
				Dim iParamMgr As IZParameterMgr
				iParamMgr = cIZElement.ParameterMgr
				Dim iParam As IZParameter = iParamMgr.GetParameterByName("Height")
				If Not iParam Is Nothing Then
					Dim dValue As Object = iUnits.ConvertUnits(Nothing, dVal, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
					iParam.Value = CDbl(dValue)
				End If
			Catch ex As Exception

			End Try
		End If

		If Not m_cIZLateralSx Is Nothing Then
			Dim iUnits As New IPROUnits(m_cIZLateralSx)
			Dim cIZElement As IZSceneElement = m_cIZLateralSx
			Try
				Dim iParamMgr As IZParameterMgr
				iParamMgr = cIZElement.ParameterMgr
				Dim iParam As IZParameter = iParamMgr.GetParameterByName("Height")
				If Not iParam Is Nothing Then
					Dim dValue As Object = iUnits.ConvertUnits(Nothing, dVal, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
					iParam.Value = CDbl(dValue)
				End If
			Catch ex As Exception

			End Try
		End If
	End Sub

End Class
