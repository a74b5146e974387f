' Builds an IronCAD steel profile part and keeps its settings on the part. CreateComponent picks a
' section builder from m_iSteelType, feeds it numbers from a catalogue row, then calls
' UpdateParams, which reads the same row again from the data file and writes the section's
' parameters. GetData and SetData keep the settings in fixed numbered slots of the shape's first
' variable component; StoreNumOfDecimals writes one of those slots. GetIntExtRadius and
' UpdateParams find the data file through m_iIDNorma, m_strUserNormative, m_strDataFile, m_dblS
' and m_iUnit, fields that GetData fills from the part. SetAttributes, with setCutType, rebuilds
' the "IPROSteel" attribute set, and GetBOMInformation reads the BOM fields; both get m_cIZElement
' from m_objShapePart on first use.
Imports System.Runtime.InteropServices
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports System.IO
Imports IPROMain.IPROMain
Imports ICAOCommon.UnitUtils
Partial Public Class IPROSteels
    '----------------------------------------------------------------------------
    '	Member variables of the class.
    '----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    'Steel in IronCAD



    'Shape Perimeter
    '------------------------------------------------------------------------
    ' Name:         CreateComponent
    ' Purpose:      Draw the steel line components
    ' Input:        strValues(), dS, iUnit
    ' Output:       none
    ' Return:       none
    ' Date:         03/2018
    '------------------------------------------------------------------------
    Private Sub CreateComponent(
        ByVal strValues() As String,
        ByVal dS As Double,
        ByVal iUnit As ICUnit)
        ' Only the TUBO, CAVRETT and CAVQUADRO branches set the perimeter, so every other type,
        ' and a type that matches no Case, leaves it at 0.
        m_dblPerimeter = 0
        Dim dblL As Double = m_dblL

        ' GetIntExtRadius puts the external radius in its first argument and the internal one in
        ' its second. So dRIntCav ends up with the external radius and dRIntExt with the internal
        ' one, and CreateRettCavo gets them internal first.
        Dim dRIntCav As Double, dRIntExt As Double, dREsterno As Double, dRInterno As Double
        Dim dROck1 As Double, dRIck1 As Double, dROck2 As Double, dROck3 As Double, dRIck3 As Double
        Dim dROekmk As Double, dRIekmk As Double, dROekaz As Double, dRIekaz As Double, dROekm As Double, dRIekm As Double
        Dim dRUstOz As Double, dRUstIz As Double, dRUstOm As Double, dRUstIm As Double, dRUstOs As Double, dRUstIs As Double
        Dim dROtubr As Double, dRItubr As Double
        ' Only positions 1 and 3 to 7 of strValues reach the builders. Val returns 0 for text that
        ' does not start with a number, and it reads only a period as the decimal separator. A row
        ' shorter than the highest index a branch uses throws an index exception.
        Select Case m_iSteelType
            Case SteelTypes.PROF_TYPE_HE
                CreateHE(m_objShapePart, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), dblL)
            Case SteelTypes.PROF_TYPE_IPN
                CreateIPN(m_objShapePart, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)), dblL)
            Case SteelTypes.PROF_TYPE_UPN
                CreateUPN(m_objShapePart, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)), dblL)
            Case SteelTypes.PROF_TYPE_L
                CreateL(m_objShapePart, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), dblL)
            Case SteelTypes.PROF_TYPE_T
                CreateT(m_objShapePart, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), dblL)
            Case SteelTypes.PROF_TYPE_TARR
                ' Position 4 goes in twice, third and seventh, the same way UpdateParams passes it
                ' to CreateParamTArr.
                CreateTArr(m_objShapePart, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)), Val(strValues(4)), dblL)
            Case SteelTypes.PROF_TYPE_TUBO
                ' The round tube gets position 1 and the thickness dS, with no corner radii; the
                ' perimeter below uses position 1 as the diameter.
                CreateTubo(m_objShapePart, Val(strValues(1)), dS, dblL)
                ' The catalogue value is the diameter: 30 gives 30 × π ≈ 94.2.
                m_dblPerimeter = Val(strValues(1)) * Math.PI
            Case SteelTypes.PROF_TYPE_CAVRETT
                ' The corner radii are looked up in the data file for thickness m_dblS each time,
                ' and come back in scene units for iUnit.
                GetIntExtRadius(dRIntCav, dRIntExt, iUnit)
                CreateRettCavo(m_objShapePart, Val(strValues(1)), Val(strValues(4)), dRIntExt, dRIntCav, dS, dblL)
                ' The perimeter gets the same sides, radii and thickness as the builder, so the
                ' number matches the built section.
                m_dblPerimeter = GetPerimeterRettCavo(Val(strValues(1)), Val(strValues(4)), dRIntExt, dRIntCav, dS)
            Case SteelTypes.PROF_TYPE_CAVQUADRO
                GetIntExtRadius(dRIntCav, dRIntExt, iUnit)
                ' The square hollow section uses position 1 for both sides, so a value of 40
                ' builds and measures a 40 × 40 section.
                CreateRettCavo(m_objShapePart, Val(strValues(1)), Val(strValues(1)), dRIntExt, dRIntCav, dS, dblL)
                m_dblPerimeter = GetPerimeterRettCavo(Val(strValues(1)), Val(strValues(1)), dRIntExt, dRIntCav, dS)
            Case SteelTypes.PROF_TYPE_PIATTO
                ' The flat bar takes its width from position 1 and its thickness from dS. The
                ' square bar below passes position 1 for both sides.
                CreateRett(m_objShapePart, Val(strValues(1)), dS, dblL)
            Case SteelTypes.PROF_TYPE_TONDO
                CreateTondo(m_objShapePart, Val(strValues(1)), dblL)
            Case SteelTypes.PROF_TYPE_QUADRO
                CreateRett(m_objShapePart, Val(strValues(1)), Val(strValues(1)), dblL)
            Case SteelTypes.PROF_TYPE_OMEGA
                ' Each open cold-formed section gets its own pair of radius variables, but all of
                ' them are filled the same way, external radius first.
                GetIntExtRadius(dREsterno, dRInterno, iUnit)
                CreateOmega(m_objShapePart, Val(strValues(1)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), dS, dblL, dREsterno, dRInterno)
            Case SteelTypes.PROF_TYPE_C
                GetIntExtRadius(dROck1, dRIck1, iUnit)
                CreateC(m_objShapePart, Val(strValues(1)), Val(strValues(4)), Val(strValues(5)), dS, dblL, dROck1, dRIck1)
            Case SteelTypes.PROF_TYPE_LF
                GetIntExtRadius(dROck3, dRIck3, iUnit)
                CreateLF(m_objShapePart, Val(strValues(1)), Val(strValues(4)), dS, dblL, dROck3, dRIck3)
            Case SteelTypes.PROF_TYPE_Z
                GetIntExtRadius(dROekmk, dRIekmk, iUnit)
                CreateZ(m_objShapePart, Val(strValues(1)), Val(strValues(4)), Val(strValues(5)), dS, dblL, dROekmk, dRIekmk)
            Case SteelTypes.PROF_TYPE_U
                GetIntExtRadius(dROekaz, dRIekaz, iUnit)
                CreateU(m_objShapePart, Val(strValues(1)), Val(strValues(4)), dS, dblL, dROekaz, dRIekaz)
            Case SteelTypes.PROF_TYPE_TUBOPEN
                GetIntExtRadius(dROtubr, dRItubr, iUnit)
                CreateTubOpen(m_objShapePart, Val(strValues(1)), Val(strValues(4)), dS, dblL, dROtubr, dRItubr)
            Case SteelTypes.PROF_TYPE_UPE
                CreateUPE(m_objShapePart, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)), dblL)
        End Select
        ' The section's parameters, which the trim cuts and the library caps and ribs read.
        UpdateParams()

    End Sub
    '----------------------------------------------------------------------------
    ' Name:		GetIntExtRadius
    ' Purpose:  Get the Internal and External radius of a steel profile
    ' Input:    iUnit
    ' Output:
    '	dRExt: external radius
    ' 	dRInt: internal radius
    ' Returns:	none
    ' Notes:	none
    ' Date:		02/2018
    '----------------------------------------------------------------------------
    Private Sub GetIntExtRadius(ByRef dRExt As Double, ByRef dRInt As Double, ByVal iUnit As ICUnit)
        ' The data folder comes from the library folder for m_iIDNorma. When that is empty, the
        ' code falls back to Norme\User\<m_strUserNormative>\ only if that folder exists.
        ' Otherwise strDatafolder stays "" and the path is built from the component folder alone.
        Dim strDatafolder As String = ""
        Dim strLibDataFolder As String = ""

        strDatafolder = GetLibraryDataFolder(m_iIDNorma)

        If strDatafolder = "" Then
            Dim strUserFolder As String = GetNormeFolder() + "Norme\User\" + m_strUserNormative + "\"
            If Directory.Exists(strUserFolder) Then
                strDatafolder = strUserFolder
            End If
        Else
            ' The trailing backslash lets the component folder and data file name be joined
            ' straight onto the folder.
            If strDatafolder.EndsWith("\") = False Then
                strDatafolder = strDatafolder + "\"
            End If
        End If


        strLibDataFolder = GetLibraryCompFolder(0)

        'ottengo i valori originali dai file .dat senza modificarli (raggi di smusso)
        Dim dREstTemp As Double, dRIntTemp As Double
        ' The reader returns the internal radius before the external one; the two temporaries swap
        ' them into this method's external-first outputs. The radii come in catalogue units and
        ' are converted to the page's units for iUnit.
        GetSteelRoundRadiusUsingS(strDatafolder + strLibDataFolder + m_strDataFile, m_dblS, dRIntTemp, dREstTemp)
        dRInt = ConvertToSceneUnit(m_objShapePart.page, dRIntTemp, iUnit)
        dRExt = ConvertToSceneUnit(m_objShapePart.page, dREstTemp, iUnit)

    End Sub

    '----------------------------------------------------------------------------
    ' Name:		GetBOMInformation
    ' Purpose:  Retrieves the BOM informations
    ' Input:    none
    ' Output:   none
    ' Returns:	boolean
    ' Date:		02/2018
    '----------------------------------------------------------------------------
    Private Function GetBOMInformation() As Boolean
        ' The method returns True only once every custom property is copied. Any exception skips
        ' to the end and the function returns the default False, while the fields already read
        ' keep their new values.
        Try
            ' The element is fetched once and kept in m_cIZElement, the field SetAttributes
            ' reuses.
            If m_cIZElement Is Nothing Then
                m_cIZElement = Utils.XformShapeToIZElement(m_objShapePart)
            End If


            Dim cIPart As IZPart
            ' The element is used through its IZPart interface to read the BOM description, part
            ' number and inclusion flag.
            cIPart = m_cIZElement
            m_strDescription = cIPart.BOMDescription
            m_strPartNumber = cIPart.BOMPartNumber
            m_bAddToBOM = cIPart.IncludedInBOM

            Dim cIPropMgr As IZCustomPropMgr
            cIPropMgr = m_cIZElement.CustomPropMgr_

            ' ReDim without Preserve drops any earlier entries. The array gets 26 slots, or Count
            ' + 6 when there are more than 25 properties; 30 properties give 36 slots. So indexes
            ' 0 to Count − 1 always fit.
            ReDim m_tDCustoms(25)
            If cIPropMgr.Count > 25 Then
                ReDim m_tDCustoms(cIPropMgr.Count + 5)
            End If


            Dim i As Integer
            For i = 0 To cIPropMgr.Count - 1
                Dim strTitle As String = ""
                Dim objValue As Object = Nothing

                cIPropMgr.GetAt(i, strTitle, objValue)
                m_tDCustoms(i).strTitle = strTitle
                ' A property with no value is stored as an empty string, so m_tDCustoms never
                ' holds Nothing for a read entry.
                m_tDCustoms(i).strValue = If(objValue Is Nothing, "", objValue.ToString)

            Next i

            Return True

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Writes only number slot 7 of the first variable component, the slot GetData reads into
    ''' m_iNumOfDecimals. The component is added first when the shape has none, as SetData does.
    ''' </summary>
    Public Sub StoreNumOfDecimals()
        Dim objTempVar
        If m_objShapePart.Components(EyeShapeComponentTypes.triVariable).Count = 0 Then
            objTempVar = m_objShapePart.Components(EyeShapeComponentTypes.triVariable).Add()
        Else
            objTempVar = m_objShapePart.Components(EyeShapeComponentTypes.triVariable).Item(1)
        End If

        objTempVar.Variable(EyeVariableComponentVariables.triNumber, 7).Value = m_iNumOfDecimals
    End Sub
    '----------------------------------------------------------------------------
    ' Name:		GetData
    ' Purpose:  Reads the steel data stored in the first variable component, the
    '           length of the profile extrude and its taper
    ' Input:    objShape
    ' Output:   none
    ' Returns:	boolean, False when the shape is not a steel
    '----------------------------------------------------------------------------
    Private Function GetData(ByVal objShape As Object) As Boolean
        ' On either False return, none of the m_ fields has been changed yet.
        If objShape.Components(EyeShapeComponentTypes.triVariable).Count = 0 Then Return False
        Dim objVar As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
        ' The test of the caps' GetSteelData: a legacy "Profil..." part also needs number 0 at 0.
        If Not (objVar.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Or _
                (objVar.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") And _
                 objVar.Variable(EyeVariableComponentVariables.triNumber, 0).Value = 0)) Then Return False

        ' The slot layout here must match SetData slot for slot; moving a slot in one method
        ' without the other makes saved parts read back wrong values.
        m_iSteelType = objVar.Variable(EyeVariableComponentVariables.triNumber, 1).Value
        m_dblS = objVar.Variable(EyeVariableComponentVariables.triNumber, 2).Value
        m_iPartNameMode = objVar.Variable(EyeVariableComponentVariables.triNumber, 3).Value
        m_iAutoPartNumber = objVar.Variable(EyeVariableComponentVariables.triNumber, 4).Value
        m_iIDNorma = objVar.Variable(EyeVariableComponentVariables.triNumber, 5).Value
        m_iNumOfDecimals = objVar.Variable(EyeVariableComponentVariables.triNumber, 7).Value
        m_strNorma = objVar.Variable(EyeVariableComponentVariables.triName, 13).Value
        m_strCodice = objVar.Variable(EyeVariableComponentVariables.triName, 14).Value
        m_strDataFile = objVar.Variable(EyeVariableComponentVariables.triName, 15).Value
        m_strMatCode = objVar.Variable(EyeVariableComponentVariables.triName, 16).Value
        m_strFileMaterial = objVar.Variable(EyeVariableComponentVariables.triName, 17).Value
        m_strNormDescr = objVar.Variable(EyeVariableComponentVariables.triName, 18).Value
        m_strUserNormative = objVar.Variable(EyeVariableComponentVariables.triName, 19).Value
        ' Slots 47 and 48 hold a flag in their number variable and the matching text in their name
        ' variable.
        m_bUsePNPrefix = CBool(objVar.Variable(EyeVariableComponentVariables.triNumber, 47).Value)
        m_strPNPrefix = objVar.Variable(EyeVariableComponentVariables.triName, 47).Value
        m_bAddUserNamePrefix = CBool(objVar.Variable(EyeVariableComponentVariables.triNumber, 48).Value)
        m_strUserNamePrefix = objVar.Variable(EyeVariableComponentVariables.triName, 48).Value
        m_iUnit = objVar.Variable(EyeVariableComponentVariables.triNumber, 50).Value
        ' A unit slot that reads UNDEFINED is treated as millimetres, so later unit conversions
        ' always get a real unit.
        If m_iUnit = ICUnit.UNDEFINED Then m_iUnit = ICUnit.MILLIMETERS

        ' The length is the height of the profile extrude, in page units, so a size box stretched
        ' in the scene is what PreUpdate compares with the stored length.
        Dim objISteel As Object = GetIShapeSteel(objShape)
        ' When no profile shape is found, m_dblL keeps whatever value it held before.
        If Not objISteel Is Nothing Then
            m_dblL = objISteel.Components(EyeShapeComponentTypes.triSizeBox).Item(1).Variable(EyeSizeboxComponentVariables.triHeight).Value
        End If
        ' The tapers live on the extrude, and every caller writes them back to the part.
        getTaperReshapeInfo(objShape)
        Return True
    End Function
    '----------------------------------------------------------------------------
    ' Name:		SetData
    ' Purpose:  Stores the steel data in the first variable component, in the slots
    '           GetData and the caps' and ribs' GetSteelData read
    ' Input:    objShape
    ' Output:   none
    ' Returns:	none
    '----------------------------------------------------------------------------
    Private Sub SetData(ByVal objShape As Object)
        ' This reuses the same first variable component GetData reads, adding it only when the
        ' shape has none.
        Dim objVar As Object
        If objShape.Components(EyeShapeComponentTypes.triVariable).Count = 0 Then
            objVar = objShape.Components(EyeShapeComponentTypes.triVariable).Add
        Else
            objVar = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
        End If
        ' Name slot 1 "Steel" is the value GetData's check accepts, so a part written here always
        ' reads back as a steel.
        objVar.Variable(EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objVar.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel"
        objVar.Variable(EyeVariableComponentVariables.triName, 22).Value = "Profilati.IPROSteels"

        objVar.Variable(EyeVariableComponentVariables.triNumber, 0).Value = 0
        ' The enum is stored as an integer; GetData assigns it straight back to m_iSteelType.
        objVar.Variable(EyeVariableComponentVariables.triNumber, 1).Value = CInt(m_iSteelType)
        objVar.Variable(EyeVariableComponentVariables.triNumber, 2).Value = m_dblS
        objVar.Variable(EyeVariableComponentVariables.triNumber, 3).Value = m_iPartNameMode
        objVar.Variable(EyeVariableComponentVariables.triNumber, 4).Value = m_iAutoPartNumber
        objVar.Variable(EyeVariableComponentVariables.triNumber, 5).Value = m_iIDNorma
        objVar.Variable(EyeVariableComponentVariables.triNumber, 7).Value = m_iNumOfDecimals

        objVar.Variable(EyeVariableComponentVariables.triName, 13).Value = m_strNorma
        objVar.Variable(EyeVariableComponentVariables.triName, 14).Value = m_strCodice
        objVar.Variable(EyeVariableComponentVariables.triName, 15).Value = m_strDataFile
        objVar.Variable(EyeVariableComponentVariables.triName, 16).Value = m_strMatCode
        objVar.Variable(EyeVariableComponentVariables.triName, 17).Value = m_strFileMaterial
        objVar.Variable(EyeVariableComponentVariables.triName, 18).Value = m_strNormDescr
        objVar.Variable(EyeVariableComponentVariables.triName, 19).Value = m_strUserNormative

        ' CInt(True) stores -1; GetData's CBool reads any non-zero back as True.
        objVar.Variable(EyeVariableComponentVariables.triNumber, 47).Value = CInt(m_bUsePNPrefix)
        objVar.Variable(EyeVariableComponentVariables.triName, 47).Value = m_strPNPrefix
        objVar.Variable(EyeVariableComponentVariables.triNumber, 48).Value = CInt(m_bAddUserNamePrefix)
        objVar.Variable(EyeVariableComponentVariables.triName, 48).Value = m_strUserNamePrefix

        ' The unit is saved as its integer value, and GetData turns UNDEFINED into millimetres
        ' when it reads it.
        objVar.Variable(EyeVariableComponentVariables.triNumber, 50).Value = CInt(m_iUnit)
    End Sub
    '----------------------------------------------------------------------------
    ' Name:		setAttributes
    ' Purpose:  Set the attributes IPROSteel
    ' Input:    none
    ' Output:   none
    ' Returns:	none
    ' Date:		02/2018
    '----------------------------------------------------------------------------
    Private Sub SetAttributes()

        ' The element lookup sits outside the Try, so an exception it raises reaches the caller.
        If m_cIZElement Is Nothing Then
            m_cIZElement = Utils.XformShapeToIZElement(m_objShapePart)
        End If
        Try

            If Not m_cIZElement Is Nothing Then

                Dim cIAttrMgr As IZAttributeMgr

                cIAttrMgr = m_cIZElement.AttributeMgr

                Dim objAttrSet As IZAttributeSet = Nothing
                ' The old set is removed before a new one is created, so values from an earlier
                ' call do not remain. The inner Try ignores a failed lookup or removal, so the set
                ' is still created.
                Try
                    objAttrSet = cIAttrMgr.GetAttributeSet("IPROSteel")
                    If Not objAttrSet Is Nothing Then
                        objAttrSet = Nothing
                        cIAttrMgr.RemoveAttributeSet("IPROSteel")
                    End If
                Catch ex As Exception

                End Try
                objAttrSet = cIAttrMgr.CreateAttributeSet("IPROSteel")
                If Not objAttrSet Is Nothing Then
                    objAttrSet.Add("SteelType", m_iSteelType, False)
                    objAttrSet.Add("Thickness", m_dblS, False)
                    objAttrSet.Add("IDNorma", m_iIDNorma, False)
                    objAttrSet.Add("Normative", m_strNorma, False)
                    objAttrSet.Add("Code", m_strCodice, False)
                    objAttrSet.Add("DataFile", m_strDataFile, False)
                    objAttrSet.Add("MaterialCode", m_strMatCode, False)
                    objAttrSet.Add("NormativeDescr", m_strNormDescr, False)
                    objAttrSet.Add("Length", m_dblL, False)


                    ' This resets the member fields themselves, so setCutType below, and any later
                    ' reader, sees orientation 0 for an end with no taper.
                    If m_dStartTaperAngle = 0 Then
                        m_iStartTaperOrientation = 0
                    End If

                    If m_dEndTaperAngle = 0 Then
                        m_iEndTaperOrientation = 0
                    End If

                    objAttrSet.Add("StartCutAngle", m_dStartTaperAngle, False)
                    objAttrSet.Add("EndCutAngle", m_dEndTaperAngle, False)

                    ' Orientation index n is written as n × 90 degrees, so 3 gives 270. An index
                    ' outside 0 to 3 adds no orientation attribute at all.
                    Select Case m_iStartTaperOrientation
                        Case 0
                            objAttrSet.Add("StartOrientationCutAngle", 0, False)
                        Case 1
                            objAttrSet.Add("StartOrientationCutAngle", 90, False)
                        Case 2
                            objAttrSet.Add("StartOrientationCutAngle", 180, False)
                        Case 3
                            objAttrSet.Add("StartOrientationCutAngle", 270, False)
                    End Select

                    Select Case m_iEndTaperOrientation
                        Case 0
                            objAttrSet.Add("EndOrientationCutAngle", 0, False)
                        Case 1
                            objAttrSet.Add("EndOrientationCutAngle", 90, False)
                        Case 2
                            objAttrSet.Add("EndOrientationCutAngle", 180, False)
                        Case 3
                            objAttrSet.Add("EndOrientationCutAngle", 270, False)
                    End Select

                    ' The cut code is built after the orientation reset above, so an end without a
                    ' taper never changes the letter chosen.
                    Dim strCustomCutType As String = setCutType()
                    objAttrSet.Add("CustomCutType", strCustomCutType, False)

                End If


            End If
        Catch ex As Exception

        End Try


    End Sub

    '----------------------------------------------------------------------------
    ' Name:		setCutType
    ' Purpose:  Build the custom cut type from the taper angles and orientations
    ' Input:    none
    ' Output:   none
    ' Returns:	string
    '----------------------------------------------------------------------------
    Private Function setCutType() As String
        ' Angles are rounded to m_iNumOfDecimals places, or to 3 when that field is negative.
        Dim iDecimals As Integer = 3
        If Not m_iNumOfDecimals < 0 Then iDecimals = m_iNumOfDecimals
        Dim strType As String = ""
        Dim strFirstAngle As String = ""
        Dim strSecondAngle As String = ""
        ' With no taper at either end the code is just "A", with no angles.
        If m_dStartTaperAngle = 0 And m_dEndTaperAngle = 0 Then
            Return "A"
        Else
            ' Both ends tapered: the start angle becomes "a=" and the end angle "b=". Replacing
            ' commas with periods makes 22.5 read "22.5" even where the culture writes "22,5".
            If Not m_dStartTaperAngle = 0 And Not m_dEndTaperAngle = 0 Then
                strFirstAngle = "a=" & Math.Round(m_dStartTaperAngle, iDecimals).ToString().Replace(",", ".")
                strSecondAngle = "b=" & Math.Round(m_dEndTaperAngle, iDecimals).ToString().Replace(",", ".")
                ' The orientation pairs 1/1 and 3/3 both give "N". Any pair not listed, such as
                ' 1/0, leaves strType empty, and the result is just the angles, for example "a=45,
                ' b=30".
                If m_iStartTaperOrientation = 1 And m_iEndTaperOrientation = 1 Then
                    strType = "N"
                ElseIf m_iStartTaperOrientation = 1 And m_iEndTaperOrientation = 3 Then
                    strType = "M"
                ElseIf m_iStartTaperOrientation = 3 And m_iEndTaperOrientation = 1 Then
                    strType = "P"
                ElseIf m_iStartTaperOrientation = 0 And m_iEndTaperOrientation = 2 Then
                    strType = "K"
                ElseIf m_iStartTaperOrientation = 0 And m_iEndTaperOrientation = 0 Then
                    strType = "L"
                ElseIf m_iStartTaperOrientation = 3 And m_iEndTaperOrientation = 3 Then
                    strType = "N"
                End If
            Else
                ' In this branch exactly one end is tapered, so at most one of the two blocks
                ' below runs. A start orientation of 2 matches no letter.
                If Not m_dStartTaperAngle = 0 Then
                    strFirstAngle = "a=" & Math.Round(m_dStartTaperAngle, iDecimals).ToString().Replace(",", ".")
                    If m_iStartTaperOrientation = 1 Then
                        strType = "F"
                    ElseIf m_iStartTaperOrientation = 0 Then
                        strType = "B"
                    ElseIf m_iStartTaperOrientation = 3 Then
                        strType = "C"
                    End If
                End If
                ' An end taper alone is also written as "a=" in strFirstAngle. End orientations 3
                ' and 0 both give "F", and 1 and 2 both give "B".
                If Not m_dEndTaperAngle = 0 Then
                    strFirstAngle = "a=" & Math.Round(m_dEndTaperAngle, iDecimals).ToString().Replace(",", ".")
                    If m_iEndTaperOrientation = 3 Then
                        strType = "F"
                    ElseIf m_iEndTaperOrientation = 1 Then
                        strType = "B"
                    ElseIf m_iEndTaperOrientation = 0 Then
                        strType = "F"
                    ElseIf m_iEndTaperOrientation = 2 Then
                        strType = "B"
                    End If
                End If
            End If
            ' Worked example: start 45 at orientation 1 and end 30 at orientation 3 give "M, a=45,
            ' b=30". A start of 22.5 alone at orientation 0 gives "B, a=22.5". With no letter, the
            ' string starts directly with the angle.
            Dim strResult As String = strType
            If strFirstAngle <> "" Then
                If strType <> "" Then
                    strResult = strResult & ", " & strFirstAngle
                Else
                    strResult = strFirstAngle
                End If
            End If
            If strSecondAngle <> "" Then strResult = strResult & ", " & strSecondAngle
            Return strResult
        End If
    End Function

End Class
Public Partial Class IPROSteels
    ''' <summary>
    ''' The taper settings are written and the connectors updated before the part and then its page
    ''' are regenerated, so the regeneration sees the new tapers.
    ''' </summary>
    Public Sub updateTaperReshape(objPart As Object)
        setTaperReshapeInfo(objPart)
        UpdateConnectors()
        objPart.update()
        objPart.page.update()
    End Sub
    ''' <summary>
    ''' The attach points and BOM data are rebuilt first; the part and page updates that follow
    ''' apply them.
    ''' </summary>
    Public Sub updateSteelInformation(objPart As Object)
        Call CreateAttachPoints()
        setBOMInformations(objPart)
        objPart.update()
        objPart.page.update()
    End Sub

    '----------------------------------------------------------------------------
    ' Name:		UpdateParams
    ' Purpose:  Gives the steel the parameters the library caps and ribs bind to
    '           (Params\S, RInt, A, E, R, LRib...): the section is read from the data
    '           file as in CreateInPart and written by the ParamUtils function of its type
    ' Input:    none
    ' Output:   none
    ' Returns:	none
    '----------------------------------------------------------------------------
    Public Sub UpdateParams()
        Dim vElement() As String = Nothing
        Dim v() As String = Nothing
        Dim dRExt As Double, dRInt As Double
        ' The folder is resolved as in GetIntExtRadius, with the user normative folder as the
        ' fallback when the library folder is empty.
        Dim strLibraryDataFolder As String = GetLibraryDataFolder(m_iIDNorma)
        If strLibraryDataFolder = "" Then
            strLibraryDataFolder = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
            ' A missing user folder, or a code not found in the data file, ends the method
            ' silently and leaves the existing parameters unchanged.
            If Not Directory.Exists(strLibraryDataFolder) Then Exit Sub
        End If
        ' The row for m_strCodice is read in m_iUnit, so the section values do not depend on the
        ' strValues CreateComponent was given.
        If Not GetComponentData(strLibraryDataFolder & GetLibraryCompFolder(0) & m_strDataFile, m_strCodice, m_iUnit, vElement) Then Exit Sub
        ' The values in scene units, picked by position as CreateComponent gives them to the builders.
        ConverArrayToSceneUnit(m_objShapePart.page, vElement, v, m_iUnit)
        ' The thickness is converted here, while CreateComponent gets dS already converted from
        ' its caller.
        Dim dS As Double = ConvertToSceneUnit(m_objShapePart.page, m_dblS, m_iUnit)
        ' Each Case passes the same positions of the row as the matching builder call in
        ' CreateComponent, so the parameters describe the section that was built.
        Select Case m_iSteelType
            Case SteelTypes.PROF_TYPE_HE
                CreateParamHE(m_objShapePart, Val(v(1)), Val(v(3)), Val(v(4)), Val(v(5)), Val(v(6)))
            Case SteelTypes.PROF_TYPE_IPN
                CreateParamIPN(m_objShapePart, Val(v(1)), Val(v(3)), Val(v(4)), Val(v(5)), Val(v(6)), Val(v(7)))
            Case SteelTypes.PROF_TYPE_UPN
                CreateParamUPN(m_objShapePart, Val(v(1)), Val(v(3)), Val(v(4)), Val(v(5)), Val(v(6)), Val(v(7)))
            Case SteelTypes.PROF_TYPE_L
                CreateParamL(m_objShapePart, Val(v(1)), Val(v(3)), Val(v(4)), Val(v(5)), Val(v(6)))
            Case SteelTypes.PROF_TYPE_T
                CreateParamT(m_objShapePart, Val(v(1)), Val(v(3)), Val(v(4)), Val(v(5)))
            Case SteelTypes.PROF_TYPE_TARR
                CreateParamTArr(m_objShapePart, Val(v(1)), Val(v(3)), Val(v(4)), Val(v(5)), Val(v(6)), Val(v(7)), Val(v(4)))
            Case SteelTypes.PROF_TYPE_TUBO
                CreateParamTubo(m_objShapePart, Val(v(1)), dS)
            Case SteelTypes.PROF_TYPE_CAVRETT
                ' dRExt and dRInt are filled external first, and CreateParamRettCavo gets them
                ' internal first, the same order CreateComponent gives CreateRettCavo.
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                CreateParamRettCavo(m_objShapePart, Val(v(1)), Val(v(4)), dRInt, dRExt, dS)
            Case SteelTypes.PROF_TYPE_CAVQUADRO
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                CreateParamRettCavo(m_objShapePart, Val(v(1)), Val(v(1)), dRInt, dRExt, dS)
            Case SteelTypes.PROF_TYPE_PIATTO
                CreateParamRett(m_objShapePart, Val(v(1)), dS)
            Case SteelTypes.PROF_TYPE_TONDO
                CreateParamTondo(m_objShapePart, Val(v(1)))
            Case SteelTypes.PROF_TYPE_QUADRO
                CreateParamRett(m_objShapePart, Val(v(1)), Val(v(1)))
            Case SteelTypes.PROF_TYPE_OMEGA
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                ' The open cold-formed sections get the radii external first, the same order
                ' CreateComponent passes to their builders.
                CreateParamOmega(m_objShapePart, Val(v(1)), Val(v(4)), Val(v(5)), Val(v(6)), dS, dRExt, dRInt)
            Case SteelTypes.PROF_TYPE_C
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                CreateParamC(m_objShapePart, Val(v(1)), Val(v(4)), Val(v(5)), dS, dRExt, dRInt)
            Case SteelTypes.PROF_TYPE_LF
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                CreateParamLF(m_objShapePart, Val(v(1)), Val(v(4)), dS, dRExt, dRInt)
            Case SteelTypes.PROF_TYPE_Z
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                CreateParamZ(m_objShapePart, Val(v(1)), Val(v(4)), Val(v(5)), dS, dRExt, dRInt)
            Case SteelTypes.PROF_TYPE_U
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                CreateParamU(m_objShapePart, Val(v(1)), Val(v(4)), dS, dRExt, dRInt)
            Case SteelTypes.PROF_TYPE_TUBOPEN
                GetIntExtRadius(dRExt, dRInt, m_iUnit)
                CreateParamTubOpen(m_objShapePart, Val(v(1)), Val(v(4)), dS, dRExt, dRInt)
            Case SteelTypes.PROF_TYPE_UPE
                CreateParamUPE(m_objShapePart, Val(v(1)), Val(v(3)), Val(v(4)), Val(v(5)), Val(v(6)), Val(v(7)))
        End Select
    End Sub

End Class
