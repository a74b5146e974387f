' Builds the bill-of-materials data for a steel end cap part in the CAD document. SetBOMData finds
' the library folder and fills the part number, description and shape name from database
' templates. It sets the material, density and surface finish, then writes the BOM fields and
' custom properties and finally calls SetData. Custom properties go through AddCustomData in a
' fixed order: the standard ones replace existing values, the database-defined ones never
' overwrite, and user entries replace everything except the standard titles.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Math
Imports GARSAVIK.DataUtils
Imports interop.ICApiIronCAD

#End Region

' ******************************************************************************
' **************** INIZIO DEL CODICE DI STAMPAGGIO CAPS ************************
Partial Public Class IPROSteelEndCap

    ''' <summary>
    ''' Returns False only when no library folder can be found, and in that case nothing is written.
    ''' Every later step swallows its own exceptions, so True does not mean that each property was
    ''' applied.
    ''' </summary>
    Public Function SetBOMData() As Boolean

        Dim strLibraryFolder As String = ""
        ' Never assigned, so material file paths are just the library folder followed by
        ' m_strFileMaterial.
        Dim strFileMaterial As String = ""

        ' VERIFICA SE ESISTE I FILE NECESSARI
        strLibraryFolder = GetLibraryDataFolder(m_iIDNorma)
        ' An empty result falls back to Norme\User\<m_strUserNormative>\ under GetNormeFolder, but
        ' only if that folder exists on disk.
        If strLibraryFolder = "" Then
            Dim strIronCADDefaultNormativeFolder As String
            strIronCADDefaultNormativeFolder = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
            If System.IO.Directory.Exists(strIronCADDefaultNormativeFolder) Then
                strLibraryFolder = strIronCADDefaultNormativeFolder
            Else
                Return False
            End If
        Else
            ' File names are appended directly to this folder, so it must end with a backslash.
            If Not strLibraryFolder.EndsWith("\") Then strLibraryFolder = strLibraryFolder & "\"
        End If
        '---------------------------------------------

        Dim strNameFromDB As String = ""

        '****** IMPOSTAZIONE DEGLI ATTRIBUTI, NOMI, CODICI *******************
        Dim strNoDlgName As String = ""
        ' A value of 1 skips the database templates entirely. A value of 0 fills both the part
        ' number and the description, 2 fills only the part number and 3 only the description.
        If Not m_iAutoPartNumber = 1 Then
            Dim strDBDescription As String = ""
            Dim strDBPartNumber As String = ""
            If GetPartNumberAndDescription(strLibraryFolder, "SteelEndCap", m_iSteelType, strDBPartNumber, strDBDescription) Then

                ' Surrounding spaces and any tab characters from the database entry are removed
                ' before parsing.
                strDBPartNumber = strDBPartNumber.Trim.Replace("" & vbTab & "", "")

                Dim strMcDBDescr As String = ""
                Dim strMdDBDescr As String = ""

                Dim bNomeNascosto As Boolean = False
                ' Text before "@" is the part number template and text after it is the shape name
                ' template. For example, "AB<C>@Cap <S>" with code 10 and thickness 2 gives part
                ' number "AB10" and name "Cap 2". Replacing <N> first does not touch <ND>, because
                ' "<ND>" does not contain "<N>".
                If strDBPartNumber.Contains("@") Then
                    Dim strTemp(-1) As String
                    strTemp = strDBPartNumber.Split(New Char() {"@"c}, StringSplitOptions.None)
                    strDBPartNumber = strTemp(0).Trim
                    bNomeNascosto = True
                    strNoDlgName = strTemp(1).Trim
                    strNoDlgName = strNoDlgName.Replace("<C>", m_strCodice)
                    strNoDlgName = strNoDlgName.Replace("<M>", m_strMatCode)
                    strNoDlgName = strNoDlgName.Replace("<N>", m_strNorma)
                    strNoDlgName = strNoDlgName.Replace("<ND>", m_strNormDescr)
                    ' The thickness is inserted unrounded, using the current culture's number
                    ' format.
                    strNoDlgName = strNoDlgName.Replace("<S>", m_dblThickness.ToString)

                End If

                If m_iAutoPartNumber = 0 Or m_iAutoPartNumber = 2 Then
                    m_strPartNumber = strDBPartNumber
                    m_strPartNumber = m_strPartNumber.Replace("<C>", m_strCodice)
                    m_strPartNumber = m_strPartNumber.Replace("<M>", m_strMatCode)
                    m_strPartNumber = m_strPartNumber.Replace("<N>", m_strNorma)
                    m_strPartNumber = m_strPartNumber.Replace("<ND>", m_strNormDescr)
                    m_strPartNumber = m_strPartNumber.Replace("<S>", m_dblThickness.ToString)

                    ' The material file is read only when the template actually uses <Mc> or <Md>.
                    If m_strPartNumber.Contains("<Mc>") Or m_strPartNumber.Contains("<Md>") Then
                        GetMaterialInfo(strLibraryFolder & strFileMaterial & m_strFileMaterial, m_strMatCode, strMcDBDescr, strMdDBDescr)
                        m_strPartNumber = m_strPartNumber.Replace("<Mc>", strMcDBDescr)
                        m_strPartNumber = m_strPartNumber.Replace("<Md>", strMdDBDescr)
                    End If

                    ' The name is taken before the prefix is added, so the shape name never
                    ' carries m_strPNPrefix.
                    If Not bNomeNascosto Then strNoDlgName = m_strPartNumber

                    If m_bUsePNPrefix Then m_strPartNumber = m_strPNPrefix & m_strPartNumber
                End If
                If m_iAutoPartNumber = 0 Or m_iAutoPartNumber = 3 Then
                    strDBDescription = strDBDescription.Trim.Replace("" & vbTab & "", "")
                    ' In mode 3 the part number was not rebuilt above, so the name takes whatever
                    ' value m_strPartNumber already holds.
                    If Not bNomeNascosto Then strNoDlgName = m_strPartNumber
                    m_strDescription = strDBDescription
                    m_strDescription = m_strDescription.Replace("<C>", m_strCodice)
                    m_strDescription = m_strDescription.Replace("<M>", m_strMatCode)
                    m_strDescription = m_strDescription.Replace("<N>", m_strNorma)
                    m_strDescription = m_strDescription.Replace("<ND>", m_strNormDescr)
                    m_strDescription = m_strDescription.Replace("<S>", m_dblThickness.ToString)

                    If m_strDescription.Contains("<Mc>") Or m_strDescription.Contains("<Md>") Then
                        ' Reuses the material descriptions if the part number step already fetched
                        ' them.
                        If strMcDBDescr = "" And strMdDBDescr = "" Then GetMaterialInfo(strLibraryFolder & strFileMaterial & m_strFileMaterial, m_strMatCode, strMcDBDescr, strMdDBDescr)
                        m_strDescription = m_strDescription.Replace("<Mc>", strMcDBDescr)
                        m_strDescription = m_strDescription.Replace("<Md>", strMdDBDescr)
                    End If
                End If
            End If
        Else
        End If

        ' Mode 1 names the shape after the description, overriding any name built from the
        ' templates.
        If m_iPartNameMode = 1 Then strNoDlgName = m_strDescription

        If Not strNoDlgName = "" Then
            ' Mode 2 leaves the existing shape name and link names untouched.
            If Not m_iPartNameMode = 2 Then
                If m_bAddUserNamePrefix Then
                    ' The check keeps the prefix from being added twice when the name already
                    ' starts with it.
                    If Not strNoDlgName.StartsWith(m_strUserNamePrefix) Then
                        strNoDlgName = m_strUserNamePrefix & strNoDlgName
                    End If
                End If
                m_objSteelCapShape.name = strNoDlgName
                ' Links is accessed late-bound, and each link is renamed through its 1-based Item
                ' index.
                Dim objLinks As Object = m_objSteelCapShape.Links
                If Not objLinks Is Nothing Then
                    For i As Integer = 1 To objLinks.Count
                        objLinks.Item(i).Name = strNoDlgName
                    Next i
                End If
            End If
        End If
        '--------------------------------------------------------

        ' ****** DATI BOM **********************
        Dim cISteelCapPart As interop.ICApiIronCAD.IZPart = CType(m_cIZSteelCapElement, interop.ICApiIronCAD.IZPart)
        ' A failure anywhere in this block skips the remaining material steps, but the BOM fields
        ' below are still written.
        Try
            Dim cIZPartProperty01 As interop.ICApiIronCAD.IZPartProperty = m_cIZSteelCapElement
            Dim dblOldMassDensity As Double = cIZPartProperty01.MassDensity
            ' Val reads the leading number of the API version string, and the material name is set
            ' only from version 10 onward.
            If Val(m_cIZBaseApp.ApiVersion) >= 10 Then cIZPartProperty01.SetMaterialName(m_strCapMaterial, False)
            ' The old density is read before SetMaterialName runs, so a zero or negative
            ' m_dblDensity writes back the density the part had beforehand. A positive value is
            ' scaled by 1000, so 7.85 becomes 7850.
            If m_dblDensity > 0 Then
                cIZPartProperty01.MassDensity = m_dblDensity * 1000
            Else
                cIZPartProperty01.MassDensity = dblOldMassDensity
            End If
            'RECUPERO FINITURA MATERIALE DAL PROFILO CORRENTE
            Try
                Dim strFolderMaterial As String = GetMaterialFolder()

                If Not strFolderMaterial.EndsWith("\") Then
                    strFolderMaterial = strFolderMaterial & "\"
                End If

                ' The finish comes from m_strCapFileMaterial in the material folder, which is
                ' separate from the library material file used for <Mc> and <Md>. An empty finish
                ' leaves the surface as it is.
                Dim strCompleteFile As String = strFolderMaterial & m_strCapFileMaterial
                Dim strFinitura As String = GetMaterialFiniture(strCompleteFile, m_strCapMaterial)
                If Not strFinitura = "" Then
                    SetSurfaceFinish(m_cIZSteelCapElement, strFinitura)
                Else
                End If
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try
        ' These assignments sit outside the Try blocks, so they run even when the material setup
        ' failed.
        cISteelCapPart.BOMDescription = m_strDescription
        cISteelCapPart.BOMPartNumber = m_strPartNumber
        cISteelCapPart.IncludedInBOM = m_bAddToBOM

        ' ***** DATI CUSTOM *****
        If m_tDCustoms Is Nothing Then ReDim m_tDCustoms(50)
        ' Thickness is rounded to the dialog precision and written with a dot decimal separator,
        ' so 2.456 at precision 2 becomes "2.46". These four standard properties replace any
        ' existing ones with the same title.
        Try
            Dim objBaseAppOptions As interop.ICApiIronCAD.IZBaseAppOptions = m_cIZBaseApp
            Dim iDialogPrecision As Integer = objBaseAppOptions.General.DialogPrecision
            AddCustomData(My.Resources.CUSTOM_MATERIAL, m_strMatCode, True)
            AddCustomData(My.Resources.CUSTOM_MEASURE, m_strCodice, True)
            AddCustomData(My.Resources.CUSTOM_NORME, m_strNorma, True)
            AddCustomData(My.Resources.CUSTOM_THICKNESS, Math.Round(m_dblThickness, iDialogPrecision).ToString.Replace(",", "."), True)
        Catch ex As Exception
        End Try

        ' PARTE CUSTOM DEFINIBILE -> mettere spessore, norma stringa prima di cercare i custom nel DB
        Dim tCustoms(0) As tCustomData
        Try
            ' Database-defined properties are added with bReplace False, so they never overwrite a
            ' property of the same title, including the four standard ones just written. Entries
            ' with empty values are skipped.
            If GetCustomDefined(strLibraryFolder, "SteelEndCap", m_iSteelType, tCustoms, 0) Then
                For i As Integer = 0 To tCustoms.Length - 1
                    If Not tCustoms(i).strValue = "" Then
                        tCustoms(i).strValue = tCustoms(i).strValue.Replace("<C>", m_strCodice)
                        tCustoms(i).strValue = tCustoms(i).strValue.Replace("<M>", m_strMatCode)
                        tCustoms(i).strValue = tCustoms(i).strValue.Replace("<N>", m_strNorma)
                        tCustoms(i).strValue = tCustoms(i).strValue.Replace("<ND>", m_strNormDescr)
                        tCustoms(i).strValue = tCustoms(i).strValue.Replace("<S>", m_dblThickness.ToString)
                        Dim strMcDBDescr As String = ""
                        Dim strMdDBDescr As String = ""

                        If tCustoms(i).strValue.Contains("<Mc>") Or tCustoms(i).strValue.Contains("<Md>") Then
                            ' The material file is read again for each entry that uses <Mc> or
                            ' <Md>.
                            GetMaterialInfo(strLibraryFolder & strFileMaterial & m_strFileMaterial, m_strMatCode, strMcDBDescr, strMdDBDescr)
                            tCustoms(i).strValue = tCustoms(i).strValue.Replace("<Mc>", strMcDBDescr)
                            tCustoms(i).strValue = tCustoms(i).strValue.Replace("<Md>", strMdDBDescr)
                        End If
                        AddCustomData(tCustoms(i).strTitle, tCustoms(i).strValue, False)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        ' FINE PARTE CUSTOM DEFINIBILE
        '**************************

        ' PARTE CUSTOM DEFINITI DALL'UTENTE
        Try
            If Not m_tDCustoms Is Nothing Then
                If m_tDCustoms.Length > 0 Then
                    For i As Integer = 0 To m_tDCustoms.Length - 1
                        ' User entries cannot override the standard titles, including the length
                        ' title, and entries with an empty title or value are ignored. All other
                        ' entries replace existing properties.
                        If m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_MATERIAL And _
                            m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_MEASURE And _
                            m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_THICKNESS And _
                            m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_NORME And _
                            m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_LENGTH Then
                            If Not m_tDCustoms(i).strTitle = "" And Not m_tDCustoms(i).strValue = "" Then
                                AddCustomData(m_tDCustoms(i).strTitle, m_tDCustoms(i).strValue, True)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        ' SetData runs only after every BOM field and custom property has been written.
        Call SetData()
        Return True
    End Function

    ' *****************************************************
    Private Sub AddCustomData(ByVal strTitle As String, ByVal oValue As Object, ByVal bReplace As Boolean)
        ' Looks up a custom property by exact title and adds it when it is missing. Any exception
        ' is swallowed, so a failed write leaves the properties unchanged without any report.
        Try
            Dim cICustomPropMgr As interop.ICApiIronCAD.IZCustomPropMgr = m_cIZSteelCapElement.CustomProps(True)
            ' CERCO SE ESISTE -> SOSTITUISCO
            Dim iIndex As Integer = -1
            ' The scan runs from the last index down to 0 and stops at the first match, so with
            ' duplicate titles the highest-indexed one is the one found.
            For i As Integer = cICustomPropMgr.Count - 1 To 0 Step -1
                Dim strTTT As String = ""
                Dim oVVV As Object = Nothing
                cICustomPropMgr.GetAt(i, strTTT, oVVV)

                If strTTT = strTitle Then
                    iIndex = i
                    Exit For
                End If
            Next
            ' SE ESISTE 
            If iIndex >= 0 Then
                ' When the title exists and bReplace is False, nothing happens and the current
                ' value is kept. Replacing works by removing the old property and adding a new
                ' one.
                If bReplace Then
                    cICustomPropMgr.RemoveAt(iIndex)
                    cICustomPropMgr.AddCustomProp(strTitle, oValue, True)
                End If
            Else
                cICustomPropMgr.AddCustomProp(strTitle, oValue, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
