' Builds and maintains an end-cap part for a steel profile in an IronCAD assembly. CreatePart adds
' a part next to the profile, finds its shape among the children of the profile's T shape, tags it
' and reads the cap size. GetCapDimension, UpdateSteelCap and GetAttachmentPosition each resolve
' the same data folder and read the row for m_strCodice from m_strDataFile, converted to scene
' units, then choose values by m_iSteelType. CreateAttachPoint places a connector at the position
' from GetAttachmentPosition. RemoveAttachPoint fixes the shape's pose before deleting connectors,
' and ConnectToSteelAttachPnt makes sure the profile has connectors before attaching the cap at
' end m_iEndFound.
Imports IronCADCOMInterop
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports ICADApi = interop.ICApiIronCAD
Imports interop.ICApiIronCAD

Partial Public Class IPROSteelEndCap
#Region " Variables "
    '/Id della class

    '/Documento attivo

    '/Shape della T di riferimento

    '/Pagina di inserimento

    '/Campo timpatura

#End Region

#Region " Create Part "

	Private Sub CreatePart()
		Dim assembly As IZAssembly
		Dim part As IZPart
		' The part is created in the profile's own parent assembly, so the cap is a sibling of the
		' profile.
		assembly = m_cIZSteelElement.GetParent

		part = assembly.CreatePart
		m_cIZSteelCapElement = part
		Dim tmp As Object

		tmp = m_objSteelTShape.parent
		Dim obj As Object
		' The new part is matched by its Id among the children of the T shape's parent. If no
		' match is found, m_objSteelCapShape is not set, so UpdateSteelCap and
		' GetAttachmentPosition later do nothing.
		obj = findTShapeInChildren(tmp.childshapes, m_cIZSteelCapElement.Id)
		If obj Is Nothing = False Then
			m_objSteelCapShape = obj.instanceshape
			SetShapeBehavior(m_objSteelCapShape, CLASS_ID)
			GetCapDimension()
		End If
	End Sub

	''' <summary>
	''' Sets the cap width and height from the library row. If the folder is missing or
	''' GetComponentData fails, it returns without changing any field.
	''' </summary>
	Private Sub GetCapDimension()
		Dim dataFoler As String = ""
		Dim libraryCompFolder As String = ""

		' An empty library folder falls back to the user norm folder, built as GetNormeFolder()
		' followed by Norme\User\, the user normative and a trailing backslash.
		dataFoler = GetLibraryDataFolder(m_iIDNorma)
		If (dataFoler = "") Then
			Dim norm As String
			norm = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
			If (Directory.Exists(norm)) Then
				dataFoler = norm
			Else
				MessageBox.Show("Folder " & dataFoler & "not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			End If
		End If

		libraryCompFolder = GetLibraryCompFolder(0)
		Dim objComponentData() As String = Nothing
		Dim objComponentDataSceneUnit() As String = Nothing
		' The file path is the data folder, then the component subfolder, then the data file name.
		' The row is selected by m_strCodice in unit m_iUnit.
		If (GetComponentData(dataFoler & libraryCompFolder & m_strDataFile, m_strCodice, m_iUnit, objComponentData)) Then
			ConverArrayToSceneUnit(m_objPage, objComponentData, objComponentDataSceneUnit, m_iUnit)

			' Reads the library values converted to scene units, as the cap builders get them. Types
			' 7 and 9 give a square cap from index 1. Unlisted types keep the previous width and height.
			Select Case m_iSteelType
				Case 1, 2, 3, 4, 5, 6, 19
					m_dblCapWidth = Val(objComponentDataSceneUnit(1))
					m_dblCapHeight = Val(objComponentDataSceneUnit(3))
				Case 7, 9
					m_dblCapWidth = Val(objComponentDataSceneUnit(1))
					m_dblCapHeight = Val(objComponentDataSceneUnit(1))
				Case 8, 14, 15, 17, 18
					m_dblCapWidth = Val(objComponentDataSceneUnit(1))
					m_dblCapHeight = Val(objComponentDataSceneUnit(4))
			End Select

			' The profile size fields are overwritten with the cap size. For a type with no case,
			' they take the previous cap values.
			m_dblSteelWidth = m_dblCapWidth
			m_dblSteelHeight = m_dblCapHeight
		End If
	End Sub

	''' <summary>
	''' Rebuilds an existing cap from the current library row and thickness, then refreshes BOM
	''' data. It does nothing when no cap shape has been found.
	''' </summary>
	Public Sub UpdateSteelCap()
		If (Not m_objSteelCapShape Is Nothing) Then
			Dim dataFoler As String = ""
			Dim libraryCompFolder As String = ""

			dataFoler = GetLibraryDataFolder(m_iIDNorma)
			If (dataFoler = "") Then
				Dim norm As String
				norm = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
				If (Directory.Exists(norm)) Then
					dataFoler = norm
				Else
					MessageBox.Show("Folder " & dataFoler & "not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return
				End If
			End If

			libraryCompFolder = GetLibraryCompFolder(0)

			Dim objComponentData() As String = Nothing
			Dim objComponentDataSceneUnit() As String = Nothing

			If (GetComponentData(dataFoler & libraryCompFolder & m_strDataFile, m_strCodice, m_iUnit, objComponentData)) Then
				ConverArrayToSceneUnit(m_objPage, objComponentData, objComponentDataSceneUnit, m_iUnit)

				Dim dblS As Double
				' The thickness is converted with the same page and unit as the array, so every
				' value passed to the builder is in scene units.
				dblS = ConvertToSceneUnit(m_objPage, m_dblS, m_iUnit)
				UpdateSteelCap(objComponentDataSceneUnit, dblS, m_iUnit)
				SetBOMData()
			End If
		End If
	End Sub

	Private Sub CreateAttachPoint()
		'forzo l'aggiornamento in quanto nel caso in cui venga invocato il metodo su una shape appena creata,
		'che non ha subito propagazione la posizione non e' conosciuta
		m_objSteelCapShape.update()
		m_objPage.update()

		Dim cIZConnectorMgr As ICADApi.IZConnectorMgr
		cIZConnectorMgr = m_cIZSteelCapElement
		Dim v As ICAOCommon.ICVector4d
		v = GetAttachmentPosition()
		' A connector is added only when the cap part has none, so repeated calls never add a
		' second one.
		If (cIZConnectorMgr.GetConnectorsCount() < 1) Then
			Dim cIZMathMatrix As ICADApi.ZMathMatrix
			cIZMathMatrix = New ICADApi.ZMathMatrix
			Dim idx As Integer


			idx = cIZConnectorMgr.CreateConnector(ICADApi.eZConnectorType.Z_CONNECTOR_AXES, "IPROSteels_N", cIZMathMatrix)

			Dim m As ICAOCommon.ICMatrix4d

			m = New ICAOCommon.ICMatrix4d

			' v is Nothing only when the data folder was not found. In that case the matrix keeps
			' no translation, and only the end rotation below can apply.
			If (Not v Is Nothing) Then
				Dim uInfo As IPROUnits
				uInfo = New IPROUnits(m_cIZSteelCapElement)

				Dim X As Double
				' The position is in page units and the connector transform takes system length
				' units, so each axis is converted on its own.
				X = uInfo.ConvertUnits(Nothing, v.X, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
				Dim Y As Double
				Y = uInfo.ConvertUnits(Nothing, v.Y, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
				Dim Z As Double
				Z = uInfo.ConvertUnits(Nothing, v.Z, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

				m.SetTranslation(X, Y, Z, False)
			End If

			If (m_iEndFound = 1) Then
				' For end 1 the connector axes are also turned 180 degrees. The other end keeps
				' the translation only.
				m.SetRotation(1, 180, True)
			End If

			' Flattens the 4x4 matrix row by row into 16 values at index r*4+c. For example, row
			' 1, column 2 goes to p(6).
			Dim p(15) As Double
			Dim index As Integer = 0
			Dim r, c As Integer

			For r = 0 To 3
				For c = 0 To 3
					p(index) = m.Value(r, c)
					index = index + 1
				Next
			Next

			Dim mathUtility As ICADApi.IZMathUtility
			' The application object is used through IZMathUtility to turn the flat array into a
			' ZMathMatrix.
			mathUtility = m_cIZSteelCapElement.Application
			Dim mm As ICADApi.ZMathMatrix
			mm = mathUtility.CreateMathMatrix(p)

			cIZConnectorMgr.SetConnectorTransform(idx, mm)
		End If
	End Sub

	''' <summary>
	''' Returns the cap attach point in page units as half of one or two library dimensions. For
	''' two-axis types, end 0 takes positive Y and any other end takes negative Y. For example, type
	''' 4 with value 1 = 200 and value 3 = 100 gives (50, 100, 0) at end 0 and (50, -100, 0)
	''' otherwise.
	''' </summary>
	Private Function GetAttachmentPosition() As ICAOCommon.ICVector4d
		Dim v As New ICAOCommon.ICVector4d

		If (Not m_objSteelCapShape Is Nothing) Then
			Dim dataFoler As String = ""
			Dim libraryCompFolder As String = ""

			dataFoler = GetLibraryDataFolder(m_iIDNorma)
			If (dataFoler = "") Then
				Dim norm As String
				norm = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
				If (Directory.Exists(norm)) Then
					dataFoler = norm
				Else
					MessageBox.Show("Folder " & dataFoler & "not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return Nothing
				End If
			End If

			libraryCompFolder = GetLibraryCompFolder(0)

			Dim objComponentData() As String = Nothing
			Dim objComponentDataSceneUnit() As String = Nothing

			If (GetComponentData(dataFoler & libraryCompFolder & m_strDataFile, m_strCodice, m_iUnit, objComponentData)) Then
				ConverArrayToSceneUnit(m_objPage, objComponentData, objComponentDataSceneUnit, m_iUnit)

				Select Case m_iSteelType
					' VB cases do not fall through, so types 1, 2, 7, 8 and 9 return the vector as
					' constructed.
					Case 1
					Case 2
					Case 3
						v.SetPosition(Val(objComponentDataSceneUnit(3)) / 2, 0, 0)
					Case 4
						v.SetPosition(Val(objComponentDataSceneUnit(3)) / 2, -Val(objComponentDataSceneUnit(1)) / 2, 0)
						If (m_iEndFound = 0) Then
							v.SetPosition(Val(objComponentDataSceneUnit(3)) / 2, Val(objComponentDataSceneUnit(1)) / 2, 0)
						End If
					Case 5
						v.SetPosition(0, -Val(objComponentDataSceneUnit(3)) / 2, 0)
						If (m_iEndFound = 0) Then
							v.SetPosition(0, Val(objComponentDataSceneUnit(3)) / 2, 0)
						End If
					Case 6
						v.SetPosition(0, -Val(objComponentDataSceneUnit(1)) / 2, 0)
						If (m_iEndFound = 0) Then
							v.SetPosition(0, Val(objComponentDataSceneUnit(1)) / 2, 0)
						End If
					Case 7
					Case 8
					Case 9
					Case 15
						v.SetPosition(Val(objComponentDataSceneUnit(4)) / 2, -Val(objComponentDataSceneUnit(1)) / 2, 0)
						If (m_iEndFound = 0) Then
							v.SetPosition(Val(objComponentDataSceneUnit(4)) / 2, Val(objComponentDataSceneUnit(1)) / 2, 0)
						End If
					Case 14
						v.SetPosition(Val(objComponentDataSceneUnit(1)) / 2, 0, 0)
						If (m_iEndFound = 0) Then
							' For type 14 both branches give the same point, so the end does not
							' change it.
							v.SetPosition(Val(objComponentDataSceneUnit(1)) / 2, 0, 0)
						End If
					Case 17
						v.SetPosition(Val(objComponentDataSceneUnit(1)) / 2, 0, 0)
					Case 18
						v.SetPosition(Val(objComponentDataSceneUnit(4)) / 2, 0, 0)
					Case 19
						v.SetPosition(Val(objComponentDataSceneUnit(3)) / 2, 0, 0)
				End Select
			End If
		End If

		Return v
	End Function

	''' <summary>
	''' Before deleting connectors, the position expressions are replaced by their current values.
	''' The loop then removes index 0 once per connector, and a failed removal is ignored so the
	''' loop goes on.
	''' </summary>
	Private Sub RemoveAttachPoint()
		Dim cIZConnectorMgr As ICADApi.IZConnectorMgr
		cIZConnectorMgr = m_cIZSteelCapElement

		If (cIZConnectorMgr.GetConnectorsCount() > 0) Then
			Me.ClearPositionExpression(m_objSteelCapShape)

			Dim iCount As Integer
			iCount = cIZConnectorMgr.GetConnectorsCount() - 1

			For i As Integer = iCount To 0 Step -1
				Try
					cIZConnectorMgr.RemoveConnectorByIndex(0)
				Catch ex As Exception
				End Try
			Next
		End If
	End Sub

	''' <summary>
	''' The position and rotation are read before the seven expressions are blanked. They are then
	''' written back, so the shape keeps its pose as plain values instead of expressions.
	''' </summary>
	Private Sub ClearPositionExpression(ByVal shape As Object)
		Dim x As Double
		Dim y As Double
		Dim z As Double

		GetShapePosition(shape, x, y, z)

		Dim rotx As Double
		Dim roty As Double
		Dim rotz As Double
		Dim rotAngle As Double

		GetShapeRotation(shape, rotx, roty, rotz, rotAngle)

		Dim objPositionComponent As Object

		objPositionComponent = shape.Components(eyeShapeComponentTypes.triPosition).Item(1)
		objPositionComponent.Variable(eyePositionAndAnchorComponentVariables.triX).expression = ""
		objPositionComponent.Variable(eyePositionAndAnchorComponentVariables.triY).expression = ""
		objPositionComponent.Variable(eyePositionAndAnchorComponentVariables.triZ).expression = ""
		objPositionComponent.Variable(eyePositionAndAnchorComponentVariables.triRotX).Expression = ""
		objPositionComponent.Variable(eyePositionAndAnchorComponentVariables.triRotY).Expression = ""
		objPositionComponent.Variable(eyePositionAndAnchorComponentVariables.triRotZ).Expression = ""
		objPositionComponent.Variable(eyePositionAndAnchorComponentVariables.triRotAngle).Expression = ""

		SetShapePosition(shape, x, y, z)
		SetShapeRotation(shape, rotx, roty, rotz, rotAngle)
	End Sub

	''' <summary>
	''' Runs only when m_bCreateConnectors is set. Any exception is swallowed, so a failed attach
	''' leaves the cap unconnected with no message.
	''' </summary>
	Private Sub ConnectToSteelAttachPnt()
		If (m_bCreateConnectors) Then
			Try
				Dim connectorMgr As IZConnectorMgr
				connectorMgr = m_cIZSteelElement

				' With fewer than two connectors, the profile's attach points are rebuilt. The
				' geometry is then marked dirty and the scene updated so the connectors exist
				' before AttachElements uses end m_iEndFound.
				If (connectorMgr.GetConnectorsCount() < 2) Then
					Dim objSteels As Profilati.IPROSteels
					objSteels = New Profilati.IPROSteels(m_cIZSteelElement, m_objSteelTShape.instanceshape)
					objSteels.CreateConnectors = True
					objSteels.CreateAttachPoints()
					m_cIZSteelElement.SetDirtyFlag(ICADApi.eZDirtyFlag.Z_DIRTY_GEOMETRY)
					m_cIZSceneDoc.Update()
				End If

				SetConnector.AttachElements(m_cIZSteelElement, m_cIZSteelCapElement, m_iEndFound, 0)
			Catch ex As Exception
			End Try
		End If
	End Sub

	''' <summary>
	''' Sets m_dblThickness as the size-box height of the first unsuppressed extrude in the cap
	''' history, then refreshes BOM data and the display. Later extrudes are left as they are, and
	''' errors are ignored.
	''' </summary>
	Public Sub UpdateThickness()
		Try
			Dim obj As Object
			obj = Nothing
			Dim count As Integer

			count = m_objSteelCapShape.components(eyeShapeComponentTypes.triHistory).Item(1).Shapes.count
			' History shapes are indexed from 1 to count.
			For i As Integer = 1 To count
				obj = m_objSteelCapShape.components(eyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
				If (obj.suppressed = False And obj.type = eyeShapeTypes.triExtrudeShape) Then
					Dim objSizeBox As Object
					objSizeBox = obj.Components(eyeShapeComponentTypes.triSizeBox).Item(1)

					Dim dblHeight As Double
					dblHeight = objSizeBox.Variable(eyeSizeboxComponentVariables.triHeight).Value

					objSizeBox.Variable(eyeSizeboxComponentVariables.triHeight).Value = m_dblThickness
					SetBOMData()
					m_objSteelCapShape.update()
					m_objPage.update()
					Exit For
				End If
			Next
		Catch ex As System.Exception
		End Try
	End Sub

#End Region

End Class
