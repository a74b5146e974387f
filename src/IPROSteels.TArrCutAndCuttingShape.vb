' Builds subtractive cutting solids for steel profile parts in an IronCAD scene. Create_TARR_Cut
' adds one extruded "EndCut" shape to the part's history at the start or end of the bar, draws its
' closed outline from the section dimensions, makes it subtract, and records the cut depth in
' m_dblDistStartCut or m_dblDistEndCut. CreateCuttingShape works separately: it locates the norm
' data folder, reads the record for m_strCodice, converts it to scene units and hands selected
' dimensions to GeomUtils by steel type. Both use m_objShapePart, and Create_TARR_Cut also reads
' m_dblCutToll and m_dblL, which must be set beforehand.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports IronCADCOMInterop

Imports ICAOCommon.UnitUtils

Partial Public Class IPROSteels


#Region "CreateCuttingShape"
    '----------------------------------------------------------------------------------------------------
    Private Function Create_TARR_Cut(ByVal iType As Integer, _
                                     ByVal dblA As Double, ByVal dblB As Double, ByVal dblE As Double, _
                                     ByVal dblR As Double, ByVal dblR1 As Double, ByVal dblR2 As Double, _
                                     ByVal dblF As Double, ByVal iUnit As ICUnit) As Object

        ' Returns the new cut shape; iType 0 places it at the bar start, any other value at the
        ' end, where the outline is mirrored to negative X. dblR1 only decides whether extra
        ' fillets are added, while dblR2 and dblR give the radii.
        Dim i As Integer

        Dim objHelp As Object
        Dim objShape As Object
        Dim objVaria As Object

        Dim objProfile As Object
        Dim objPath As Object
        Dim objPathItem As Object
        Dim objSweep As Object

        Dim vParams() As Object
        Dim bInput() As Boolean


        Dim dblCutToll As Double
        Dim dblDistToll As Double
        Dim dblDist As Double
        Dim dblX1 As Double
        Dim dblY1 As Double

        Dim dblX2 As Double
        Dim dblY2 As Double

        Dim dblX1_2 As Double
        Dim dblY1_2 As Double

        Dim dblX2_2 As Double
        Dim dblY2_2 As Double


        Dim objPosition As Object



        objHelp = m_objShapePart.Components(EyeShapeComponentTypes.triHistory).Item(1)

        objShape = objHelp.Shapes(EyeShapeTypes.triExtrudeShape).Add

        objVaria = objShape.Components(EyeShapeComponentTypes.triVariable).Add


        ' The variable component stores the clearance as passed, which may be zero, and the cut
        ' side on the shape itself.
        objVaria.Variable(EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objVaria.Variable(EyeVariableComponentVariables.triName, 1).Value = "EndCut"
        objVaria.Variable(EyeVariableComponentVariables.triNumber, 1).Value = m_dblCutToll
        objVaria.Variable(EyeVariableComponentVariables.triNumber, 2).Value = iType

        objShape.name = "EndCut"

        
        InitializeSizebox(objShape, dblA, dblB, dblA)

        SetShapeAnchorPosition(objShape, 0, 0, 0)

        If iType = 0 Then  'CUT START---------------------------------
            SetShapeRotation(objShape, 0, 1, 0, -90)
            SetShapePosition(objShape, dblB / 2, 0, 0)

            objPosition = objShape.Components(EyeShapeComponentTypes.triPosition).Item(1)
            ' The Z expression binds the cut to Shape1's Z position so it follows the bar start,
            ' and locking X, Y and Z keeps the placement from being edited by hand.
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Position\Z"
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triZ).Lock = True

        Else                'CUT END-------------------------------------
            SetShapeRotation(objShape, 0, 1, 0, -90)
            SetShapePosition(objShape, dblB / 2, 0, m_dblL)

            objPosition = objShape.Components(EyeShapeComponentTypes.triPosition).Item(1)
            ' For the end cut, Z follows Shape1's Z plus its size box height, the far end of the
            ' bar; m_dblL only supplies the initial Z set just above.
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triZ).Expression = "Parent\Shape1\Sizebox\Height + Parent\Shape1\Position\Z"
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triX).Lock = True
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triY).Lock = True
            objPosition.Variable(EyePositionAndAnchorComponentVariables.triZ).Lock = True
        End If

        objProfile = objShape.Components(EyeShapeComponentTypes.triProfile).Item(1)
        objPath = objProfile.Profile

        ' A zero clearance means the default of 0.002, converted with ConvertFromUnitToUnit from
        ' unit 1 to iUnit.
        If m_dblCutToll = 0 Then
            dblCutToll = ConvertFromUnitToUnit(m_objShapePart.page, 0.002, 1, iUnit)
        Else
            dblCutToll = m_dblCutToll
        End If

        ' The clearance is converted from iUnit to scene units so it can be added directly to the
        ' outline coordinates.
        dblDistToll = ConvertToSceneUnit(m_objShapePart.page, dblCutToll, iUnit)

        ' The cut depth is half the excess of B over A plus the clearance; for example B=120,
        ' A=100 and a clearance of 0.5 give 10.5.
        dblDist = (dblB - dblA) / 2 + dblDistToll

    
        ' A non-positive F falls back to E, so both point sets below use the same thickness.
        If dblF <= 0 Then dblF = dblE

        ' The offsets scale by 0.02 of B or A; with A=100, B=100, E=10 and F=0 (so F=10) this
        ' gives X1=9, Y1=0.9, X2=9, Y2=10.8 and Y2_2=9.5.
        dblX1 = dblE - dblB / 2 * 0.02
        dblY1 = (dblX1 + (dblB - dblE) * 0.02) / 2 - dblX1 / 2
        dblY1_2 = (dblE - dblA / 4 * 0.02)

        dblX2 = dblF - dblB / 2 * 0.02
        dblY2 = dblX2 + (dblB - dblE) * 0.02
        dblY2_2 = (dblF - dblA / 4 * 0.02)

      
        If iType = 0 Then
            m_dblDistStartCut = dblDist

            objPathItem = objPath.Components(EyeShapeComponentTypes.triPath).Add
            objPathItem = objPath.Components(EyeShapeComponentTypes.triPath).Add

            ' The closed outline starts at (0,B), steps out by the clearance, passes two inclined
            ' points, drops to the base and returns along X=0. With the example above and a
            ' clearance of 0.5 the points are (0,100), (0.5,100), (1.4,11.3), (46,10), (46,0),
            ' (0,0), (0,100).
            objPathItem.SetStartPoint(0, dblB)
            objPathItem.AddLineTo(dblDistToll, dblB)
            objPathItem.AddLineTo(dblY1 + dblDistToll, dblY2 + dblDistToll)
            objPathItem.AddLineTo(dblA / 2 - dblX1 / 2 + dblDistToll, dblY2_2 + dblDistToll)
            objPathItem.AddLineTo(dblA / 2 - dblX1 / 2 + dblDistToll, 0)
            objPathItem.AddLineTo(0, 0)
            objPathItem.AddLineTo(0, dblB)

            ' With both R1 and R2 positive, corners 1 and 3 are rounded with R2 and corner 5 with
            ' R; otherwise only corner 3 is rounded with R.
            If dblR1 > 0 And dblR2 > 0 Then
                objPathItem.AddFilletAt(1, dblR2)
                objPathItem.AddFilletAt(3, dblR2)
                objPathItem.AddFilletAt(5, dblR)
            Else
                objPathItem.AddFilletAt(3, dblR)
            End If

        Else
            m_dblDistEndCut = dblDist

            objPathItem = objPath.Components(EyeShapeComponentTypes.triPath).Add
            objPathItem = objPath.Components(EyeShapeComponentTypes.triPath).Add

            objPathItem.SetStartPoint(0, dblB)
            ' Same outline as the start cut with every X negated, so the cut extends the opposite
            ' way from the bar end.
            objPathItem.AddLineTo(-dblDistToll, dblB)
            objPathItem.AddLineTo(-(dblY1 + dblDistToll), dblY2 + dblDistToll)
            objPathItem.AddLineTo(-(dblA / 2 - dblX1 / 2 + dblDistToll), dblY2_2 + dblDistToll)
            objPathItem.AddLineTo(-(dblA / 2 - dblX1 / 2 + dblDistToll), 0)
            objPathItem.AddLineTo(0, 0)
            objPathItem.AddLineTo(0, dblB)

            If dblR1 > 0 And dblR2 > 0 Then
                objPathItem.AddFilletAt(1, dblR2)
                objPathItem.AddFilletAt(3, dblR2)
                objPathItem.AddFilletAt(5, dblR)
            Else
                objPathItem.AddFilletAt(3, dblR)
            End If
        End If

        objSweep = objShape.Components(EyeShapeComponentTypes.triSweep).Item(1)

        ' Hiding the edit handles and setting the operation to subtract make the extrude remove
        ' material from the part instead of adding a solid.
        objSweep.Variable(EyeSolidComponentVariables.triActivatedEditHandles).value = EyeActivatedEditHandles.triNoEditHandles

        objSweep.Variable(EyeSolidComponentVariables.triOperationType) = EyeShapeOperationTypes.triSubtract

        ' Update is called first so the new outline is applied to the shape before its size box is
        ' reset.
        objShape.Update()
        objShape.ResetSizeBox()


        Create_TARR_Cut = objShape

    End Function

    '----------------------------------------------------------------------------------------------------
    Public Sub CreateCuttingShape(ByVal objIShape As Object)
        ' objIShape is passed unchanged to the GeomUtils helper for the profile type; nothing is
        ' created when the data record is not found or the type's case is empty.
        Dim vVett() As String = Nothing
        Dim vVettConv() As String = Nothing
        Dim strSrcFolder As String = ""
        Dim strCompFolder As String = ""
        Dim strDestFolder As String = ""
        Dim iUnit As ICUnit

        '-----------------------------------------------------------------------------------------
        'Path dati norme
        strSrcFolder = GetLibraryDataFolder(m_iIDNorma)

        ' An empty library folder sends the lookup to the user norm folder under GetNormeFolder;
        ' if that folder does not exist either, strSrcFolder stays empty and the data path is
        ' built from the component folder and file name alone.
        If strSrcFolder = "" Then
            '-----------------------------User Norm-------------------------------------
            Dim strUserFolder As String = GetNormeFolder() + "Norme\User\" + m_strUserNormative + "\"

            If System.IO.Directory.Exists(strUserFolder) Then strSrcFolder = strUserFolder
            '-------------------------------------------------------------------------------------
        Else
            ' A trailing backslash is added so plain concatenation with strCompFolder and
            ' m_strDataFile forms a valid path.
            If Not strSrcFolder.EndsWith("\") Then
                strSrcFolder = strSrcFolder + "\"
            End If
        End If

        strCompFolder = GetLibraryCompFolder(0)
        '-----------------------------------------------------------------------------------------


        '-----------------------------------------------------------------------------------------
        If GetComponentData(strSrcFolder + strCompFolder + m_strDataFile, m_strCodice, iUnit, vVett) Then

            ' GetComponentData fills iUnit and the string values of m_strCodice's record; they are
            ' converted to scene units first so the GeomUtils helpers receive scene dimensions.
            ConverArrayToSceneUnit(m_objShapePart.page, vVett, vVettConv, iUnit)

            ' Only L, tube, rectangular hollow and square hollow produce a cut. Val(CStr(...))
            ' parses a leading number and yields 0 for text that is not numeric.
            Select Case m_iSteelType
                Case SteelTypes.PROF_TYPE_HE

                Case SteelTypes.PROF_TYPE_IPN

                Case SteelTypes.PROF_TYPE_UPN

                Case SteelTypes.PROF_TYPE_L
                    ' The L profile uses record values 1 and 3.
                    GeomUtils.CreateCuttingL(objIShape, Val(CStr(vVettConv(1))), Val(CStr(vVettConv(3))))

                Case SteelTypes.PROF_TYPE_T

                Case SteelTypes.PROF_TYPE_TARR

                Case SteelTypes.PROF_TYPE_TUBO
                    GeomUtils.CreateCuttingTubo(objIShape, Val(CStr(vVettConv(1))))

                Case SteelTypes.PROF_TYPE_CAVRETT
                    GeomUtils.CreateCuttingRettCavo(objIShape, Val(CStr(vVettConv(1))), Val(CStr(vVettConv(4))))

                Case SteelTypes.PROF_TYPE_CAVQUADRO
                    ' The square hollow passes value 1 for both sides because its sides are equal.
                    GeomUtils.CreateCuttingRettCavo(objIShape, Val(CStr(vVettConv(1))), Val(CStr(vVettConv(1))))

                Case SteelTypes.PROF_TYPE_PIATTO

                Case SteelTypes.PROF_TYPE_TONDO

                Case SteelTypes.PROF_TYPE_QUADRO

                Case SteelTypes.PROF_TYPE_OMEGA

                Case SteelTypes.PROF_TYPE_C

                Case SteelTypes.PROF_TYPE_LF

                Case SteelTypes.PROF_TYPE_Z

                Case SteelTypes.PROF_TYPE_U

                Case SteelTypes.PROF_TYPE_TUBOPEN

                Case SteelTypes.PROF_TYPE_UPE

            End Select

        End If
    End Sub

#End Region
End Class
