' Lets the user choose the lateral steel settings for steel stairs (a steel type, a norm, a
' normative from that norm's INI library and a material) and keeps them in the registry under the
' IronPROXT-SteelStairs key. On Load the norm combo is filled and its first entry is selected.
' That selection cascades: the norm handler rebuilds the normative list, and the normative handler
' rebuilds the material list. The stored values are restored only after this. OK writes everything
' back, while Cancel closes without saving.
Imports System.IO
Public Class dlgSteelStairsSettings
    'dati specifici connessione
    Private m_iSteelType As Integer 'salvo e leggo da registro
    ''' <summary>
    ''' Filled only when the library data folder for the norm is empty and the
    ''' Norme\User\&lt;norm&gt;\ folder exists. Otherwise it stays empty, and an empty UserLibFolder
    ''' is saved.
    ''' </summary>
    Private m_strUserFolder As String 'se non va in user la cartella e' vuota, need di salvare

    Public Sub New()

        ' Imposto il linguaggio in base a quanto scelto dall'utente
        Utils.setActiveLanguage()

        'This call is required by the designer
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Exposes m_iSteelType to the caller. A value set before the dialog is shown is replaced by
    ''' GetSettings during Load.
    ''' </summary>
    Public Property SteelType() As Integer
        Get
            Return m_iSteelType
        End Get
        Set(ByVal Value As Integer)
            m_iSteelType = Value
        End Set
    End Property
    Private Sub dlgSteelStairsSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Failures in DPI image scaling are ignored so the dialog still opens.
        Try
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception
        End Try
        m_strUserFolder = ""
        ' Selecting index 0 fires ComboNorma_SelectedIndexChanged, which rebuilds the normative
        ' list and, through that list's handler, the material list before GetSettings restores
        ' anything. If no norms load, nothing is selected or restored.
        If (DataUtils.populateComboNorme(ComboNorma) = True) Then
            ComboNorma.SelectedIndex = 0
            populateComboMaterial()
            GetSettings()
        End If
    End Sub
    Private Sub GetSettings()
        ' Val turns the stored text into a number. A missing key yields the default 3.
        m_iSteelType = Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "SteelType", 3))
        Dim iIDNorma As Integer = Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "IDNorma", 0))
        Dim strNormativeName As String = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative", "")
        Dim strMatName As String = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Material", "")

        ' Only 3 maps to the first entry. Any other stored value, such as 7, selects the second
        ' entry, and the combo handler then sets m_iSteelType to 19 when the selection changes.
        If m_iSteelType = 3 Then
            ComboSteelType.SelectedIndex = 0
        Else
            ComboSteelType.SelectedIndex = 1
        End If

        Try
            ' An index past the end of the list throws and is swallowed, which leaves the norm
            ' chosen in Load.
            ComboNorma.SelectedIndex = iIDNorma
        Catch ex As Exception

        End Try
        ' Without a normative list (OK is disabled) there is nothing to restore.
        If ComboNormative.Items.Count = 0 Then Exit Sub
        If strNormativeName <> "" Then
            Dim lIndex As Integer = ComboNormative.FindString(strNormativeName)
            ' FindString returns -1 when nothing matches, so a match at index 0 and no match both
            ' end on entry 0. A match at index 2 selects entry 2.
            If lIndex > 0 Then
                ComboNormative.SelectedIndex = lIndex
            Else
                ComboNormative.SelectedIndex = 0
            End If
        Else
            ComboNormative.SelectedIndex = 0
        End If

        'Rileggo il materiale impostato
        Try
            If strMatName <> "" Then
                Dim lIndex As Integer = ComboMaterial.FindString(strMatName)
                If lIndex > 0 Then
                    ComboMaterial.SelectedIndex = lIndex
                Else
                    ComboMaterial.SelectedIndex = 0
                End If
            Else
                ComboMaterial.SelectedIndex = 0
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub SaveSettings()
        Try
            ' With no normative selected, normData is Nothing and reading Name throws. The catch
            ' then leaves SteelType and IDNorma already written and skips the remaining keys.
            Dim normData As NormativeData = ComboNormative.SelectedItem
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "SteelType", m_iSteelType)
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "IDNorma", ComboNorma.SelectedIndex)
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative", normData.Name)
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "DataFile", normData.FileDim)
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "UserLibFolder", m_strUserFolder)
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "Material", ComboMaterial.SelectedItem)
        Catch ex As Exception

        End Try
    End Sub

    ' Pulsante ANNULLA:
    Private Sub btnCancel_Click( _
    ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' Chiudo la finestra
        Me.Close()

    End Sub

    ' Pulsante OK
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The settings are written before DialogResult is set, so a caller that reads the registry
        ' after OK sees the new values.
        SaveSettings()
        ' Chiudo la finestra restituendo "OK"
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ' Cambio selezione nella combo della norma
    Private Sub ComboNorma_SelectedIndexChanged( _
    ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ComboNorma.SelectedIndexChanged

        Dim idNorma As Integer
        ' Reset on every norm change so that a user folder found for a previous norm is not saved
        ' for this one.
        m_strUserFolder = ""
        idNorma = ComboNorma.SelectedIndex

        ' Ricostruisco la combo delle normative
        populateComboNormative()

        'controllo se cartella user
        Dim strDataFolder As String = Utils.GetLibraryDataFolder(idNorma)
        Dim strIniFileName As String = Utils.GetLibraryINIFile(0)
        If strDataFolder <> "" Then
            If Not strDataFolder.EndsWith("\") Then
                strDataFolder += "\"
            End If
        Else
            'se cartella user vuota ricostruisco
            Dim strUser As String = Utils.GetNormeFolder() + "Norme\User\" & ComboNorma.SelectedItem & "\"
            If Directory.Exists(strUser) Then
                strDataFolder = strUser
                m_strUserFolder = strDataFolder
            End If
        End If
        Dim strINIFile As String = strDataFolder & strIniFileName

    End Sub

    Private Sub populateComboNormative()
        'controllo se cartella user
        Dim idNorma As Integer = ComboNorma.SelectedIndex
        Dim strDataFolder As String = Utils.GetLibraryDataFolder(idNorma)
        Dim strIniFileName As String = Utils.GetLibraryINIFile(0)
        If strDataFolder <> "" Then
            If Not strDataFolder.EndsWith("\") Then
                strDataFolder += "\"
            End If
        Else
            'se cartella user vuota ricostruisco
            Dim strUser As String = Utils.GetNormeFolder() + "Norme\User\" & ComboNorma.SelectedItem & "\"
            If Directory.Exists(strUser) Then
                strDataFolder = strUser
            End If
        End If
        Dim strINIFile As String = strDataFolder & strIniFileName

        ' The list is read from the INI file using m_iSteelType. OK is enabled only when DataUtils
        ' reports success, which keeps a normative available to SaveSettings in the normal flow.
        If (DataUtils.populateComboNormative(strINIFile, m_iSteelType, ComboNormative)) Then
            ComboNormative.SelectedIndex = 0
            btnOk.Enabled = True
        Else
            btnOk.Enabled = False
        End If
    End Sub
    Private Sub populateComboMaterial()
        Dim strMatPath As String = Utils.GetMaterialFolder()
        If Not strMatPath.EndsWith("\") Then
            strMatPath = strMatPath + "\"
        End If

        Dim normData As NormativeData = ComboNormative.SelectedItem
        ' Without a selected normative there is no material file name, so the material list is
        ' left unchanged.
        If normData Is Nothing Then Exit Sub
        Dim strMatFileName As String = strMatPath + normData.FileMat
        ' The material file is the normative's FileMat placed under the material folder.
        If (DataUtils.populateComboMisure(strMatFileName, ComboMaterial) = True) Then
            If ComboMaterial.Items.Count > 0 Then
                ComboMaterial.SelectedIndex = 0
            End If
        End If
    End Sub
    Private Sub ComboNormative_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboNormative.SelectedIndexChanged
        Dim normData As NormativeData = ComboNormative.SelectedItem
        Dim idNorma As Integer = ComboNorma.SelectedIndex
        Try
            'controllo se cartella user
            Dim strDataFolder As String = Utils.GetLibraryDataFolder(idNorma)
            If strDataFolder <> "" Then
                If Not strDataFolder.EndsWith("\") Then
                    strDataFolder += "\"
                End If
            Else
                'se cartella user vuota ricostruisco
                Dim strUser As String = Utils.GetNormeFolder() + "Norme\User\" & ComboNorma.SelectedItem & "\"
                If Directory.Exists(strUser) Then
                    strDataFolder = strUser
                End If
            End If
            Dim strCompFolder As String = Utils.GetLibraryCompFolder(0)
            If strCompFolder.StartsWith("\") Then
                strCompFolder = strCompFolder.Substring(1)
            End If

            ' If normData is Nothing, this line throws and the catch skips populateComboMaterial,
            ' so the material list is rebuilt only after an actual normative selection.
            Dim strName As String = strDataFolder & strCompFolder & normData.FileDim
            populateComboMaterial()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ComboSteelType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboSteelType.SelectedIndexChanged
        ' The first entry stores 3 and any other entry stores 19. The normative list is then
        ' rebuilt because it is read using this value.
        If ComboSteelType.SelectedIndex = 0 Then
            m_iSteelType = 3
        Else
            m_iSteelType = 19
        End If
        populateComboNormative()

    End Sub
End Class
