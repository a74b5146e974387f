' Stand-in for what the add-in's installer writes to the registry (Mono keeps the registry in files): the IronPROXT key
' and its Profil subkey, pointing at the data folder. Values are written only when missing.
Imports Microsoft.Win32

Namespace IronCADHost

    Public Module RegistryDefaults

        ''' <summary>
        ''' Writes HKCU\Software\Prirevo\IronPROXT (and its Profil subkey) as an installer would, for values not set yet.
        ''' </summary>
        Public Sub EnsureRegistryDefaults(ByVal dataDir As String)
            Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Prirevo\IronPROXT")
            Try
                SetIfMissing(key, "ApplDir", dataDir & "\App")
                SetIfMissing(key, "NormeDir", dataDir & "\Lib")
                SetIfMissing(key, "MaterialDir", dataDir & "\Materials\")
                SetIfMissing(key, "PrefsDir", dataDir & "\Prefs")
                SetIfMissing(key, "IPROLibraryDir", dataDir & "\Library\")
                SetIfMissing(key, "Language", "en-US")
            Finally
                key.Close()
            End Try

            Dim prof As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Prirevo\IronPROXT\Profil")
            Try
                SetIfMissing(prof, "Norme#0", "EN")
                SetIfMissing(prof, "Norme Dir#0", "EN")
                SetIfMissing(prof, "Norme#1", "DIN")
                SetIfMissing(prof, "Norme Dir#1", "DIN")
                SetIfMissing(prof, "Data#0", "\Profilati\")
                SetIfMissing(prof, "File INI#0", "Profilati.ini")
            Finally
                prof.Close()
            End Try
        End Sub

        Private Sub SetIfMissing(ByVal key As RegistryKey, ByVal strName As String, ByVal strValue As String)
            If key.GetValue(strName) Is Nothing Then key.SetValue(strName, strValue)
        End Sub

    End Module

End Namespace
