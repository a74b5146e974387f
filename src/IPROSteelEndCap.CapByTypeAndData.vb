' Builds the steel end cap in the CAD model and saves or restores its settings on the cap shape.
' UpdateSteelCap chooses a cap-building routine from the steel type held in m_iSteelType. It feeds
' that routine numbers parsed from a profile data row and, for hollow sections, corner radii that
' GetIntExtRadius looks up in the profile data file. GetSteelData copies the profile's settings
' from the steel shape's variable component. SetData and GetData write and read the cap's own
' settings through a fixed slot layout, so those two must change together. GetIntExtRadius reads
' m_iIDNorma, m_strUserNormative, m_strDataFile and m_dblS, so it gives meaningful radii only
' after GetSteelData or GetData has filled them, while GetCustomData and GetBOMInformation copy
' BOM fields and custom properties from the cap's element.
Imports System.IO
Imports ICADApi
Imports IRONCADAPILib
Imports ICADComponentTypes
Imports ICADComponent
Imports ICADMacro
Imports ICADMacro.ICADVariableType
Imports ICAOCommon
Imports ICADCommon
Imports interop.ICApiIronCAD

Partial Public Class IPROSteelEndCap

#Region "Modifying Functions"
    ''' <summary>
    ''' strValues is a profile row read by position. Entries 1 and 3 to 7 go through Val, so a
    ''' non-numeric entry becomes 0 instead of raising an error, and entries 0 and 2 are never read
    ''' here. dS is passed unchanged to the tube and hollow-section builders, while the radius
    ''' lookup uses m_dblS. The cap is built into m_objSteelCapShape, which must already exist.
    ''' </summary>
    Private Sub UpdateSteelCap(ByVal strValues() As String, ByVal dS As Double, ByVal iUnit As UnitUtils.ICUnit)

        ' Branches never fall through to the next one, so a steel type with no matching Case, or
        ' with an empty branch, leaves m_objSteelCapShape as it was.
        Select Case m_iSteelType

            Case ICAOCommon.lngSTEELType.iIPNH
                ' The H profile is the only built branch that never calls RemoveHoles, so its
                ' holes stay in place whatever m_iPlacement holds.
                CreateCapHE(m_objSteelCapShape, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)))

            Case ICAOCommon.lngSTEELType.iIPNIpe
                CreateCapIPN(m_objSteelCapShape, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)))
                ' A placement value of 1 removes holes from the cap that has just been built, and
                ' every later branch that builds a cap repeats this step.
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNC
                CreateCapUPN(m_objSteelCapShape, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)))
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNL
                CreateCapL(m_objSteelCapShape, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)))
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNT
                CreateCapT(m_objSteelCapShape, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)))
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNTArrotondato
                ' strValues(4) is passed twice, in the third and the last argument positions, so
                ' both of those parameters receive the same number.
                CreateCapTArr(m_objSteelCapShape, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)), Val(strValues(4)))
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNPiattino
                ' Only the first row value and dS reach this builder, and the rest of the row is
                ' ignored for this type.
                CreateCapTubo(m_objSteelCapShape, Val(strValues(1)), dS)
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNQuadra
                ' Hollow sections take their corner radii from the data file, not from strValues,
                ' so these locals are filled by GetIntExtRadius before the build.
                Dim dREstCavo As Double
                Dim dRIntCavo As Double
                'recupero tappo 
                GetIntExtRadius(dREstCavo, dRIntCavo, iUnit)
                ' CreateCapRettCavo takes the inner radius before the outer one. That is the
                ' reverse of GetIntExtRadius's ByRef order and of CreateCapRettCavo_1's order, so
                ' swapping them here would silently swap the corners.
                CreateCapRettCavo(m_objSteelCapShape, Val(strValues(1)), Val(strValues(4)), dRIntCavo, dREstCavo, dS)
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNRound
                Dim dREstCavo As Double
                Dim dRIntCavo As Double
                'recupero tappo 
                GetIntExtRadius(dREstCavo, dRIntCavo, iUnit)

                ' strValues(1) fills both the second and third arguments, so a row value of 60
                ' reaches the builder as 60 and 60.
                CreateCapRettCavo(m_objSteelCapShape, Val(strValues(1)), Val(strValues(1)), dRIntCavo, dREstCavo, dS)
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNGrating

            Case ICAOCommon.lngSTEELType.iIPNLatchGridBox

            Case ICAOCommon.lngSTEELType.iIPNFiberGlass

            Case ICAOCommon.lngSTEELType.iIPNPipeGrating

            Case ICAOCommon.lngSTEELType.iIPNU
                Dim dREstCavo As Double
                Dim dRIntCavo As Double
                'recupero tappo 
                GetIntExtRadius(dREstCavo, dRIntCavo, iUnit)
                ' This call is identical to the one in the iIPNUInv branch, and only the iIPNUInvV
                ' branch passes True as the last argument.
                CreateCapRettCavo_1(m_objSteelCapShape, Val(strValues(1)), Val(strValues(4)), dS, dREstCavo, dRIntCavo, False)
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNLInv
                Dim dREstCavo As Double
                Dim dRIntCavo As Double
                'recupero tappo 
                GetIntExtRadius(dREstCavo, dRIntCavo, iUnit)
                ' Compared with the iIPNL branch, the row entries trade places: strValues(4) comes
                ' first and strValues(1) second. dS and the looked-up radii take the places of the
                ' remaining row values.
                CreateCapL(m_objSteelCapShape, Val(strValues(4)), Val(strValues(1)), dS, dREstCavo, dRIntCavo)
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNI
            Case ICAOCommon.lngSTEELType.iIPNUInvV
                Dim dREstCavo As Double
                Dim dRIntCavo As Double
                'recupero tappo 
                GetIntExtRadius(dREstCavo, dRIntCavo, iUnit)
                CreateCapRettCavo_1(m_objSteelCapShape, Val(strValues(1)), Val(strValues(4)), dS, dREstCavo, dRIntCavo, True)
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNUInv
                Dim dREstCavo As Double
                Dim dRIntCavo As Double
                'recupero tappo 
                GetIntExtRadius(dREstCavo, dRIntCavo, iUnit)
                CreateCapRettCavo_1(m_objSteelCapShape, Val(strValues(1)), Val(strValues(4)), dS, dREstCavo, dRIntCavo, False)
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If

            Case ICAOCommon.lngSTEELType.iIPNCArrotond
                ' The arguments are taken from the same row positions as in the iIPNC branch; only
                ' the builder differs.
                CreateCapUPE(m_objSteelCapShape, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)))
                If (m_iPlacement = 1) Then
                    RemoveHoles(m_objSteelCapShape)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' The outputs are written outer radius first, then inner, so callers must pass their variables
    ''' in that order. The radii are looked up by m_dblS rather than by any argument, and are
    ''' converted to the scene unit of m_objPage through iUnit.
    ''' </summary>
    Private Sub GetIntExtRadius(ByRef dRExt As Double, ByRef dRInt As Double, ByVal iUnit As UnitUtils.ICUnit)

        Dim strPath As String = ""
        Dim strCTRACKPath As String = ""
        strPath = Utils.GetLibraryDataFolder(m_iIDNorma)

        ' An empty library folder makes the code try the user normative folder, which is used only
        ' if it exists on disk. If neither resolves, strPath stays empty and the path is built
        ' from the component folder and the data file name alone.
        If strPath = "" Then
            Dim sUserPath As String = Utils.GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
            If (Directory.Exists(sUserPath) = True) Then
                strPath = sUserPath
            End If
        Else
            ' A library folder may lack a trailing backslash. Adding one keeps the concatenation
            ' below from gluing two names together, so folder X and component folder Y give X\Y
            ' rather than XY.
            If (Not strPath.EndsWith("\")) Then strPath += "\"
        End If

        strCTRACKPath = Utils.GetLibraryCompFolder(0)

        Dim dRIntValue As Double
        Dim dRExtValue As Double
        ' The full path is data folder, then component folder, then profile data file. No
        ' separator is added between the component folder and m_strDataFile, so the component
        ' folder must carry its own.
        DataUtils.GetSteelRoundRadiusUsingS(strPath & strCTRACKPath & m_strDataFile, m_dblS, dRIntValue, dRExtValue)

        ' Both radii go through the same conversion against m_objPage, so the builders receive
        ' them in the scene's unit.
        dRInt = Utils.ConvertToSceneUnit(m_objPage, dRIntValue, iUnit)
        dRExt = Utils.ConvertToSceneUnit(m_objPage, dRExtValue, iUnit)

    End Sub

    ''' <summary>
    ''' Reads the profile settings from the variable component of objShape, the steel the cap is
    ''' attached to. It returns False, with every field left unchanged, when the shape has no
    ''' variable component or the marker test fails.
    ''' </summary>
    Private Function GetSteelData(ByVal objShape As Object) As Boolean

        Dim objComp As Object

        GetSteelData = False

        ' Only the first variable component is inspected, and a shape with several is judged by
        ' Item(1) alone.
        If objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count > 0 Then

            objComp = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)

            ' And binds tighter than Or, so the test accepts Steel, or else a name starting with
            ' Profil whose number slot 0 is 0. Neither operator short-circuits, so all three
            ' variable reads run every time, even when the name is Steel.
            If (objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "Steel") Or _
                 (objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") And _
                  objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 0).Value = 0) Then

                ' Only number slots 1, 2, 5 and 50 and name slots 13 to 19 come from the steel, so
                ' the cap-specific fields keep their current values.
                m_iSteelType = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value
                m_iIDNorma = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 5).Value
                m_dblS = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value
                m_strNorma = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 13).Value
                m_strCodice = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 14).Value
                m_strDataFile = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 15).Value
                m_strMatCode = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 16).Value
                m_strFileMaterial = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 17).Value
                m_strNormDescr = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 18).Value
                m_strUserNormative = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 19).Value
                m_iUnit = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 50).Value
                ' A stored unit of 0 counts as unset, so a profile whose slot 50 reads 0 ends up
                ' with UnitUtils.ICUnit.IN_MM.
                If m_iUnit = 0 Then
                    m_iUnit = UnitUtils.ICUnit.IN_MM
                End If
                GetSteelData = True
            Else
            End If

        Else
        End If

    End Function

    ''' <summary>
    ''' Stores the cap's data in its variable component; GetData reads the same slots back. Name
    ''' slots 13-19 follow the steel's layout read in GetSteelData, except that 16 and 17 hold the
    ''' cap's material: the steel's material code and file go to 20 and 21.
    ''' </summary>
    Private Sub SetData()
        Dim objComp As Object
        ' The first variable component is reused when one exists, so saving again overwrites the
        ' same slots instead of adding a second component, and GetData reads only Item(1).
        If m_objSteelCapShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count = 0 Then
            objComp = m_objSteelCapShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Add
        Else
            objComp = m_objSteelCapShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)
        End If
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        ' GetData checks for this name before reading anything back, so changing it here without
        ' changing GetData would make every saved cap unreadable.
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "SteelEndCap"
        ' Name slot 0 and number slot 0 are written, but GetData never reads them back.
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 0).Value = 0
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value = m_iSteelType
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value = m_dblS
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 3).Value = m_iPartNameMode
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 4).Value = m_iAutoPartNumber
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 5).Value = m_iIDNorma
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 6).Value = m_dblThickness
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 7).Value = m_iCapType
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 8).Value = m_iPlacement
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 9).Value = m_dblChamferRound
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 10).Value = m_iEndFound
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 11).Value = m_dblCapWidth
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 12).Value = m_dblCapHeight
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 13).Value = m_dblSteelWidth
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 14).Value = m_dblSteelHeight
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 15).Value = m_dblOffset
        ' Booleans are stored through CInt, which turns True into -1 and False into 0. GetData's
        ' CBool maps any non-zero value back to True, so -1 comes back as True.
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 16).Value = CInt(m_bTriangShape)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 17).Value = m_iShapePos
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 18).Value = CInt(m_bApplyHoles)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 19).Value = CInt(m_bHole1_On)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 20).Value = CInt(m_bHole2_On)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 21).Value = CInt(m_bHole3_On)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 22).Value = CInt(m_bHole4_On)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 23).Value = m_dblHoleDiam
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 24).Value = m_dblDistX
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 25).Value = m_dblDistY
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 26).Value = m_dblDistA
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 27).Value = m_dblDistB
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 28).Value = m_dblLenReinforcement
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 29).Value = m_dblAltReinforcement
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 13).Value = m_strNorma
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 14).Value = m_strCodice
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 15).Value = m_strDataFile
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 16).Value = m_strCapMaterial
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 17).Value = m_strCapFileMaterial
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 18).Value = m_strNormDescr
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 19).Value = m_strUserNormative
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 20).Value = m_strMatCode
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 21).Value = m_strFileMaterial
        ' Slots 47 and 48 each pair a number slot holding a flag with a name slot at the same
        ' index holding the matching prefix string.
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 47).Value = CInt(m_bUsePNPrefix)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 47).Value = m_strPNPrefix
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 48).Value = CInt(m_bAddUserNamePrefix)
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 48).Value = m_strUserNamePrefix
        objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 50).Value = m_iUnit
    End Sub

    ''' <summary>
    ''' Reads back what SetData stored; False when the shape holds no cap data.
    ''' </summary>
    Private Function GetData() As Boolean
        GetData = False
        ' Fields are overwritten only after the marker matches, and on False they keep whatever
        ' they held before.
        If m_objSteelCapShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count > 0 Then
            Dim objComp As Object = m_objSteelCapShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)
            If objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "SteelEndCap" Then
                m_iSteelType = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 1).Value
                m_dblS = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 2).Value
                m_iPartNameMode = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 3).Value
                m_iAutoPartNumber = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 4).Value
                m_iIDNorma = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 5).Value
                m_dblThickness = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 6).Value
                m_iCapType = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 7).Value
                m_iPlacement = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 8).Value
                m_dblChamferRound = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 9).Value
                m_iEndFound = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 10).Value
                m_dblCapWidth = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 11).Value
                m_dblCapHeight = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 12).Value
                m_dblSteelWidth = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 13).Value
                m_dblSteelHeight = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 14).Value
                m_dblOffset = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 15).Value
                m_bTriangShape = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 16).Value)
                m_iShapePos = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 17).Value
                m_bApplyHoles = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 18).Value)
                m_bHole1_On = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 19).Value)
                m_bHole2_On = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 20).Value)
                m_bHole3_On = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 21).Value)
                m_bHole4_On = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 22).Value)
                m_dblHoleDiam = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 23).Value
                m_dblDistX = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 24).Value
                m_dblDistY = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 25).Value
                m_dblDistA = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 26).Value
                m_dblDistB = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 27).Value
                m_dblLenReinforcement = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 28).Value
                m_dblAltReinforcement = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 29).Value
                m_strNorma = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 13).Value
                m_strCodice = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 14).Value
                m_strDataFile = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 15).Value
                m_strCapMaterial = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 16).Value
                m_strCapFileMaterial = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 17).Value
                m_strNormDescr = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 18).Value
                m_strUserNormative = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 19).Value
                m_strMatCode = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 20).Value
                m_strFileMaterial = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 21).Value
                m_bUsePNPrefix = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 47).Value)
                m_strPNPrefix = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 47).Value
                m_bAddUserNamePrefix = CBool(objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 48).Value)
                m_strUserNamePrefix = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 48).Value
                ' Unlike GetSteelData, this keeps a stored 0 as it is instead of replacing it with
                ' IN_MM.
                m_iUnit = objComp.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 50).Value
                GetData = True
            End If
        End If
    End Function
#End Region

#Region "Helper functions"
    ''' <summary>
    '''     Gets the custom data.
    ''' </summary>
    Public Function GetCustomData() As tCustomData()
        ' Any exception is swallowed by the empty Catch, and the function then returns Nothing, so
        ' callers must check for it.
        Try
            Dim pPropMgr As IZCustomPropMgr = m_cIZSteelCapElement.CustomProps(True)
            ' The array runs 0 To Count, one entry more than there are properties, and the loop
            ' never touches the last entry. For example, 3 properties give 4 entries, and index 3
            ' keeps its default.
            Dim pRet() As tCustomData = New tCustomData(0 To pPropMgr.Count) {}
            ' Filling from the last index down gives the same result as ascending order, because
            ' each entry J receives property J.
            For J As Integer = pPropMgr.Count - 1 To 0 Step -1
                Dim strTitle As String = ""
                Dim cV As Object = Nothing
                pPropMgr.GetAt(J, strTitle, cV)
                pRet(J).strTitle = strTitle
                ' CStr is applied directly here, whereas GetBOMInformation maps a Nothing value to
                ' an empty string explicitly.
                pRet(J).strValue = CStr(cV)
            Next
            Return pRet
        Catch ex As Exception

        End Try
    End Function
#End Region

#Region "BOM Properties Initializations"

    ''' <summary>
    '''     Gets the BOM information.
    ''' </summary>
    Private Function GetBOMInformation() As Boolean

        Try
            ' Any exception in this block ends in the empty Catch, and the function then returns
            ' False, its default. Fields assigned before the failure keep their new values.
            Dim pCompPart As IZPart = m_cIZSteelCapElement ' IZPart da compElement
            m_strDescription = pCompPart.BOMDescription
            m_strPartNumber = pCompPart.BOMPartNumber
            m_bAddToBOM = pCompPart.IncludedInBOM

            Dim pPropMgr As IZCustomPropMgr = m_cIZSteelCapElement.CustomProps(True)
            ' The buffer starts with 26 entries and grows only when there are more than 25
            ' properties, to Count + 6 entries; 30 properties give indices 0 to 35. With exactly
            ' 26 properties the 26-entry buffer would already fit, yet the check still grows it to
            ' 32.
            m_tDCustoms = New tCustomData(0 To 25) {}

            If pPropMgr.Count > 25 Then
                ReDim m_tDCustoms(0 To pPropMgr.Count + 5)
            End If

            ' Entries past Count - 1 keep their default values, so m_tDCustoms always ends with at
            ' least one unused slot.
            For J As Integer = 0 To pPropMgr.Count - 1
                Dim strTitle As String = ""
                Dim cV As Object = Nothing
                pPropMgr.GetAt(J, strTitle, cV)
                m_tDCustoms(J).strTitle = strTitle
                ' If GetAt leaves cV as Nothing, the value is stored as an empty string.
                m_tDCustoms(J).strValue = If(cV Is Nothing, "", cV.ToString)
            Next
            Return True
        Catch ex As Exception

        End Try
    End Function

#End Region

End Class
