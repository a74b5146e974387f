Option Strict Off
Option Explicit On

Imports ICAOCommon

Partial Public Class IPROSteels

#Region "Attributes Member variables"

#End Region

#Region "IPROSteels Public Methods"



	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'   Function Create_UPN_IPN_Cut
	'   Create the cut for the element in the Shape
	'
	Private Function Create_UPN_IPN_Cut(ByVal iType As Integer, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, _
										ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double, ByVal iUnit As UnitUtils.ICUnit) As Object
		'
		' The Shapes collection property must be passed an enumeration to help define
		' the new shape.  The three most common for IRCommand programming are
		' eyeExtrudeShape,eyeSwingShape and eyeRevolveShape.  The Add property
		' automatically updates all associativity and region calculations for you,
		' therefore you don't have to call the Update method.  When you call the Add
		' property, you create a new shape in our Shapes collection.  The shape is
		' initially defined as a rectangle.  IRCommand automatically adds all the
		' components to define the shape in its History Component.  However it does
		' not set the component's variables or add it to your Component's collection.
		' Therefore we must
		'   get a reference the History Component, then get a reference to the Shapes
		'   collection in the History Component's Shapes collection, next we use the Add property
		'   to get the newly created shape, finally we add the remaining components that
		'   make up the shape to the newly created Shape.
		' eyeExtrudeShape components are: history,sweep,position and profile.
		dim objShape as Object
		' iType 0 builds the start cut; any other value builds the end cut at m_dblL.
		objShape = m_objShapePart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1)

        Dim objExtrudeShape As Object
        objExtrudeShape = objShape.Shapes(IronCADCOMInterop.EyeShapeTypes.triExtrudeShape).Add()

        ' The following code is contained in the Add property for Macros and external Drivers
        ' If you are writing a Macro or a Driver, the statements below are not needed
        Dim objVariableComponent As Object
        objVariableComponent = objExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Add

        ' These values tag the shape as this plug-in's end cut and record its tolerance and side.
        objVariableComponent.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objVariableComponent.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "EndCut"
        objVariableComponent.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value = m_dblCutToll
        objVariableComponent.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value = iType

        objExtrudeShape.name = "EndCut"

        ' Position the box
        InitializeSizebox(objExtrudeShape, dblB, dblH, dblB) ' The width of the sketch must be embodied in Y 
        SetShapeAnchorPosition(objExtrudeShape, 0, 0, 0)
		if iType = 0 Then
			SetShapeRotation(objExtrudeShape, 0, 1, 0, -90)
			SetShapePosition(objExtrudeShape, dblB / 2, 0, 0)
            If m_iSteelType = Profilati.IPROSteels.SteelTypes.PROF_TYPE_UPN Then
                ' This overrides the X set just above, because UPN is positioned at the full width
                ' instead of its centre.
                SetShapePosition(objExtrudeShape, dblB, 0, 0)
            End If

            Dim objPos As Object
            objPos = objExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            ' Z is bound to Shape1's Z, so the start cut follows the beam when it moves.
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Position\Z"
            ' lock the variables so they don't get recalculcated when updated
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Lock = True
        Else
			SetShapeRotation(objExtrudeShape, 0, 1, 0, -90)
			'When the column is cut from end beam the EndCut is cut at position dblL on x direction 
			'
			SetShapePosition(objExtrudeShape, dblB / 2, 0, m_dblL)
			If m_iSteelType = Profilati.IPROSteels.SteelTypes.PROF_TYPE_UPN Then
                SetShapePosition(objExtrudeShape, dblB, 0, m_dblL)
            End If

            Dim objPos As Object
            objPos = objExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
            ' Z is bound to Shape1's height plus Z, so the end cut stays on the far face when the
            ' beam length changes.
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Sizebox\Height + Parent\Shape1\Position\Z"
            ' lock the variables so they don't get recalculcated when updated
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPos.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).Lock = True

        End If

        ' get the profile component of the new shape
        Dim objProfile As Object
        objProfile = objExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triProfile).Item(1)

        Dim objProfileObj As Object
        objProfileObj = objProfile.Profile

        Dim dblCutToll As Double
        ' A zero tolerance falls back to 0.002 m expressed in centimeters (0.2). The Variable
        ' component above still stores the raw zero.
        dblCutToll = m_dblCutToll
        If dblCutToll = 0 Then
            dblCutToll = ConvertFromUnitToUnit(m_objShapePart.page, 0.002, UnitUtils.ICUnit.icuMeters, UnitUtils.ICUnit.icuCentimeters)
        End If
        Dim dbTmp As Double
        dbTmp = ConvertToSceneUnit(m_objShapePart.page, dblCutToll, iUnit)

        Dim dbR As Double
        Dim dbZn As Double

        dbR = dblR
        ' Clearance added to half the flange overhang on each side of the web, because the IPN cut
        ' is centred. Example: dblB=100, dblA=6, tolerance=2 gives (100-6)/2+2 = 49.
        dbZn = (dblB - dblA) / 2 + dbTmp
        Dim p1x As Double
        Dim p1y As Double
        p1x = 0
        p1y = 0
        If m_iSteelType = Profilati.IPROSteels.SteelTypes.PROF_TYPE_UPN Then
            ' UPN is open on one side, so the pocket spans the whole overhang plus clearance.
            ' Example: 100-6+2 = 96.
            dbZn = dblB - dblA + dbTmp
            p1x = dblE - dblB / 2 * 0.08
            p1y = p1x + (dblB - dblA) * 0.08
        End If
		If (m_iSteelType = Profilati.IPROSteels.SteelTypes.PROF_TYPE_IPN) Then
            ' p1y exceeds p1x by a fraction of the overhang, so the inner flange edge runs
            ' slanted. Example: dblE=10, dblB=100, dblA=6 gives p1x=6.5 and p1y=13.08. Other steel
            ' types keep both at 0.
            p1x = dblE - dblB / 4 * 0.14
            p1y = p1x + ((dblB / 2) - (dblA / 2)) * 0.14
        End If

        If iType = 0 Then
			' The pocket depth is kept so other code can read how far the start cut reaches.
			m_dblDistStartCut = dbZn
			Dim objPath As Object
			objPath = objProfileObj.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
			objPath = objProfileObj.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
			objPath.SetStartPoint(0, dblH / 2)
			objPath.AddLineTo(dbZn, dblH / 2)
			objPath.AddLineTo(dbZn, dblH / 2 - (p1x + dbTmp))
			objPath.AddLineTo(dbTmp, dblH / 2 - (0 + p1y + dbTmp))
			objPath.AddLineTo(dbTmp, -dblH / 2 + (0 + p1y + dbTmp))
			objPath.AddLineTo(dbZn, -dblH / 2 + (p1x + dbTmp))
			objPath.AddLineTo(dbZn, -dblH / 2)
			objPath.AddLineTo(0, -dblH / 2)
			objPath.AddLineTo(0, dblH / 2)
			' Radii go in mirrored pairs, 3 with 9 and 5 with 7, so the top and bottom flanges
			' round alike.
			objPath.AddFilletAt(3, dblR1)
			objPath.AddFilletAt(5, dblR)
			objPath.AddFilletAt(7, dblR)
			objPath.AddFilletAt(9, dblR1)

            ' End Cut
        Else
			' The pocket depth is kept so other code can read how far the end cut reaches.
			m_dblDistEndCut = dbZn
			Dim objPath As Object
			objPath = objProfileObj.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
			objPath = objProfileObj.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
			objPath = objProfileObj.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPath).Add
			objPath.SetStartPoint(0, dblH / 2)
			' The X values are mirrored to negative so that, under the same rotation, the pocket
			' extends back into the beam from its end.
			objPath.AddLineTo(-dbZn, dblH / 2)
			objPath.AddLineTo(-dbZn, dblH / 2 - (p1x + dbTmp))
			objPath.AddLineTo(-dbTmp, dblH / 2 - (0 + p1y + dbTmp))
			objPath.AddLineTo(-dbTmp, -dblH / 2 + (0 + p1y + dbTmp))
			objPath.AddLineTo(-dbZn, -dblH / 2 + (p1x + dbTmp))
			objPath.AddLineTo(-dbZn, -dblH / 2)
			objPath.AddLineTo(0, -dblH / 2)
			objPath.AddLineTo(0, dblH / 2)
			objPath.AddFilletAt(3, dblR1)
			objPath.AddFilletAt(5, dblR)
			objPath.AddFilletAt(7, dblR)
			objPath.AddFilletAt(9, dblR1)
		End If

        ' get the sweep component of the new shape
        Dim objSweep As Object
        objSweep = objExtrudeShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)

        ' disable activated handles editing
        objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triActivatedEditHandles).value = IronCADCOMInterop.EyeActivatedEditHandles.triNoEditHandles

        ' change the first object type to subtract
        objSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triOperationType) = IronCADCOMInterop.EyeShapeOperationTypes.triSubtract

        ' now update the shape
        objExtrudeShape.Update()

        ' Reset the sizebox
        objExtrudeShape.ResetSizeBox()

        Create_UPN_IPN_Cut = objExtrudeShape
    End Function
#End Region


End Class
