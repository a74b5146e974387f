Imports Microsoft.Win32

' The tests share the registry (Mono keeps it in files, which concurrent writes corrupt), the settings and the
' open forms: the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: points the registry values that an installer would write at the repository's data/ folder.
''' </summary>
Friend Module TestEnv
    Private m_strDataDir As String

    ''' <summary>The repository's data/ folder.</summary>
    Public ReadOnly Property DataDir As String
        Get
            If m_strDataDir Is Nothing Then
                Dim dir As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
                Do Until IO.Directory.Exists(IO.Path.Combine(dir.FullName, "data", "Lib"))
                    dir = dir.Parent
                Loop
                m_strDataDir = IO.Path.Combine(dir.FullName, "data")
                SetRegistry(m_strDataDir)
            End If
            Return m_strDataDir
        End Get
    End Property

    Private Sub SetRegistry(ByVal strData As String)
        Dim appKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\\Prirevo\\IronPROXT\\")
        appKey.SetValue("ApplDir", strData & "\App")
        appKey.SetValue("NormeDir", strData & "\Lib")
        appKey.SetValue("MaterialDir", strData & "\Materials\")
        appKey.SetValue("PrefsDir", strData & "\Prefs")
        appKey.SetValue("IPROLibraryDir", strData & "\Library\")
        appKey.SetValue("Language", "en-US")
        appKey.Close()
        Dim profKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\\Prirevo\\IronPROXT\\Profil\\")
        profKey.SetValue("Norme#0", "EN")
        profKey.SetValue("Norme Dir#0", "EN")
        profKey.SetValue("Norme#1", "DIN")
        profKey.SetValue("Norme Dir#1", "DIN")
        profKey.SetValue("Data#0", "\Profilati\")
        profKey.SetValue("File INI#0", "Profilati.ini")
        profKey.Close()
    End Sub
End Module
