' Lets the user choose the library folders for eight kinds of steel-stair parts: laterals, steps,
' landings, assembled railings, railings, intermediate rails, handrails and kick strips. On load,
' each folder is read from its own value under a per-user registry key. When that value is empty
' or missing, the path falls back to the library folder value plus a fixed SteelStairs subfolder.
' The browse buttons all share one folder picker that writes into the matching text box. Apply
' checks that every box names an existing directory, ends each path with a backslash, writes all
' eight values back and closes the dialog with OK.
Imports Microsoft.Win32
Imports System.IO
Imports CX_ICAOCommon


Public Class dlgSteelStairsDir
    Public Sub New()

        ' This runs before InitializeComponent, so whatever it sets is already in place when the
        ' designer code builds the controls.
        Utils.setActiveLanguage()
        ' La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub

    Private Sub dlgSteelStairsDir_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A failure to rescale images is ignored so the dialog still opens.
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception

        End Try
        ' Apply stays disabled unless the registry key below is found. This means Apply never runs
        ' when there is no key to write into.
        btnApply.Enabled = False
        Try

            Dim currentUser As Microsoft.Win32.RegistryKey
            currentUser = My.Computer.Registry.CurrentUser
            Dim regKey As Microsoft.Win32.RegistryKey

            Dim strSubKey As String
            strSubKey = "Software\\Prirevo\\IronPROXT\\"

            ' The key is opened read-only, because loading only reads values.
            regKey = currentUser.OpenSubKey(strSubKey)
            Using regKey

            ' A missing key returns Nothing, so all eight boxes keep their designer text and Apply
            ' stays disabled.
            If Not regKey Is Nothing Then
                'Leggo valore
                Dim strLatDir As String
                strLatDir = CStr(regKey.GetValue("IPROSteelLateralDir"))
                ' A missing value also passes this test, because VB string comparison treats
                ' Nothing as equal to "". For example, with IPROLibraryDir = "C:\Lib\", the
                ' fallback is "C:\Lib\SteelStairs\Laterals\". The library value is used as stored,
                ' so it must already end with a backslash for the join to form a valid path.
                If strLatDir = "" Then
                    strLatDir = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\Laterals\"))
                End If
                txtLateralFolder.Text = strLatDir
                Dim strSteps As String
                strSteps = CStr(regKey.GetValue("IPROSteelStepDir"))
                If strSteps = "" Then
                    strSteps = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\Steps\"))
                End If
                txtStepsFolder.Text = strSteps
                Dim strLand As String
                strLand = CStr(regKey.GetValue("IPROSteelLandingDir"))
                If strLand = "" Then
                    strLand = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\Landings\"))
                End If
                txtLandingFolder.Text = strLand

                Dim strAssRail As String
                strAssRail = CStr(regKey.GetValue("IPROSteelAssRailingDir"))
                If strAssRail = "" Then
                    strAssRail = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\AssRailings\"))
                End If
                txtAssRailingFolder.Text = strAssRail

                Dim strRailing As String
                strRailing = CStr(regKey.GetValue("IPROSteelRailingDir"))
                If strRailing = "" Then
                    strRailing = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\Railings\"))
                End If
                txtRailingFolder.Text = strRailing
                Dim strInterRails As String
                strInterRails = CStr(regKey.GetValue("IPROSteelInterRailsDir"))
                If strInterRails = "" Then
                    strInterRails = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\IntermediateRails\"))
                End If
                txtInteRailFolder.Text = strInterRails
                Dim strHandrail As String
                strHandrail = CStr(regKey.GetValue("IPROSteelHandrailDir"))
                If strHandrail = "" Then
                    strHandrail = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\Handrails\"))
                End If
                txtHandrailFolder.Text = strHandrail
                Dim strKickStrips As String
                strKickStrips = CStr(regKey.GetValue("IPROSteelKickStripDir"))
                If strKickStrips = "" Then
                    strKickStrips = CStr(regKey.GetValue("IPROLibraryDir") & ("SteelStairs\KickStrips\"))
                End If
                txtKickStripsFolder.Text = strKickStrips
                ' This is reached only after all eight boxes are filled. An exception partway
                ' through skips it, and Apply stays disabled.
                btnApply.Enabled = True

            End If
            End Using

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnLateralFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLateralFolder.Click
        SelectFolder(txtLateralFolder)
    End Sub

    Private Sub btnStepsFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStepsFolder.Click
        SelectFolder(txtStepsFolder)
    End Sub

    Private Sub btnLandingFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLandingFolder.Click
        SelectFolder(txtLandingFolder)
    End Sub

    Private Sub btnAssRailingFolder_Click(sender As Object, e As EventArgs) Handles btnAssRailingFolder.Click
        SelectFolder(txtAssRailingFolder)
    End Sub

    Private Sub btnRailingFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRailingFolder.Click
        SelectFolder(txtRailingFolder)
    End Sub

    Private Sub btnInterRailFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInterRailFolder.Click
        SelectFolder(txtInteRailFolder)
    End Sub

    Private Sub btnHandrailFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHandrailFolder.Click
        SelectFolder(txtHandrailFolder)
    End Sub

    Private Sub btnKickStripsFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnKickStripsFolder.Click
        SelectFolder(txtKickStripsFolder)
    End Sub

    ''' <summary>
    ''' Validation runs in on-screen order and stops at the first bad field, which gets focus.
    ''' Nothing is written to the registry unless all eight fields pass.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Try

            If Not VerifySettingString(txtLateralFolder.Text) Then
                txtLateralFolder.Focus()
                Exit Sub
            End If

            If Not VerifySettingString(txtStepsFolder.Text) Then
                txtStepsFolder.Focus()
                Exit Sub
            End If
            If Not VerifySettingString(txtLandingFolder.Text) Then
                txtLandingFolder.Focus()
                Exit Sub
            End If
            If Not VerifySettingString(txtAssRailingFolder.Text) Then
                txtAssRailingFolder.Focus()
                Exit Sub
            End If

            If Not VerifySettingString(txtRailingFolder.Text) Then
                txtRailingFolder.Focus()
                Exit Sub
            End If
            If Not VerifySettingString(txtInteRailFolder.Text) Then
                txtInteRailFolder.Focus()
                Exit Sub
            End If

            If Not VerifySettingString(txtHandrailFolder.Text) Then
                txtHandrailFolder.Focus()
                Exit Sub
            End If

            If Not VerifySettingString(txtKickStripsFolder.Text) Then
                txtKickStripsFolder.Focus()
                Exit Sub
            End If

            ' A trailing backslash is added so stored paths have the same form as the load
            ' fallbacks. Callers can then append a file name directly, and SelectFolder opens at
            ' the folder itself.
            If Not txtLateralFolder.Text.EndsWith("\") Then
                txtLateralFolder.Text &= "\"
            End If

            If Not txtStepsFolder.Text.EndsWith("\") Then
                txtStepsFolder.Text &= "\"
            End If

            If Not txtLandingFolder.Text.EndsWith("\") Then
                txtLandingFolder.Text &= "\"
            End If

            If Not txtAssRailingFolder.Text.EndsWith("\") Then
                txtAssRailingFolder.Text &= "\"
            End If

            If Not txtRailingFolder.Text.EndsWith("\") Then
                txtRailingFolder.Text &= "\"
            End If
            If Not txtInteRailFolder.Text.EndsWith("\") Then
                txtInteRailFolder.Text &= "\"
            End If
            If Not txtHandrailFolder.Text.EndsWith("\") Then
                txtHandrailFolder.Text &= "\"
            End If
            If Not txtKickStripsFolder.Text.EndsWith("\") Then
                txtKickStripsFolder.Text &= "\"
            End If

            Dim regKey As Microsoft.Win32.RegistryKey
            ' The key is opened writable this time. Load only enables Apply when this key exists,
            ' so it is expected to be present here.
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\", True)
            Using regKey
            regKey.SetValue("IPROSteelLateralDir", txtLateralFolder.Text)
            regKey.SetValue("IPROSteelStepDir", txtStepsFolder.Text)
            regKey.SetValue("IPROSteelLandingDir", txtLandingFolder.Text)
            regKey.SetValue("IPROSteelAssRailingDir", txtAssRailingFolder.Text)
            regKey.SetValue("IPROSteelRailingDir", txtRailingFolder.Text)
            regKey.SetValue("IPROSteelInterRailsDir", txtInteRailFolder.Text)
            regKey.SetValue("IPROSteelHandrailDir", txtHandrailFolder.Text)
            regKey.SetValue("IPROSteelKickStripDir", txtKickStripsFolder.Text)
            End Using

            ' The dialog closes only after all eight values are saved. Any exception above is
            ' swallowed and leaves the dialog open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only for a non-empty string naming an existing directory. A path to a file, an
    ''' empty string, or a folder that does not exist all give False.
    ''' </summary>
    Private Function VerifySettingString(ByVal strValue As String) As Boolean
        Dim blnValide As Boolean = False
        If strValue <> "" Then
            If Directory.Exists(strValue) Then
                blnValide = True
            Else

            End If
        Else

        End If
        Return blnValide
    End Function
    ''' <summary>
    ''' Shared by all eight browse buttons. It writes the chosen folder into the given box, and
    ''' Cancel leaves the box unchanged.
    ''' </summary>
    Private Sub SelectFolder(ByVal cText As System.Windows.Forms.TextBox)

        Dim foldBrows As New FolderBrowserDialog()
        foldBrows.Description = My.Resources.SN_SELECT_FOLDER
        foldBrows.ShowNewFolderButton = True
        Dim strDir As String = cText.Text
        Try
            ' Path.GetDirectoryName strips the last segment. "C:\Lib\Steps\" gives "C:\Lib\Steps",
            ' so the picker opens on the folder itself, but "C:\Lib\Steps" without a trailing
            ' backslash gives "C:\Lib", its parent. If the current text cannot be parsed, the
            ' error is ignored and the picker keeps its default start.
            foldBrows.SelectedPath = Path.GetDirectoryName(strDir) & "\"
        Catch ex As Exception

        End Try
        If foldBrows.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The backslash is appended here too, so a picked folder matches the form Apply
            ' stores.
            cText.Text = foldBrows.SelectedPath & "\"
        End If

    End Sub
End Class
