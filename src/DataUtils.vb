' Looks up values in line-based text data files and the current user's registry, then either fills
' a ComboBox or returns results through ByRef parameters. Nearly every method follows one path:
' check that the file exists, open a StreamReader with the default encoding, read line by line and
' skip lines starting with "#". It then splits each line on "|", ";", "=" or tab, compares the
' first column with a key and stops at the first match. No state is kept between calls; each
' method opens and closes its own reader. Error handling varies: some methods return False or a
' default silently, others show the exception in a message box.
Imports ICAOCommon

Friend Module DataUtils

    ''' <summary>
    ''' Fills the combo from two sources in order: registry values named Norme#0, Norme#1 and so on,
    ''' then the names of the subfolders of Norme\User. Returns False only if the registry step
    ''' throws; the folder step can fail without changing the result.
    ''' </summary>
    Public Function populateComboNorme(ByVal cCombo As ComboBox) As Boolean
        ' Clearing first means a repeat call replaces the list instead of appending to it.
        cCombo.Items.Clear()
        Try
            ' OpenSubKey returns Nothing when the key does not exist, and then only the folder
            ' step adds items.
            Dim registItem As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\")
            'Verifica valori stampati nella chiave
            If Not registItem Is Nothing Then
                Dim i As Integer = 0
                Do
                    Dim _key As String = ""
                    ' A missing value comes back as Nothing, which VB treats as equal to "", so
                    ' the first gap in the numbering ends the loop; with Norme#0, Norme#1 and
                    ' Norme#3 present, only the first two are added.
                    _key = registItem.GetValue("Norme#" & i)
                    If _key <> "" Then
                        cCombo.Items.Add(_key)
                    Else
                        Exit Do
                    End If
                    i = i + 1
                Loop
            End If
            'Opzione per caricare utenti da cartella
            Try
                ' The path is built by plain concatenation, so the text from GetNormeFolder must
                ' already end with a path separator.
                Dim strUserFolder As String = GetNormeFolder() & "Norme\User"
                If System.IO.Directory.Exists(strUserFolder) Then
                    Dim di As New System.IO.DirectoryInfo(strUserFolder)
                    ' Only subfolder names become items; plain files in the folder are ignored.
                    Dim diArr As System.IO.DirectoryInfo() = di.GetDirectories()
                    Dim dri As System.IO.DirectoryInfo
                    For Each dri In diArr
                        cCombo.Items.Add(dri.Name)
                    Next dri
                End If
            Catch ex As Exception

            End Try
            ' Reached even when the folder listing failed, because that inner Try swallows its own
            ' errors.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Finds the section header "[iIDComp]" and adds one NormativeData item for each data row of
    ''' that section, stopping at the next header or at the end of the file. Returns True once at
    ''' least one row was added; the Boolean default Nothing reads as False, which is also the
    ''' result for a missing file or an empty section.
    ''' </summary>
    Public Function populateComboNormative(ByVal strPathFileINI As String, ByVal iIDComp As Integer, _
                                           ByVal cCombo As ComboBox) As Boolean
        populateComboNormative = Nothing
        cCombo.Items.Clear()
        Dim test As String
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strPathFileINI) Then
            Try
                Dim r As New System.IO.StreamReader(strPathFileINI, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Dim secOK As Boolean = False
                Do
                    test = r.ReadLine
                    If test Is Nothing Then
                        Exit Do
                    Else
                        ' The header check runs on the untrimmed line, so an indented header is
                        ' not found; "[5]" matches id 5 but "[50]" does not, because the closing
                        ' bracket must follow the digits.
                        If test.StartsWith("[" & iIDComp & "]") Then
                            secOK = True
                            Exit Do
                        End If
                    End If
                Loop
                ' The reader continues from where the header search stopped, so only lines after
                ' the header are read as rows.
                If secOK Then
                    Do
                        'Verifica se si trova nella sezione dell'oggetto desiderato
                        test = r.ReadLine
                        If Not test Is Nothing Then test = test.Trim
                        If test Is Nothing Then
                            Exit Do
                        Else
                            ' Comment lines inside the section are skipped without ending it, so
                            ' "#" lines may sit between rows.
                            If test.StartsWith("#") = False Then
                                If test.StartsWith("[") Then
                                    'Mi trovo in un'altra sezione
                                    Exit Do
                                Else
                                    'Leggi variabile
                                    test.Replace(Chr(9), "")
                                    fields = test.Split(separators, StringSplitOptions.None)
                                    ' Only rows with exactly four "|" fields count; a row with
                                    ' three or five fields is passed over silently.
                                    If fields.Length = 4 Then
                                        ' The first two fields are handed over swapped: the row
                                        ' "A|B|C|D" becomes NormativeData("B", "A", "C", "D").
                                        cCombo.Items.Add(New NormativeData(fields(1), fields(0), fields(2), fields(3)))
                                        populateComboNormative = True
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End If
                r.Close()
            Catch ex As Exception
                populateComboNormative = False
            End Try
        End If
    End Function
    ''' <summary>
    ''' Searches the whole file, ignoring sections, for the first row whose first "|" field equals
    ''' strDataFile, and returns its second field in strNorma and its third in strDescr. The ByRef
    ''' outputs are written only on a match.
    ''' </summary>
    Public Function GetNormeInfoFromIni(ByVal strPathFileINI As String, ByVal strDataFile As String, _
                                     ByRef strNorma As String, ByRef strDescr As String) As Boolean
        GetNormeInfoFromIni = Nothing
        Dim test As String
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strPathFileINI) Then
            Try
                Dim r As New System.IO.StreamReader(strPathFileINI, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Do
                    test = r.ReadLine
                    If Not test Is Nothing Then test = test.Trim
                    If test Is Nothing Then
                        Exit Do
                    Else
                        ' The prefix test only filters; the exact comparison below rejects longer
                        ' names, so for strDataFile "EN10" the row "EN100|..." passes here but is
                        ' not taken.
                        If test.StartsWith(strDataFile) Then
                            test.Replace(Chr(9), "")
                            fields = test.Split(separators, StringSplitOptions.None)
                            If fields.Length = 4 Then
                                ' The first field is trimmed before the comparison, so "EN10
                                ' |X|Y|Z" still matches "EN10".
                                If strDataFile = fields(0).Trim Then
                                    GetNormeInfoFromIni = True
                                    strNorma = fields(1).Trim
                                    strDescr = fields(2).Trim
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Loop
                r.Close()
            Catch ex As Exception
                GetNormeInfoFromIni = False
            End Try
        End If
    End Function
    ''' <summary>
    ''' Reports whether section "[iIDComp]" exists and holds at least one row with exactly four "|"
    ''' fields, using the same section scan as populateComboNormative. A header with only comments
    ''' or malformed rows under it gives False.
    ''' </summary>
    Public Function verifyComponentIsAvailable(ByVal strPathFileINI As String, ByVal iIDComp As Integer) As Boolean
        verifyComponentIsAvailable = Nothing
        Dim test As String
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strPathFileINI) Then
            Try
                Dim r As New System.IO.StreamReader(strPathFileINI, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Dim secOK As Boolean = False
                Do
                    test = r.ReadLine
                    If test Is Nothing Then
                        Exit Do
                    Else
                        If test.StartsWith("[" & iIDComp & "]") Then
                            secOK = True
                            Exit Do
                        End If
                    End If
                Loop
                If secOK Then
                    Do
                        'Verifica se si trova nella sezione dell'oggetto desiderato
                        test = r.ReadLine
                        If Not test Is Nothing Then test = test.Trim
                        If test Is Nothing Then
                            Exit Do
                        Else
                            If test.StartsWith("#") = False Then
                                If test.StartsWith("[") Then
                                    'Mi trovo in un'altra sezione
                                    Exit Do
                                Else
                                    'Leggi variabile
                                    test.Replace(Chr(9), "")
                                    fields = test.Split(separators, StringSplitOptions.None)
                                    If fields.Length = 4 Then
                                        ' Stops at the first qualifying row; later rows are not
                                        ' checked.
                                        verifyComponentIsAvailable = True
                                        Exit Do
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End If
                r.Close()
            Catch ex As Exception
                verifyComponentIsAvailable = False
            End Try
        End If
    End Function
    ''' <summary>
    ''' Reads the fixed file name in the folder strPathINIFile. Returns the second column as part
    ''' number and the third as description, from the first row whose first column names strINIFile
    ''' and whose fourth column holds iIDComp.
    ''' </summary>
    Public Function GetPartNumberAndDescription(ByVal strPathINIFile As String, ByVal strINIFile As String, _
                                            ByVal iIDComp As Integer, _
                                            ByRef strPN As String, ByRef strDescr As String) As Boolean
        GetPartNumberAndDescription = Nothing
        ' strPathINIFile is joined directly with the file name, so it must end with a path
        ' separator.
        If My.Computer.FileSystem.FileExists(strPathINIFile & "IPRO_BOM.INI") Then
            Try
                Dim test As String
                Dim r As New System.IO.StreamReader(strPathINIFile & "IPRO_BOM.INI", System.Text.Encoding.Default)
                Dim separators() As Char = {";"c}
                Do
                    test = r.ReadLine
                    If Not test Is Nothing Then
                        test = test.Replace(Chr(9), "")
                        ' Verifica commenti
                        If test.StartsWith("#") = False Then
                            ' Compone array dei dati
                            Dim fields() As String
                            ' RemoveEmptyEntries drops empty columns, which shifts later columns
                            ' left: "A;;B;C;5" becomes A, B, C, 5, so a blank part number moves
                            ' the description into the part-number slot.
                            fields = test.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                            ' At least four columns are needed because the id is read from the
                            ' fourth.
                            If fields.Length > 3 Then
                                ' Verifica il file selezionato e il componente richiesto
                                If (fields(0).Trim.ToUpper = strINIFile.ToUpper) And _
                                    (Val(fields(3)) = iIDComp) Then
                                    strDescr = fields(2).Trim
                                    strPN = fields(1).Trim
                                    GetPartNumberAndDescription = True
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Loop Until test Is Nothing = True
                r.Close()
            Catch ex As Exception
                ' Read errors are shown to the user instead of being returned; the function result
                ' then stays False.
                MessageBox.Show(ex.ToString, "IPROSteels - File Reading", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Reads the Name, Unit and Precision settings from a key=value file into the ByRef parameters.
    ''' A parameter is left untouched when its key is absent or its value is empty, so callers can
    ''' preset defaults.
    ''' </summary>
    Public Sub GetCustomSurfaceExt(ByVal strFile As String, _
                                   ByRef strName As String, _
                                   ByRef strUnit As String, _
                                   ByRef iPrecision As Integer)
        Try
            Dim test As String
            If System.IO.File.Exists(strFile) = True Then
                Dim r As New System.IO.StreamReader(strFile, System.Text.Encoding.Default)
                Do
                    test = r.ReadLine
                    If Not test Is Nothing Then
                        test = test.Replace(Chr(9), "")
                        ' Verifica commenti
                        If test.StartsWith("#") = False Then
                            'Nome
                            If test.StartsWith("Name", True, Globalization.CultureInfo.CurrentCulture) Then
                                ' Only the text between the first and second "=" is kept. A
                                ' matched line with no "=" has no fields(1): the exception reaches
                                ' the outer handler and reading stops with whatever was set so
                                ' far.
                                Dim fields() As String = test.Split(New Char() {"="})
                                If fields(1) <> "" Then
                                    strName = fields(1).Trim
                                End If
                            End If
                            'UM
                            If test.StartsWith("Unit", True, Globalization.CultureInfo.CurrentCulture) Then
                                Dim fields() As String = test.Split(New Char() {"="})
                                If fields(1) <> "" Then
                                    strUnit = fields(1).Trim
                                End If
                            End If
                            'Decimali
                            If test.StartsWith("Precision", True, Globalization.CultureInfo.CurrentCulture) Then
                                Dim fields() As String = test.Split(New Char() {"="})
                                If fields(1) <> "" Then
                                    ' Val reads a leading number, so "3 digits" gives 3 and text
                                    ' without a number gives 0; a fractional value is rounded by
                                    ' the Integer assignment.
                                    iPrecision = Val(fields(1).Trim)
                                End If
                            End If
                        End If
                    End If
                Loop Until test Is Nothing = True
                r.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Finds the same row as GetPartNumberAndDescription and takes its fifth column as the name of
    ''' a definition file in the same folder. It then copies that file's key=value pairs into
    ''' tCustoms from iStartIndex onward. Returns True once one pair is stored; stays False when the
    ''' row, the fifth column or the file is missing.
    ''' </summary>
    Public Function GetCustomDefined(ByVal strPathINIFile As String, _
                                     ByVal strINIFile As String, _
                                     ByVal iIDComp As Integer, _
                                     ByRef tCustoms() As tCustomData, _
                                     ByVal iStartIndex As Integer) As Boolean
        GetCustomDefined = Nothing
        If My.Computer.FileSystem.FileExists(strPathINIFile & "IPRO_BOM.INI") Then
            Dim strDEFFile As String = ""
            Try
                Dim test As String
                Dim r As New System.IO.StreamReader(strPathINIFile & "IPRO_BOM.INI", System.Text.Encoding.Default)
                Dim separators() As Char = {";"c}
                Do
                    test = r.ReadLine
                    If Not test Is Nothing Then
                        test = test.Replace(Chr(9), "")
                        ' Verifica commenti
                        If test.StartsWith("#") = False Then
                            ' Compone array dei dati
                            Dim fields() As String
                            fields = test.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                            If fields.Length > 3 Then
                                ' Verifica il file selezionato e il componente richiesto
                                If (fields(0).Trim.ToUpper = strINIFile.ToUpper) And _
                                    (Val(fields(3)) = iIDComp) Then
                                    ' The first matching row ends the search even without a fifth
                                    ' column; strDEFFile then stays empty and the second phase is
                                    ' skipped.
                                    If fields.Length > 4 Then strDEFFile = fields(4).Trim
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Loop Until test Is Nothing = True
                r.Close()
                'Verifica disponibilità file DEF definito
                If strDEFFile <> "" Then
                    ' The definition file name is resolved relative to strPathINIFile.
                    If My.Computer.FileSystem.FileExists(strPathINIFile & strDEFFile) Then
                        r = New System.IO.StreamReader(strPathINIFile & strDEFFile, System.Text.Encoding.Default)
                        separators = New Char() {"="c}
                        Do
                            test = r.ReadLine
                            If Not test Is Nothing Then
                                test = test.Replace(Chr(9), "")
                                ' Verifica commenti
                                If test.StartsWith("#") = False Then
                                    ' Compone array dei dati
                                    Dim fields() As String
                                    ' With RemoveEmptyEntries, a line such as "Key=" yields one
                                    ' field and is skipped, and "a=b=c" keeps only "b" as the
                                    ' value.
                                    fields = test.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                                    If fields.Length > 1 Then
                                        'Aggiunge al vettore dei dati personalizzati
                                        If iStartIndex = tCustoms.Length - 1 Then Array.Resize(tCustoms, iStartIndex + 10)
                                        ' An entry that already holds the same title keeps its
                                        ' current value; the index advances either way.
                                        If tCustoms(iStartIndex).strTitle <> fields(0).Trim Then
                                            tCustoms(iStartIndex).strTitle = fields(0).Trim
                                            tCustoms(iStartIndex).strValue = fields(1).Trim
                                        End If
                                        ' iStartIndex is passed ByVal, so the caller does not
                                        ' receive the position after the last stored pair.
                                        iStartIndex += 1
                                        GetCustomDefined = True
                                    End If
                                End If
                            End If
                        Loop Until test Is Nothing = True
                        r.Close()
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "IPROSteels - File Reading", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Returns the part number and description of a material from a ";"-separated file of exactly
    ''' three columns. The first column must match exactly, with no trimming or case folding. Read
    ''' errors are ignored and the function stays False.
    ''' </summary>
    Public Function GetMaterialInfo(ByVal strPathMatFile As String, ByVal strMaterial As String, _
                                    ByRef strPN As String, ByRef strDescr As String) As Boolean
        GetMaterialInfo = Nothing
        If My.Computer.FileSystem.FileExists(strPathMatFile) Then
            Dim test As String
            Dim fields() As String
            Try
                Dim r As New System.IO.StreamReader(strPathMatFile, System.Text.Encoding.Default)
                Dim separators() As Char = {";"c}
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    test = r.ReadLine
                    If test Is Nothing Then
                        Exit Do
                    Else
                        If test.StartsWith("#") = False Then
                            'Leggi variabile
                            fields = test.Split(separators, StringSplitOptions.None)
                            ' Rows with any other column count are skipped, including rows with a
                            ' trailing separator, since "A;B;C;" splits into four fields.
                            If fields.Length = 3 Then
                                If fields(0) = strMaterial Then
                                    strDescr = fields(2).Trim
                                    strPN = fields(1).Trim
                                    GetMaterialInfo = True
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Loop
                r.Close()
            Catch ex As Exception

            End Try
        End If
    End Function
    ''' <summary>
    ''' Lists the first "|" column of the data rows, skipping comments and lines that start with
    ''' "&gt;", "@" or "&lt;UNIT&gt;". Returns True once any item was added.
    ''' </summary>
    Public Function populateComboMisure(ByVal strFileData As String, ByVal cCombo As ComboBox) As Boolean
        cCombo.Items.Clear()
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strFileData) Then
            Try
                Dim strTest As String
                Dim r As New System.IO.StreamReader(strFileData, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Dim strLastMis As String = ""
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    strTest = r.ReadLine
                    If Not strTest Is Nothing Then
                        'Verifica e sostituisce tabulazioni
                        strTest = strTest.Replace(Chr(9), "")
                        'Verifica commenti
                        If Not strTest Is Nothing Then
                            ' These prefixes mark lines that other methods in this module read as
                            ' radius rows, thickness-list rows and unit tags, so they never become
                            ' items.
                            If Not strTest.StartsWith("#") And Not strTest.StartsWith(">") And Not strTest.StartsWith("@") And _
                                Not strTest.StartsWith("<UNIT>") Then
                                fields = strTest.Split(separators, StringSplitOptions.None)
                                If fields(0) <> "" Then
                                    ' Only repeats of the item just added are suppressed: the rows
                                    ' A, A, B, A produce A, B, A.
                                    If fields(0).Trim <> strLastMis Then
                                        cCombo.Items.Add(fields(0).Trim)
                                        strLastMis = fields(0).Trim
                                        populateComboMisure = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Loop Until strTest Is Nothing
                r.Close()
            Catch ex As Exception
                populateComboMisure = False
            End Try
        End If
    End Function
    ''' <summary>
    ''' Finds the row whose first column equals strMisura. If that row's fourth column is a label
    ''' starting with "@", the combo is filled from the later line that begins with that label.
    ''' Returns True only when that label line was found.
    ''' </summary>
    Public Function populateComboThickness(ByVal strFileData As String, ByVal strMisura As String, ByVal cCombo As ComboBox) As Boolean
        populateComboThickness = False
        cCombo.Items.Clear()
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strFileData) Then
            Try
                Dim strTest As String
                Dim r As New System.IO.StreamReader(strFileData, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Dim strRiga As String = ""
                Dim b As Boolean = False
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    strTest = r.ReadLine
                    If Not strTest Is Nothing Then
                        'Verifica commenti
                        If Not strTest.StartsWith("#") And Not strTest.StartsWith("@") And Not strTest.StartsWith("<UNIT>") Then
                            ' Tabs become spaces here so that Trim can remove them around each
                            ' field.
                            strTest = strTest.Replace(Chr(9), " ")
                            fields = strTest.Split(separators, StringSplitOptions.None)
                            If fields(0).Trim <> "" Then
                                If fields(0).Trim = strMisura Then
                                    ' A matching row with fewer than four fields throws here; the
                                    ' exception is swallowed, the combo stays empty and the result
                                    ' is False.
                                    strRiga = fields(3).Trim()
                                    If strRiga.StartsWith("@") Then
                                        b = True
                                    End If
                                    ' The first matching row ends the search whether or not it
                                    ' points to a label.
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Loop Until strTest Is Nothing
                If b Then
                    ' The reader continues after the matching row, so the label line must come
                    ' later in the file.
                    Do
                        strTest = r.ReadLine
                        If Not strTest Is Nothing Then
                            ' This is a prefix test: the label "@T1" also matches a line
                            ' "@T10|..." if that line comes first.
                            If strTest.StartsWith(strRiga) Then
                                strTest = strTest.Replace(Chr(9), "")
                                fields = strTest.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                                ' The label takes field 0, and empty fields were already removed.
                                ' Each later field is added unless Val reads it as zero, so
                                ' "@T1|5|0|8" adds "5" and "8", and non-numeric text (Val 0) is
                                ' dropped too.
                                For i As Integer = 1 To fields.Length - 1
                                    If Val(fields(i).Trim) <> 0 Then
                                        cCombo.Items.Add(fields(i).Trim)
                                    End If
                                Next
                                populateComboThickness = True
                                Exit Do
                            End If
                        End If
                    Loop Until strTest Is Nothing
                End If
                r.Close()
            Catch ex As Exception
            End Try
        End If
    End Function
    ''' <summary>
    ''' Finds the first line that starts with "&gt;" and thickness dS. Returns the outer radius from
    ''' its second "|" field and the inner radius from the third, or outer minus dS when there is no
    ''' third field. Callers can tell a miss because both outputs stay -1.
    ''' </summary>
    Public Function GetSteelRoundRadiusUsingS(ByVal strFileData As String, _
                                              ByVal dS As Double, _
                                              ByRef dRI As Double, ByRef dRo As Double) As Boolean
        GetSteelRoundRadiusUsingS = False
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strFileData) Then
            Try
                Dim strTest As String
                Dim r As New System.IO.StreamReader(strFileData, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Dim strRiga As String = ""
                Dim b As Boolean = False
                ' The comma swap keeps the key in dot-decimal form under cultures that print
                ' "2,5", so dS 2.5 gives ">2.5". The test is a prefix, so dS 2 (">2") also matches
                ' a ">2.5" line that comes first.
                Dim curS As String = ">" & dS.ToString.Replace(",", ".")
                ' The -1 markers are set only when the file exists; otherwise the caller's values
                ' stay as they were.
                dRI = -1
                dRo = -1
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    strTest = r.ReadLine
                    If Not strTest Is Nothing Then
                        If strTest.StartsWith(curS) Then
                            strTest = strTest.Replace(Chr(9), " ")
                            fields = strTest.Split(separators, StringSplitOptions.None)
                            ' A matching line with no second field throws inside this Try; the
                            ' error is swallowed and the scan moves on to later lines.
                            Try
                                ' For ">2.5|10|7.5", dRo is 10 and dRI is 7.5; for ">2.5|10", dRI
                                ' becomes 10 - 2.5 = 7.5. Val skips the spaces left by the tab
                                ' replacement.
                                dRo = Val(fields(1))
                                If fields.Length > 2 Then
                                    dRI = Val(fields(2))
                                Else
                                    dRI = dRo - dS
                                End If
                                Exit Do
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                Loop Until strTest Is Nothing
                r.Close()
            Catch ex As Exception

            End Try
        End If
    End Function
    ''' <summary>
    ''' Returns the whole "|"-split row whose first column equals strCode, with the code at index 0,
    ''' and the unit of measure in effect for that row. iUnit starts as millimetres and each
    ''' "&lt;UNIT&gt;" line met before the match updates it, so the last such line above the row
    ''' wins.
    ''' </summary>
    Public Function GetComponentData(ByVal strPathFile As String, ByVal strCode As String, _
                                     ByRef iUnit As UnitUtils.ICUnit, ByRef strValues() As String) As Boolean
        'CALCOLO VOLUME E PESI DI DETTAGLIO
        iUnit = UnitUtils.ICUnit.MILLIMETERS
        GetComponentData = False
        If My.Computer.FileSystem.FileExists(strPathFile) Then
            Dim fields() As String
            Try
                Dim strTest As String
                Dim r As New System.IO.StreamReader(strPathFile, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    strTest = r.ReadLine
                    If Not strTest Is Nothing Then
                        If Not strTest.StartsWith("#") Then
                            If Not strTest.StartsWith("<UNIT>") Then
                                strTest = strTest.Replace(Chr(9), "")
                                fields = strTest.Split(separators, StringSplitOptions.None)
                                ' Only the field is trimmed, not strCode, and the comparison is
                                ' case-sensitive.
                                If fields(0).Trim = strCode Then
                                    ' The fields are returned as split, untrimmed.
                                    strValues = fields
                                    GetComponentData = True
                                    Exit Do
                                End If
                            Else
                                'Conversione unita' di misura
                                Dim Unit As String = strTest.Replace("<UNIT>", "")
                                ' Unit text that is not recognised leaves iUnit at its previous
                                ' value.
                                If Unit.Trim = "INCHES" Then
                                    iUnit = UnitUtils.ICUnit.INCHES
                                ElseIf Unit.Trim = "MILLIMETERS" Or Unit.Trim = "MM" Then
                                    iUnit = UnitUtils.ICUnit.MILLIMETERS
                                ElseIf Unit.Trim = "FEET" Then
                                    iUnit = UnitUtils.ICUnit.FEET
                                End If
                            End If
                        End If
                    End If
                Loop Until strTest Is Nothing
                r.Close()
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "IPROSteels - File Reading", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Returns the color of the row whose first "|" column equals strCode. The color is read from
    ''' the second column as "r,g,b" and packed with RGB; -1 means no row, no second column or an
    ''' unusable triple.
    ''' </summary>
    Public Function GetComponentColor(ByVal strPathFile As String, ByVal strCode As String) As Integer
        GetComponentColor = -1
        If My.Computer.FileSystem.FileExists(strPathFile) Then
            Dim fields() As String
            Try
                Dim strTest As String
                Dim r As New System.IO.StreamReader(strPathFile, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    strTest = r.ReadLine
                    If Not strTest Is Nothing Then
                        If Not strTest.StartsWith("#") Then
                            strTest = strTest.Replace(Chr(9), "")
                            fields = strTest.Split(separators, StringSplitOptions.None)
                            If fields(0).Trim = strCode Then
                                If fields.Length > 1 Then
                                    Dim arr() As Object
                                    arr = fields(1).Trim.Split(",")
                                    ' Components after the third are ignored; fewer than three
                                    ' leave -1.
                                    If arr.Length > 2 Then
                                        ' A failure while converting or packing the triple is
                                        ' swallowed and leaves -1.
                                        Try
                                            Dim r1 As Integer = Val(arr(0))
                                            Dim g1 As Integer = Val(arr(1))
                                            Dim b1 As Integer = Val(arr(2))
                                            ' Only the upper bound is clamped: "300,128,0" is
                                            ' treated as 255,128,0 and packs to 255 + 128*256 =
                                            ' 33023.
                                            If r1 > 255 Then r1 = 255
                                            If g1 > 255 Then g1 = 255
                                            If b1 > 255 Then b1 = 255
                                            GetComponentColor = RGB(r1, g1, b1)
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                                ' The first row with the code ends the search even when its color
                                ' could not be read.
                                Exit Do
                            End If
                        End If
                    End If
                Loop Until strTest Is Nothing
                r.Close()
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "IPROSteels - File Reading", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Returns the unit named by the first "&lt;UNIT&gt;" line. The default is millimetres when the
    ''' file is missing, has no such line or names an unknown unit.
    ''' </summary>
    Public Function GetUnitOfMeasure(ByVal strPathFile As String) As UnitUtils.ICUnit
        GetUnitOfMeasure = UnitUtils.ICUnit.MILLIMETERS
        If My.Computer.FileSystem.FileExists(strPathFile) Then
            Try
                Dim test As String
                Dim r As New System.IO.StreamReader(strPathFile, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    test = r.ReadLine
                    If Not test Is Nothing Then
                        If Not test.StartsWith("#") Then
                            ' The tag must begin the line exactly, in upper case and without
                            ' leading spaces.
                            If test.StartsWith("<UNIT>") Then
                                Dim Unit As String = test.Replace("<UNIT>", "")
                                If Unit.Trim = "INCHES" Then
                                    GetUnitOfMeasure = UnitUtils.ICUnit.INCHES
                                ElseIf Unit.Trim = "MILLIMETERS" Or Unit.Trim = "MM" Then
                                    GetUnitOfMeasure = UnitUtils.ICUnit.MILLIMETERS
                                ElseIf Unit.Trim = "FEET" Then
                                    GetUnitOfMeasure = UnitUtils.ICUnit.FEET
                                End If
                                ' Only the first tag counts, unlike GetComponentData, which keeps
                                ' updating the unit until its row is found.
                                Exit Do
                            End If
                        End If
                    End If
                Loop Until test Is Nothing
                r.Close()
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "IPROBearing - File Reading", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Lists the first tab-separated column of each non-comment line of Titles.dat in the Customs
    ''' subfolder of the preferences folder. Items read before an error stay in the combo.
    ''' </summary>
    Public Function populateGridComboWithCustomNames(ByVal cCombo As ComboBox) As Boolean
        cCombo.Items.Clear()
        populateGridComboWithCustomNames = Nothing
        Dim strFile As String = GetPrefsFolder() & "\Customs\Titles.dat"
        If My.Computer.FileSystem.FileExists(strFile) Then
            Try
                Dim test As String
                Dim r As New System.IO.StreamReader(strFile, System.Text.Encoding.Default)
                Dim separators() As Char = {ControlChars.Tab}
                Do
                    test = r.ReadLine
                    If Not test Is Nothing Then
                        If Not test.StartsWith("#") Then
                            Dim fields() As String
                            fields = test.Split(separators, StringSplitOptions.None)
                            ' Blank lines are not filtered and add an empty item; a line without a
                            ' tab is added whole.
                            cCombo.Items.Add(fields(0).Trim)
                        End If
                    End If
                Loop Until test Is Nothing
                r.Close()
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "IPROSteels - File Reading", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Fills the combo with each non-comment line, trimmed, of the file named after strTitle in the
    ''' same Customs folder that populateGridComboWithCustomNames reads. A read error keeps the
    ''' items added so far.
    ''' </summary>
    Public Sub populateComboItems(ByVal strTitle As String, ByVal cCombo As ComboBox)
        cCombo.Items.Clear()
        ' strTitle is used directly as a file name, so it must not contain characters that are
        ' invalid in paths.
        Dim strFile As String = GetPrefsFolder() & "\Customs\" & strTitle & ".dat"
        If My.Computer.FileSystem.FileExists(strFile) Then
            Try
                Dim test As String
                Dim r As New System.IO.StreamReader(strFile, System.Text.Encoding.Default)
                cCombo.Items.Clear()
                Do
                    test = r.ReadLine
                    If Not test Is Nothing Then
                        If Not test.StartsWith("#") Then
                            cCombo.Items.Add(test.Trim)
                        End If
                    End If
                Loop Until test Is Nothing
                r.Close()
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the density in the second "|" column of the row whose first column equals
    ''' strMaterial, and the third column in strTexture. This file is "|"-separated, unlike the ";"
    ''' layout read by GetMaterialInfo. The Double default Nothing makes 0 the result for a missing
    ''' file, an unknown material or a read error.
    ''' </summary>
    Public Function GetMaterialDensity(ByVal strPathMatFile As String, ByVal strMaterial As String, _
                                       ByRef strTexture As String) As Double
        GetMaterialDensity = Nothing
        Dim test As String
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strPathMatFile) Then
            Try
                Dim r As New System.IO.StreamReader(strPathMatFile, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    test = r.ReadLine
                    If test Is Nothing Then
                        Exit Do
                    Else
                        If test.StartsWith("#") = False Then
                            'Leggi variabile
                            fields = test.Split(separators, StringSplitOptions.None)
                            If fields.Length > 1 Then
                                If fields(0).Trim = strMaterial Then
                                    ' The comma becomes a dot because Val accepts only "." as the
                                    ' decimal point: "S235|7,85|steel.png" gives 7.85, and
                                    ' strTexture becomes "steel.png".
                                    GetMaterialDensity = Val(fields(1).Trim.Replace(",", "."))
                                    ' A row with only two fields leaves strTexture unchanged
                                    ' instead of failing the lookup.
                                    Try
                                        strTexture = fields(2).Trim
                                    Catch ex As Exception

                                    End Try
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Loop
                r.Close()
            Catch ex As Exception

            End Try
        End If
    End Function
    ''' <summary>
    ''' Returns the third "|" column of the row whose first column equals strMaterial, or "" when
    ''' there is no such row.
    ''' </summary>
    Public Function GetMaterialFiniture(ByVal strPathMatFile As String, ByVal strMaterial As String) As String
        GetMaterialFiniture = ""
        Dim test As String
        Dim fields() As String
        If My.Computer.FileSystem.FileExists(strPathMatFile) Then
            Try
                Dim r As New System.IO.StreamReader(strPathMatFile, System.Text.Encoding.Default)
                Dim separators() As Char = {"|"c}
                Do
                    'Verifica se si trova nella sezione dell'oggetto desiderato
                    test = r.ReadLine
                    If test Is Nothing Then
                        Exit Do
                    Else
                        If test.StartsWith("#") = False Then
                            'Leggi variabile
                            fields = test.Split(separators, StringSplitOptions.None)
                            If fields.Length > 1 Then
                                If fields(0).Trim = strMaterial Then
                                    ' A matching row with only two fields throws here, and the
                                    ' outer handler then returns "" as well.
                                    GetMaterialFiniture = fields(2).Trim
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                Loop
                r.Close()
            Catch ex As Exception

            End Try
        End If
    End Function
End Module
