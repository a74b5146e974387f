' Rebuilds a steel profile part for a chosen measure and writes its BOM data, name, material,
' density, surface finish and custom properties into the IronCAD part. ChangeMeasure reads the
' measure's row from the norm data file, keeps the row's last field and its '#' lines, deletes
' every shape in the part history, rebuilds the geometry through CreateComponent, and then hands
' off to setBOMInformations. setBOMInformations fills placeholder templates (<C>, <L>, <M>, <N>,
' <ND>, <S>, <A1>, <A2>, <O1>, <O2>, <X>, <Mc>, <Md>) from member fields and pushes the results
' onto m_cIZElement through AddCustomData. Those fields are shared state, so m_strCodice,
' m_strPNData and the stored custom lines must be set before setBOMInformations runs.
' GetCustomData and ReloadIniInformations read the same element and INI data on their own.
Imports System.Windows.Forms
Imports System.Math
Imports IRONCAD_OBJECTS = interop.ICApiIronCAD

Partial Public Class IPROSteels

#Region "Private members"

    'taper cut

    ' normameters for database

    ' add part to BOM
    ' add Number Prefix

    'PartName
    ' add prefix

    'Custom data

    'part density

    ' bbox perimeter
#End Region

    ''' <summary>
    ''' Returns False when GetData rejects the shape, when no data folder can be found, or when the
    ''' measure has no row in the data file. Otherwise it returns whatever setBOMInformations
    ''' returns, after the part has been rebuilt.
    ''' </summary>
    Public Function ChangeMeasure(ByRef objShape As Object, ByVal strNewMeasure As String) As Boolean

        If GetData(objShape) = True Then
            Dim dNewL As Double
            Dim punitsL As ICAOCommon.UnitUtils.ICUnit
            Dim strDims() As String = Nothing
            Dim strDimsReturned() As String = Nothing

            ' Later steps and setBOMInformations work on m_objShapePart, so the passed shape
            ' becomes the current part here.
            m_objShapePart = objShape

            Dim IniPath As String = ""
            Dim iniFile As String = ""
            ' Falls back to the user norm folder Norme\User\<m_strUserNormative>\ when the library
            ' has no data folder for m_iIDNorma, and stops with a message box if that folder does
            ' not exist either.
            IniPath = Utils.GetLibraryDataFolder(m_iIDNorma)
            iniFile = Utils.GetLibraryCompFolder(0)

            If IniPath = "" Then
                Dim strPath As String = Utils.GetNormeFolder & "Norme\User\" & m_strUserNormative & "\"
                If System.IO.Directory.Exists(strPath) = True Then
                    IniPath = strPath
                Else
                    MessageBox.Show("Folder " & IniPath & "not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Return False
                End If
            End If

            ' The lookup key is strNewMeasure, and the file path is built as folder & component
            ' subfolder & m_strDataFile. On success strDims holds the row's fields and punitsL
            ' holds their unit.
            If DataUtils.GetComponentData(IniPath & iniFile & m_strDataFile, strNewMeasure, punitsL, strDims) = True Then
                ' The last field of the row is kept as m_strPNData, which every template later
                ' substitutes for <X>.
                m_strPNData = strDims(strDims.Length - 1).Trim
                ' read custom data for component
                Dim iComp As Integer = 0
                ' ReDim to upper bound -1 leaves an empty array, so custom lines from an earlier
                ' measure are dropped before the new row is scanned.
                ReDim Preserve m_strCustomDataComp(-1)
                Dim iDim As Integer
                For iDim = 0 To strDims.Length - 1
                    ' Each field starting with '#' becomes one custom line with every '#' removed.
                    ' For example, the fields "40", "#Coating=Zinc", "S1" give m_strCustomDataComp
                    ' = {"Coating=Zinc"}.
                    If strDims(iDim).Trim.StartsWith("#") = True Then
                        ReDim Preserve m_strCustomDataComp(iComp)
                        m_strCustomDataComp(iComp) = strDims(iDim).Trim.Replace("#", "")
                        iComp += 1
                    End If
                Next
                ' Stores the custom lines on the part itself, because setBOMInformations reads
                ' them back from the part with GetCustomDataFileData instead of using this array.
                Utils.SetCustomDataFileData(m_objShapePart, m_strCustomDataComp)
                ' convert read values ----------------------------------------
                Utils.ConverArrayToSceneUnit(objShape.page, strDims, strDimsReturned, punitsL)

                ' convert read values ----------------------------------------
                dNewL = Utils.ConvertToSceneUnit(objShape.page, m_dblS, punitsL)

                ' query shape history to find sweep object inside
                Dim sceneUtils As Object
                Dim objWork As Object, seltek As Object
                Dim objCol As Object, iNum As Integer
                sceneUtils = New ICAOCommon.SceneUtils
                ' The history's shapes are deleted so that CreateComponent can build fresh
                ' geometry inside the same part.
                objWork = sceneUtils.GetShapeHistory(objShape)

                seltek = objWork.Shapes

                iNum = seltek.Count

                ' Walks from Count down to 1 because the collection is 1-based, and deleting from
                ' the end keeps the indices of the items still to visit valid.
                For zz As Integer = iNum To 1 Step -1
                    objCol = seltek.Item(zz)
                    If (objCol Is Nothing = False) Then
                        sceneUtils.DeleteShape(objCol)

                    End If
                Next
                sceneUtils = Nothing

                ' set value
                m_strCodice = strNewMeasure

                ' create component
                CreateComponent(strDimsReturned, dNewL, punitsL)

                ' set BOM infos
                Return setBOMInformations(m_objShapePart)

            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Resolves the data folder the same way as ChangeMeasure and guarantees a trailing backslash.
    ''' It then passes the library INI path together with m_strDataFile, m_strNorma and
    ''' m_strNormDescr to GetNormeInfoFromIni and returns that call's result.
    ''' </summary>
    Public Function ReloadIniInformations() As Boolean
        Dim IniPath As String = ""
        Dim iniFile As String = ""

        IniPath = Utils.GetLibraryDataFolder(m_iIDNorma)

        If IniPath = "" Then
            Dim strPath As String = Utils.GetNormeFolder & "Norme\User\" & m_strUserNormative & "\"
            If System.IO.Directory.Exists(strPath) = True Then
                IniPath = strPath
            Else
                MessageBox.Show("Folder " & IniPath & "not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return False
            End If
        Else
            If IniPath.EndsWith("\") = False Then IniPath &= "\"
        End If

        iniFile = Utils.GetLibraryINIFile(0)

        Return DataUtils.GetNormeInfoFromIni(IniPath & iniFile, m_strDataFile, m_strNorma, m_strNormDescr)

    End Function

    ''' <summary>
    ''' Reads every custom property of m_cIZElement into an array whose upper bound is Count, so the
    ''' array has one more slot than there are properties and the last slot stays empty. If anything
    ''' throws, the function returns Nothing because the result is never assigned.
    ''' </summary>
    Public Function GetCustomData() As tCustomData()
        Dim tCustoms() As tCustomData
        Try
            Dim cIZCustom As IRONCAD_OBJECTS.IZCustomPropMgr = m_cIZElement.CustomPropMgr_
            ReDim tCustoms(cIZCustom.Count)
            For iCustom As Integer = cIZCustom.Count - 1 To 0 Step -1
                Dim strTitle As String = ""
                Dim oValue As Object = Nothing
                cIZCustom.GetAt(iCustom, strTitle, oValue)
                tCustoms(iCustom).strTitle = strTitle
                ' Each value is cast to String with CType, so a property holding a non-string
                ' value goes through VB conversion rules.
                tCustoms(iCustom).strValue = CType(oValue, String)
            Next
            GetCustomData = tCustoms
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns False only when neither the library folder nor the user norm folder exists; every
    ''' later step either succeeds or has its exception swallowed, and the method then returns True.
    ''' </summary>
    Public Function setBOMInformations(ByVal objShape As Object) As Boolean
        Dim strIniPath As String = ""
        Dim strSubFolder As String = ""

        strIniPath = Utils.GetLibraryDataFolder(m_iIDNorma)
        If strIniPath = "" Then
            Dim strPath As String = Utils.GetNormeFolder & "Norme\User\" & m_strUserNormative & "\"
            If System.IO.Directory.Exists(strPath) = True Then
                strIniPath = strPath
            Else
                Return False
            End If
        Else
            If strIniPath.EndsWith("\") = False Then strIniPath &= "\"
        End If

        m_objShapePart = objShape

        ' Three decimals are used unless m_iNumOfDecimals is zero or positive. Rounded numbers
        ' then have ',' swapped for '.', so 1234.5678 becomes "1234.568" in any culture.
        Dim iNumOfDecimals As Integer = 3
        If m_iNumOfDecimals >= 0 Then iNumOfDecimals = m_iNumOfDecimals

        Dim strPartName As String = ""
        Dim strIniFile As String = Utils.GetLibraryINIFile(0)

        ' The piece length for <L>, the length property and the external surface is m_dblL.
        Dim dPieceLength As Double = m_dblL


        ' m_iAutoPartNumber selects the work: 0 builds both part number and description, 2 builds
        ' only the part number, 3 builds only the description, and 1 skips the block, leaving the
        ' previous m_strPartNumber and m_strDescription in place.
        If m_iAutoPartNumber <> 1 Then ' if AutoPartNumber =1 don't calculate the PartNumber and the description from dialog
            Dim strDescription As String = ""
            Dim strPartNumber As String = ""

            If DataUtils.GetPartNumberAndDescription(strIniPath, strIniFile, m_iSteelType, strPartNumber, strDescription) = True Then

                ' The INI templates may carry tabs and surrounding spaces, so both are removed
                ' before placeholders are matched.
                strPartNumber = strPartNumber.Trim.Replace(vbTab, "")

                'check whether material and finish values have to be added to PartNumber
                Dim strMaterialCode As String = "", strMaterialDesc As String = ""

                'check if custom part name is defined
                Dim bContainsCustomPartName As Boolean = False
                ' A '@' splits the template into part number (left) and custom part name (right).
                ' Either side may be empty. Text after a second '@' is ignored.
                If strPartNumber.Contains("@") Then
                    'parse string
                    Dim separator(0) As Char
                    ' Example: "<C>-<L>@Beam <C>" gives the part number template "<C>-<L>" and the
                    ' part name template "Beam <C>". Because the text contains '@', the split
                    ' always yields a second element.
                    separator(0) = "@"
                    Dim partNumberCustom As String() = strPartNumber.Split(separator, StringSplitOptions.None)
                    strPartNumber = partNumberCustom(0).Trim
                    bContainsCustomPartName = True

                    strPartName = partNumberCustom(1).Trim

                    strPartName = strPartName.Replace("<C>", m_strCodice)
                    ' The custom name gets the same substitutions as the part number, except <Mc>
                    ' and <Md>, which are not replaced here.
                    strPartName = strPartName.Replace("<L>", Math.Round(dPieceLength, iNumOfDecimals).ToString.Replace(",", "."))
                    strPartName = strPartName.Replace("<M>", m_strMatCode)
                    strPartName = strPartName.Replace("<N>", m_strNorma)
                    strPartName = strPartName.Replace("<ND>", m_strNormDescr)
                    ' <S> is written with the current culture's ToString and is neither rounded
                    ' nor given a '.' separator, unlike <L> and the angles.
                    strPartName = strPartName.Replace("<S>", m_dblS.ToString())
                    strPartName = strPartName.Replace("<A1>", Math.Round(m_dStartTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                    strPartName = strPartName.Replace("<A2>", m_iStartTaperOrientation.ToString())
                    strPartName = strPartName.Replace("<O1>", Math.Round(m_dEndTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                    strPartName = strPartName.Replace("<O2>", m_iEndTaperOrientation.ToString())
                    strPartName = strPartName.Replace("<X>", m_strPNData)
                End If

                ' <ND> is replaced after <N>, which causes no clash because "<N>" does not match
                ' inside "<ND>". The same holds for <M> versus <Mc> and <Md>.
                If m_iAutoPartNumber = 0 Or m_iAutoPartNumber = 2 Then

                    m_strPartNumber = strPartNumber

                    m_strPartNumber = m_strPartNumber.Replace("<C>", m_strCodice)
                    m_strPartNumber = m_strPartNumber.Replace("<L>", Math.Round(dPieceLength, iNumOfDecimals).ToString().Replace(",", "."))
                    m_strPartNumber = m_strPartNumber.Replace("<M>", m_strMatCode)
                    m_strPartNumber = m_strPartNumber.Replace("<N>", m_strNorma)
                    m_strPartNumber = m_strPartNumber.Replace("<ND>", m_strNormDescr)
                    m_strPartNumber = m_strPartNumber.Replace("<S>", m_dblS.ToString())
                    m_strPartNumber = m_strPartNumber.Replace("<A1>", Math.Round(m_dStartTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                    m_strPartNumber = m_strPartNumber.Replace("<A2>", m_iStartTaperOrientation.ToString())
                    m_strPartNumber = m_strPartNumber.Replace("<O1>", Math.Round(m_dEndTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                    m_strPartNumber = m_strPartNumber.Replace("<O2>", m_iEndTaperOrientation.ToString())
                    m_strPartNumber = m_strPartNumber.Replace("<X>", m_strPNData)


                    ' The material file is read only when the part number asks for <Mc> or <Md>.
                    ' The code and description it finds stay in the local variables so the
                    ' description block can reuse them.
                    If m_strPartNumber.Contains("<Mc>") Or m_strPartNumber.Contains("<Md>") Then
                        DataUtils.GetMaterialInfo(strIniPath & strSubFolder & m_strFileMaterial, m_strMatCode, strMaterialCode, strMaterialDesc)
                        m_strPartNumber = m_strPartNumber.Replace("<Mc>", strMaterialCode)
                        m_strPartNumber = m_strPartNumber.Replace("<Md>", strMaterialDesc)
                    End If

                    ' Without an '@' name, the part name is the expanded part number taken before
                    ' the prefix is added.
                    If bContainsCustomPartName = False Then strPartName = m_strPartNumber
                    ' The prefix goes only onto the stored part number, so the name taken on the
                    ' line above does not carry it.
                    If m_bUsePNPrefix = True Then
                        m_strPartNumber = m_strPNPrefix & m_strPartNumber
                    End If
                End If
                If m_iAutoPartNumber = 0 Or m_iAutoPartNumber = 3 Then
                    strDescription = strDescription.Trim.Replace(vbTab, "")

                    ' In mode 0 this replaces the name set above with the part number that now has
                    ' the prefix. In mode 3 the name is whatever m_strPartNumber already held.
                    If bContainsCustomPartName = False Then strPartName = m_strPartNumber
                    m_strDescription = strDescription

                    m_strDescription = m_strDescription.Replace("<C>", m_strCodice)
                    m_strDescription = m_strDescription.Replace("<L>", Math.Round(dPieceLength, iNumOfDecimals).ToString().Replace(",", "."))
                    m_strDescription = m_strDescription.Replace("<M>", m_strMatCode)
                    m_strDescription = m_strDescription.Replace("<N>", m_strNorma)
                    m_strDescription = m_strDescription.Replace("<ND>", m_strNormDescr)
                    m_strDescription = m_strDescription.Replace("<S>", m_dblS.ToString())
                    m_strDescription = m_strDescription.Replace("<A1>", Math.Round(m_dStartTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                    m_strDescription = m_strDescription.Replace("<A2>", m_iStartTaperOrientation.ToString())
                    m_strDescription = m_strDescription.Replace("<O1>", Math.Round(m_dEndTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                    m_strDescription = m_strDescription.Replace("<O2>", m_iEndTaperOrientation.ToString())
                    m_strDescription = m_strDescription.Replace("<X>", m_strPNData)

                    If m_strDescription.Contains("<Mc>") Or m_strDescription.Contains("<Md>") Then
                        ' The material file is read again only when the part number block did not
                        ' already fill both values.
                        If strMaterialCode = "" And strMaterialDesc = "" Then
                            DataUtils.GetMaterialInfo(strIniPath & strSubFolder & m_strFileMaterial, m_strMatCode, strMaterialCode, strMaterialDesc)
                        End If
                        m_strDescription = m_strDescription.Replace("<Mc>", strMaterialCode)
                        m_strDescription = m_strDescription.Replace("<Md>", strMaterialDesc)
                    End If
                End If
            End If
        Else

        End If

        'check if part name mode is description
        If m_iPartNameMode = 1 Then
            ' Part name mode 1 names the part after the description. Mode 2 leaves the shape name
            ' and its links untouched, and an empty name also skips renaming.
            strPartName = m_strDescription
        End If

        'if m_iPartNameMode not automatic add user prefix
        If strPartName <> "" Then
            If m_iPartNameMode <> 2 Then
                If m_bAddUserNamePrefix = True Then
                    ' The user prefix is added only when the name does not already start with it,
                    ' so repeated calls do not stack prefixes.
                    If strPartName.StartsWith(m_strUserNamePrefix) = False Then
                        strPartName = m_strUserNamePrefix & strPartName
                    End If
                End If

                m_objShapePart.name = strPartName
                ' Every item in the Links collection (1-based) gets the same name as the part.
                Dim objSection As Object = m_objShapePart.Links

                If Not objSection Is Nothing Then
                    For xx As Integer = 1 To objSection.Count
                        objSection.Item(xx).Name = strPartName
                    Next
                End If
            End If
        End If

        '------------------------------------------------------------------
        ' set BOMDescription,BOMPartNumber,PartNumber by IZElement
        If m_cIZElement Is Nothing Then
            ' The element is converted from the shape only when none is cached, and every later
            ' property write goes through it.
            m_cIZElement = Utils.XformShapeToIZElement(m_objShapePart)
        End If

        Dim cIZPart As IRONCAD_OBJECTS.IZPart = CType(m_cIZElement, IRONCAD_OBJECTS.IZPart)

        'Set ZProperty, density, mass and volume ----------------------------
        Dim cIZPrtProp As IRONCAD_OBJECTS.IZPartProperty
        Try
            cIZPrtProp = CType(m_cIZElement, IRONCAD_OBJECTS.IZPartProperty)

            'get current density
            Dim dDensity As Double = cIZPrtProp.MassDensity

            ' Val reads the leading number of ApiVersion, so the material name is set only when
            ' that number is 10 or higher.
            If Val(m_cIZElement.Application.ApiVersion) >= 10 Then
                cIZPrtProp.SetMaterialName(m_strMatCode, False)
            End If

            ' A positive m_dblDensity is multiplied by 1000 (7.85 becomes 7850). Otherwise the
            ' density read a moment earlier is written back unchanged.
            If (m_dblDensity > 0) Then
                cIZPrtProp.MassDensity = m_dblDensity * 1000
            Else
                cIZPrtProp.MassDensity = dDensity
            End If

            'set material surface finish
            Try
                Dim strPathMaterial As String = Utils.GetMaterialFolder()
                If strPathMaterial.EndsWith("\") = False Then strPathMaterial &= "\"

                Dim strFileName As String = strPathMaterial & m_strFileMaterial
                ' The finish string for m_strMatCode comes from the material file. A non-empty
                ' value goes to SetSurfaceFinish, and an empty one restores the default steel
                ' finish.
                Dim strFiniture As String = DataUtils.GetMaterialFiniture(strFileName, m_strMatCode)

                If strFiniture <> "" Then
                    SetSurfaceFinish(CType(m_cIZElement, IRONCAD_OBJECTS.IZPart), strFiniture)
                Else
                    ResetSteelFinish(m_objShapePart)
                End If

            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try

        ' These BOM fields are written on every call, so in mode 1 they receive the values left
        ' from earlier calls or from GetData.
        cIZPart.BOMDescription = m_strDescription
        cIZPart.BOMPartNumber = m_strPartNumber
        cIZPart.IncludedInBOM = m_bAddToBOM

        ' A missing user custom table is replaced by 51 empty entries, and the loop near the end
        ' skips those because their title and value are empty.
        If m_tDCustoms Is Nothing Then ReDim m_tDCustoms(50)

        ' read custom data stored in the part
        m_strCustomDataComp = Utils.GetCustomDataFileData(m_objShapePart)

        ' set reserved custom data for element
        Try
            ' Reserved properties are added with bReplace True, so they overwrite any existing
            ' property with the same title.
            AddCustomData(My.Resources.CUSTOM_MATERIAL, m_strMatCode, True)
            AddCustomData(My.Resources.CUSTOM_MATERIAL, m_strMatCode, True)
            AddCustomData(My.Resources.CUSTOM_MEASURE, m_strCodice, True)
            AddCustomData(My.Resources.CUSTOM_NORME, m_strNorma, True)

            ' Length and thickness are written only when positive, so an old value stays on the
            ' part when the new one is zero or negative.
            If dPieceLength > 0 Then
                AddCustomData(My.Resources.CUSTOM_LENGTH, Math.Round(dPieceLength, iNumOfDecimals).ToString().Replace(",", "."), True)
            End If
            If m_dblS > 0 Then
                AddCustomData(My.Resources.CUSTOM_THICKNESS, Math.Round(m_dblS, iNumOfDecimals).ToString().Replace(",", "."), True)
            End If
            ' External surface is perimeter times length in mm². ExternalSurface.dat can change
            ' the property title, the unit and the decimals.
            If Not m_dblPerimeter = 0 Then
                Dim ext_sup_Desc As String = My.Resources.CUSTOM_EXTERNALSURFACE
                Dim ext_sup_UM As String = "mmq"
                Dim iNumOfDecimals_ext_sup As Integer = iNumOfDecimals

                DataUtils.GetCustomSurfaceExt(strIniPath & "\Profilati\ExternalSurface.dat", ext_sup_Desc, ext_sup_UM, iNumOfDecimals_ext_sup)

                Dim ext_sup As Double = m_dblPerimeter * m_dblL
                ' Example: perimeter 400 and length 2000 give 800000 mmq, which becomes 8000 in
                ' cmq, 80 in dmq and 0.8 in mq. An unknown unit keeps the mm² value.
                Select Case ext_sup_UM.ToLower
                    Case "mmq"
                    Case "cmq"
                        ext_sup = ext_sup / 100
                    Case "dmq"
                        ext_sup = ext_sup / 10000
                    Case "mq"
                        ext_sup = ext_sup / 1000000
                    Case Else
                        ext_sup_UM = "mmq"
                End Select
                AddCustomData(ext_sup_Desc, Math.Round(ext_sup, iNumOfDecimals_ext_sup).ToString().Replace(",", "."), True)
            End If
        Catch ex As Exception

        End Try

        'set custom from scelta materiale
        Dim tCustomsDefined() As tCustomData
        ReDim tCustomsDefined(0)
        Try
            ' Custom properties defined for m_iSteelType in the library INI get the same
            ' placeholder expansion. Entries with an empty value are skipped, and bReplace False
            ' keeps any property with that title already on the part.
            If DataUtils.GetCustomDefined(strIniPath, strIniFile, m_iSteelType, tCustomsDefined, 0) = True Then
                For iCustom As Integer = 0 To tCustomsDefined.Length - 1
                    If tCustomsDefined(iCustom).strValue <> "" Then
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<C>", m_strCodice)
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<L>", Math.Round(dPieceLength, iNumOfDecimals).ToString().Replace(",", "."))
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<M>", m_strMatCode)
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<N>", m_strNorma)
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<ND>", m_strNormDescr)
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<X>", m_strPNData)
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<S>", m_dblS.ToString())
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<A1>", Math.Round(m_dStartTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<A2>", m_iStartTaperOrientation.ToString())
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<O1>", Math.Round(m_dEndTaperAngle, iNumOfDecimals).ToString().Replace(",", "."))
                        tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<O2>", m_iEndTaperOrientation.ToString())

                        Dim strMaterialCode As String = "", strMaterialDesc As String = ""
                        If tCustomsDefined(iCustom).strValue.Contains("<Mc>") Or tCustomsDefined(iCustom).strValue.Contains("<Md>") Then
                            ' The material file is read again for each entry that needs <Mc> or
                            ' <Md>.
                            DataUtils.GetMaterialInfo(strIniPath & strSubFolder & m_strFileMaterial, m_strMatCode, strMaterialCode, strMaterialDesc)
                            tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<Mc>", strMaterialCode)
                            tCustomsDefined(iCustom).strValue = tCustomsDefined(iCustom).strValue.Replace("<Md>", strMaterialDesc)
                        End If
                        AddCustomData(tCustomsDefined(iCustom).strTitle, tCustomsDefined(iCustom).strValue, False)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        'set custom from taper cut
        Dim strStartAngleCustomName As String = Utils.GetStartCutAngleName()
        Dim strEndAngleCustomName As String = Utils.GetEndCutAngleName()
        Dim strStartAngleOrientationCustomName As String = Utils.GetStartOrientationCutAngleName()
        Dim strEndAngleOrientationCustomName As String = Utils.GetEndOrientationCutAngleName()

        ' A zero taper angle forces its orientation to 0, so the orientation properties and the
        ' <A2>/<O2> values of later calls read "0" for an uncut end.
        If m_dStartTaperAngle = 0 Then
            m_iStartTaperOrientation = 0
        End If

        If m_dEndTaperAngle = 0 Then
            m_iEndTaperOrientation = 0
        End If

        AddCustomData(strStartAngleCustomName, Math.Round(m_dStartTaperAngle, iNumOfDecimals).ToString().Replace(",", "."), True)
        AddCustomData(strEndAngleCustomName, Math.Round(m_dEndTaperAngle, iNumOfDecimals).ToString().Replace(",", "."), True)

        ' Orientation index 0 to 3 maps to degrees in steps of 90 (2 gives "180"). Any other index
        ' writes no orientation property.
        Select Case m_iStartTaperOrientation
            Case 0
                AddCustomData(strStartAngleOrientationCustomName, "0", True)
            Case 1
                AddCustomData(strStartAngleOrientationCustomName, "90", True)
            Case 2
                AddCustomData(strStartAngleOrientationCustomName, "180", True)
            Case 3
                AddCustomData(strStartAngleOrientationCustomName, "270", True)
        End Select

        Select Case m_iEndTaperOrientation
            Case 0
                AddCustomData(strEndAngleOrientationCustomName, "0", True)
            Case 1
                AddCustomData(strEndAngleOrientationCustomName, "90", True)
            Case 2
                AddCustomData(strEndAngleOrientationCustomName, "180", True)
            Case 3
                AddCustomData(strEndAngleOrientationCustomName, "270", True)
        End Select

        '============================================================
        'set cut type
        '============================================================
        Dim strCutType As String = setCutType()

        ' The cut type text from setCutType is stored as a reserved property and replaces the
        ' earlier value.
        AddCustomData(My.Resources.CUSTOM_CUTTYPE, strCutType, True)

        Try
            ' read custom data from IDF file
            If Not m_strCustomDataComp Is Nothing Then
                If m_strCustomDataComp.Length > 0 Then
                    'reading part custom data for add to element
                    For iCustomData As Integer = 0 To m_strCustomDataComp.Length - 1
                        If m_strCustomDataComp(iCustomData) <> "" Then
                            ' Each stored line is split on '=', and only the first two parts are
                            ' used, so "A=B=C" adds title "A" with value "B". The line is skipped
                            ' when the title or the value is empty, and bReplace False leaves an
                            ' existing property as it is.
                            Dim strCust() As String = m_strCustomDataComp(iCustomData).Split("=")
                            If strCust.Length > 1 Then
                                If strCust(0) <> "" And strCust(1) <> "" Then
                                    AddCustomData(strCust(0).Trim, strCust(1).Trim, False)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' read custom data from IniFile
            If Not m_tDCustoms Is Nothing Then
                ' User custom data from m_tDCustoms is added with replace, except entries whose
                ' title matches a reserved name, so user values cannot override the reserved
                ' properties written above. Entries with an empty title or value are skipped.
                If m_tDCustoms.Length > 0 Then
                    For iCustomData As Integer = 0 To m_tDCustoms.Length - 1
                        ' add User Custom Data if it is not a Reserved Custom Data
                        If Not (m_tDCustoms(iCustomData).strTitle = My.Resources.CUSTOM_MATERIAL Or _
                           m_tDCustoms(iCustomData).strTitle = My.Resources.CUSTOM_MEASURE Or _
                           m_tDCustoms(iCustomData).strTitle = My.Resources.CUSTOM_THICKNESS Or _
                           m_tDCustoms(iCustomData).strTitle = My.Resources.CUSTOM_NORME Or _
                           m_tDCustoms(iCustomData).strTitle = My.Resources.CUSTOM_LENGTH Or _
                           m_tDCustoms(iCustomData).strTitle = My.Resources.CUSTOM_EXTERNALSURFACE Or _
                           m_tDCustoms(iCustomData).strTitle = strStartAngleCustomName Or _
                           m_tDCustoms(iCustomData).strTitle = strEndAngleCustomName Or _
                           m_tDCustoms(iCustomData).strTitle = My.Resources.CUSTOM_CUTTYPE Or _
                           m_tDCustoms(iCustomData).strTitle = strStartAngleOrientationCustomName Or _
                           m_tDCustoms(iCustomData).strTitle = strEndAngleOrientationCustomName) Then

                            If m_tDCustoms(iCustomData).strTitle <> "" And m_tDCustoms(iCustomData).strValue <> "" Then
                                AddCustomData(m_tDCustoms(iCustomData).strTitle, m_tDCustoms(iCustomData).strValue, True)
                            End If
                        End If

                    Next
                End If
            End If
        Catch ex As Exception

        End Try

        'set part status
        SetData(m_objShapePart)

        ' Runs after SetData has stored the part status, as the last step before returning True.
        SetAttributes()

        Return True
    End Function

    ''' <summary>
    ''' Searches the properties from the last index down and stops at the first title match, which
    ''' is the highest index with that title. A found title is removed and re-added only when
    ''' bReplace is True, a missing one is always added, and any exception, including a missing
    ''' element, is silently ignored.
    ''' </summary>
    Private Sub AddCustomData(ByVal strTitle As String, ByVal oValue As Object, ByVal bReplace As Boolean)
        Try
            Dim cIZCustom As IRONCAD_OBJECTS.IZCustomPropMgr = m_cIZElement.CustomPropMgr_
            Dim iIndexReplace As Integer = -1
            For iCustom As Integer = cIZCustom.Count - 1 To 0 Step -1
                Dim strTitleTmp As String = ""
                Dim oValueTmp As Object = Nothing
                cIZCustom.GetAt(iCustom, strTitleTmp, oValueTmp)
                If strTitleTmp = strTitle Then
                    iIndexReplace = iCustom
                    Exit For
                End If
            Next
            If iIndexReplace >= 0 Then
                If bReplace = True Then
                    cIZCustom.RemoveAt(iIndexReplace)
                    cIZCustom.AddCustomProp(strTitle, oValue)
                End If
            Else
                cIZCustom.AddCustomProp(strTitle, oValue)
            End If
        Catch ex As Exception

        End Try

    End Sub

#Region "Private"
    ''' <summary>
    ''' strTexture is tried first as a file name in the application's Images folder, then as a full
    ''' path, and otherwise as "R,G,B" text. Each successful branch regenerates the part.
    ''' </summary>
    Private Sub SetSurfaceFinish(ByVal cIZPart As IRONCAD_OBJECTS.IZPart, ByVal strTexture As String)
        Dim cIZSurfaceFinish As IRONCAD_OBJECTS.ZSurfaceFinish
        Dim strPath As String = Utils.GetAppFolder()

        If My.Computer.FileSystem.FileExists(strPath & "\Images\" & strTexture) Then
            cIZSurfaceFinish = cIZPart.SurfaceFinish
            cIZSurfaceFinish.CreateTexture(strPath & "\Images\" & strTexture)
            cIZPart.Regenerate()
        ElseIf My.Computer.FileSystem.FileExists(strTexture) Then
            cIZSurfaceFinish = cIZPart.SurfaceFinish
            cIZSurfaceFinish.CreateTexture(strTexture)
            cIZPart.Regenerate()
        Else
            'Array(0) rosso, Array(1) verde, Array(2) blu
            Dim str() As String
            str = Split(strTexture, ",")
            ' UBound above 1 means at least three parts, so "200,10,10" removes the texture and
            ' sets RGB(200,10,10), extra parts are ignored, and non-numeric parts become 0 through
            ' Val. Text with fewer than three parts changes nothing.
            If UBound(str) > 1 Then 'valore minimo array
                Dim iRED As Integer, iGREEN As Integer, iBLUE As Integer
                iRED = Val(str(0))
                iGREEN = Val(str(1))
                iBLUE = Val(str(2))
                cIZSurfaceFinish = cIZPart.SurfaceFinish
                cIZSurfaceFinish.RemoveTexture()
                cIZSurfaceFinish.Color = RGB(iRED, iGREEN, iBLUE)
                cIZPart.Regenerate()
            End If
        End If

    End Sub

#End Region

End Class
