' Builds wind-bracing end cuts on IronCAD steel shapes and places them on the steel being cut.
' CreateCutWindShape reads the profile parameters of the reference steel according to its type. It
' enlarges the height and E values and hands them, with the reference sizebox height, to a builder
' for that section type. The three-argument AddFinalCutToWindSteel inserts a cutting shape into
' the target's history. It places the shape using the pose that setDrillPosition computes, sets it
' to subtract and tags it with variables. The two-argument overload instead delegates to
' IPROSteels with a tolerance read from registry settings.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.Win32
Imports IronCADCOMInterop
Imports interop.ICApiIronCAD
Imports IronCADConst
Partial Public Class IPRONewTrimExtend

    ''' <summary>
    ''' Returns the cutting shape from CreateCutHE, CreateCutIPN or CreateCutUPE, chosen by the
    ''' steel type of objRefSteel; objSteelToCut is only passed through to the chosen builder.
    ''' </summary>
    Private Function CreateCutWindShape(ByVal objRefSteel As Object, ByVal objSteelToCut As Object) As Object

        Dim dblHE As Double
        Dim dblA As Double
        Dim dblB As Double
        Dim dblE As Double
        Dim dblR As Double
        Dim dblR1 As Double
        Dim dblSpace As Double
        Dim objTriSizeBoxRef As Object
        Dim dblSteelHE As Double
        Dim objTriSizeBoxToCut As Object
        Dim dblSteelHI As Double
        Dim dblIPNHI As Double
        Dim dblRadiusWorkPart As Double
        Dim dblUPEHI As Double

        ' Only types 1, 2 and 19 are handled; any other type leaves the Select without a Return,
        ' so the function yields Nothing.
        Select Case Utils.GetSteelType(objRefSteel)
            Case 1
                Call ParamUtils.GetParamInShape(objRefSteel, "H", dblHE, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "B", dblB, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "A", dblA, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "E", dblE, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "R", dblR, "")

                objTriSizeBoxRef = GetIShapeSteel(objRefSteel)
                ' Despite its name, this sizebox belongs to the reference steel's shape, not to
                ' objSteelToCut, and its height is passed on as the last argument.
                objTriSizeBoxToCut = objTriSizeBoxRef.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                dblSteelHE = objTriSizeBoxToCut.Variable(EyeSizeboxComponentVariables.triHeight).Value
                ' Height gets 20 added and E gets 10 added before the cut is built, e.g. H 200
                ' becomes 220 and E 8 becomes 18.
                dblHE = dblHE + 20
                dblE = dblE + 10
                Return CreateCutHE(objSteelToCut, dblHE, dblB, dblA, dblE, dblR, dblSteelHE)

            Case 2
                Call ParamUtils.GetParamInShape(objRefSteel, "H", dblHE, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "B", dblB, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "A", dblA, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "E", dblE, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "R", dblR, "")
                ' The IPN branch differs from type 1 only by also reading R1 and passing it to the
                ' builder.
                Call ParamUtils.GetParamInShape(objRefSteel, "R1", dblR1, "")

                objTriSizeBoxRef = GetIShapeSteel(objRefSteel)
                objTriSizeBoxToCut = objTriSizeBoxRef.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                dblIPNHI = objTriSizeBoxToCut.Variable(EyeSizeboxComponentVariables.triHeight).Value
                dblHE = dblHE + 20
                dblE = dblE + 10

                Return CreateCutIPN(objSteelToCut, dblHE, dblB, dblA, dblE, dblR, dblR1, dblIPNHI)

            Case 19

                ' For type 19 the parameters land in differently named locals: H in dblSteelHI, B
                ' in dblR1, A in dblSteelHE, E in dblSpace and R1 in dblRadiusWorkPart, so
                ' CreateCutUPE still receives them in the H, B, A, E, R, R1 order.
                Call ParamUtils.GetParamInShape(objRefSteel, "H", dblSteelHI, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "B", dblR1, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "A", dblSteelHE, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "E", dblSpace, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "R", dblR, "")
                Call ParamUtils.GetParamInShape(objRefSteel, "R1", dblRadiusWorkPart, "")
                objTriSizeBoxRef = GetIShapeSteel(objRefSteel)
                objTriSizeBoxToCut = objTriSizeBoxRef.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                dblUPEHI = objTriSizeBoxToCut.Variable(EyeSizeboxComponentVariables.triHeight).Value

                ' Same enlargement as the other types: H gets 20 added and E gets 10 added.
                dblSteelHI = dblSteelHI + 20
                dblSpace = dblSpace + 10

                Return CreateCutUPE(objSteelToCut, dblSteelHI, dblR1, dblSteelHE, dblSpace, dblR, dblRadiusWorkPart, dblUPEHI)

        End Select

    End Function

    ''' <summary>
    ''' Adds an already built cutting shape to the steel as a subtracting feature; iType is stored
    ''' in the tag variables unchanged.
    ''' </summary>
    Private Sub AddFinalCutToWindSteel(ByVal objSteelToCut As Object, ByVal objCuttingIShape As Object, ByVal iType As Object)

        Dim objHistoryToCut As Object = objSteelToCut.Components(EyeShapeComponentTypes.triHistory).Item(1)
        Dim objSlotCut As Object
        Dim ICPos As Object

        ' Position, operation type, variables and name below are all written on the shape returned
        ' by InsertShape, not on objCuttingIShape.
        objSlotCut = objHistoryToCut.InsertShape(objCuttingIShape)

        ' Position expressions are cleared before literal rotation and translation values are
        ' written into the position component.
        Call Utils.ClearShapeExpressionPosition(objSlotCut)
        ICPos = New ICAOCommon.ICPosition
        ' ICPos is filled ByRef with an axis-angle rotation and a translation computed from the
        ' part's global and anchor matrices.
        setDrillPosition(objSteelToCut, objCuttingIShape, ICPos)

        ' elaboro la posizione
        With objSlotCut.Components(EyeShapeComponentTypes.triPosition).Item(1)
            .Variable(EyePositionAndAnchorComponentVariables.triRotX).Value = ICPos.RotX
            .Variable(EyePositionAndAnchorComponentVariables.triRotY).Value = ICPos.RotY
            .Variable(EyePositionAndAnchorComponentVariables.triRotZ).Value = ICPos.RotZ
            .Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Value = ICPos.RotAngle

            .Variable(EyePositionAndAnchorComponentVariables.triX).Value = ICPos.PosX
            .Variable(EyePositionAndAnchorComponentVariables.triY).Value = ICPos.PosY
            .Variable(EyePositionAndAnchorComponentVariables.triZ).Value = ICPos.PosZ
        End With

        With objSlotCut.Components(EyeShapeComponentTypes.triSweep).Item(1)
            .Variable(EyeSolidComponentVariables.triOperationType) = EyeShapeOperationTypes.triSubtract
        End With

        ' Tag layout: name 0 "IronPRO", name 1 "EndCut", number 1 = 0, number 2 = iType, name 3 =
        ' the task ID field.
        With objSlotCut.Components(EyeShapeComponentTypes.triVariable).Add
            .Variable(EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
            .Variable(EyeVariableComponentVariables.triName, 1).Value = "EndCut"
            .Variable(EyeVariableComponentVariables.triNumber, 1).Value = 0
            .Variable(EyeVariableComponentVariables.triNumber, 2).Value = iType
            .Variable(EyeVariableComponentVariables.triName, 3).Value = m_strTaksID
        End With

        objSlotCut.name = "EndCut"

    End Sub

    ''' <summary>
    ''' Lets IPROSteels build a start cut when iEndType is 0 and an end cut for any other value.
    ''' </summary>
    Private Sub AddFinalCutToWindSteel(ByVal objSteel As Object, ByVal iEndType As Integer)

        Dim dblTollerance As Double = 0
        Dim ObjSteels As IPROSteels

        If iEndType = 0 Then
            ' Val of the registry string; a missing key falls back to "0", and non-numeric text
            ' also gives 0.
            dblTollerance = Val(GetSetting("IronPROXT-Steels", "Dialog", "StartToll", CStr(0)))
        Else
            dblTollerance = Val(GetSetting("IronPROXT-Steels", "Dialog", "EndToll", CStr(0)))
        End If

        ObjSteels = New IPROSteels(objSteel)
        ObjSteels.CutTollerance = dblTollerance
        'create cuts
        If iEndType = 0 Then
            ObjSteels.CreateStartCut = True
        Else
            ObjSteels.CreateEndCut = True
        End If
        ObjSteels.CreateEndCuts()

    End Sub

    ''' <summary>
    ''' Converts the cutter's global pose into values relative to the part: rotation and offset from
    ''' the part's global matrix are undone, then the part's anchor transform is applied.
    ''' </summary>
    Private Sub setDrillPosition(ByVal objPartToDrill As Object, ByVal objDrillingShape As Object, ByRef objPos As ICAOCommon.ICPosition)

        Dim icMtrxToDrill As ICAOCommon.ICMatrix4d
        Dim icMtrxDrillingShape As ICAOCommon.ICMatrix4d
        Dim RotVect As ICAOCommon.ICVector4d = Nothing
        Dim RotAngle As Double
        Dim DrillX As Double
        Dim DrillY As Double
        Dim DrillZ As Double
        Dim VectX As Double
        Dim VectY As Double
        Dim VectZ As Double
        Dim PosX As Double
        Dim PosY As Double
        Dim PosZ As Double
        Dim DrillRotAngle As Double
        Dim AnchMtrx As ICAOCommon.ICMatrix4d
        Dim RotVectA As ICAOCommon.ICVector4d = Nothing
        Dim RotAngleA As Double
        Dim PosXA As Double
        Dim PosYA As Double
        Dim PosZA As Double
        Dim objV As ICAOCommon.ICVector4d

        ' The part's global matrix is split into an axis-angle rotation and a translation; both
        ' are reversed below.
        icMtrxToDrill = Utils.GetGlobalMtrxOfShapePos(objPartToDrill)
        Call icMtrxToDrill.GetVectorAxisAndAngle(RotVect, RotAngle)
        Call icMtrxToDrill.GetTranslation(VectX, VectY, VectZ)

        AnchMtrx = Utils.GetAnchorMtrx(objPartToDrill)
        Call AnchMtrx.GetVectorAxisAndAngle(RotVectA, RotAngleA)
        Call AnchMtrx.GetTranslation(PosXA, PosYA, PosZA)

        icMtrxDrillingShape = Utils.GetGlobalMtrxOfShapePos(objDrillingShape)
        ' The cutter translation is read before its rotation is overwritten on the next line.
        Call icMtrxDrillingShape.GetTranslation(DrillX, DrillY, DrillZ)
        ' Replaces the cutter matrix rotation with the part's rotation reversed: same axis,
        ' negated angle.
        Call icMtrxDrillingShape.SetRotationAboutArbitraryAxis(RotVect, -RotAngle, True)

        ' Multiplying by the anchor matrix expresses that rotation in the part's anchor frame; the
        ' resulting axis and angle become the position rotation.
        Call icMtrxDrillingShape.MultiplySelfByMatrix(Utils.GetAnchorMtrx(objPartToDrill))

        Call icMtrxDrillingShape.GetAxisAndAngle(PosX, PosY, PosZ, DrillRotAngle)
        objPos.RotX = PosX
        objPos.RotY = PosY
        objPos.RotZ = PosZ
        objPos.RotAngle = DrillRotAngle

        objV = New ICAOCommon.ICVector4d

        ' Translation example: part at (100,0,0) with no rotation, identity anchor, cutter at
        ' (150,0,0) gives offset (50,0,0), and the final position is (50,0,0).
        objV.SetPosition(DrillX - VectX, DrillY - VectY, DrillZ - VectZ)
        objV.RotateAboutArbitraryAxis(RotVect, -RotAngle)
        ' After the part rotation is undone, the offset is rotated by the anchor rotation; the
        ' anchor translation is then added below.
        objV.RotateAboutArbitraryAxis(RotVectA, RotAngleA)
        objV.GetPosition(DrillX, DrillY, DrillZ)

        objPos.PosX = DrillX + PosXA
        objPos.PosY = DrillY + PosYA
        objPos.PosZ = DrillZ + PosZA

    End Sub

    ''' <summary>
    ''' Computes the cutter's global transform through the native element API, then strips the
    ''' part's whole parent chain from it; the matrix is returned instead of filling an ICPosition.
    ''' </summary>
    Private Function setDrillPositionNew(ByVal objPartToDrill As Object, ByVal objDrillingShape As Object) As IZMathMatrix

        Dim nativeChildElement As IZElement = Utils.XformShapeToIZElement(objPartToDrill)
        Dim nativeElement As IZElement = Utils.XformShapeToIZElement(objDrillingShape)
        Dim nativeElementParent As IZElement = nativeElement.GetParent
        Dim nativeParent As IZSceneElement = CType(nativeElementParent, IZSceneElement)
        Dim ParentToGlobalXForm As IZMathMatrix = nativeParent.GetTransformToGlobal
        Dim position As IZSceneElement = CType(nativeElement, IZSceneElement)
        Dim LocalXForm As IZMathMatrix = position.GetPositionTransform
        ' The cutter's local position transform times its parent's transform to global gives the
        ' cutter's global transform.
        LocalXForm.MultiplyBy(ParentToGlobalXForm)
        Dim rDX, rDY, rDZ As Double
        LocalXForm.GetTranslation(rDX, rDY, rDZ)

        ' Collects the part element followed by each ancestor up to the root; a GetParent call
        ' that throws is treated as reaching the top.
        Dim ancestors As IZElement()
        ReDim ancestors(0)
        Dim ancestorElement As IZElement
        ancestorElement = nativeChildElement
        ancestors(0) = ancestorElement
        Do
            Try
                ancestorElement = ancestorElement.GetParent
            Catch ex As Exception
                ancestorElement = Nothing
            End Try
            If ancestorElement IsNot Nothing Then
                Array.Resize(ancestors, ancestors.Length + 1)
                ancestors(ancestors.Length - 1) = ancestorElement
            End If
        Loop While (ancestorElement IsNot Nothing)

        ' Walks from the outermost ancestor down to the part itself, multiplying by the inverse of
        ' each transform to parent, so the global matrix ends up expressed in the part's local
        ' frame.
        For n As Integer = ancestors.Length - 1 To 0 Step -1
            Dim zSE As IZSceneElement = CType(ancestors(n), IZSceneElement)
            Dim transformToParent As ZMathMatrix = zSE.GetTransformToParent
            transformToParent.Invert()
            LocalXForm.MultiplyBy(transformToParent)
        Next

        Return LocalXForm

    End Function

End Class
