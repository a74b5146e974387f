' Stand-in for the maker's IPROMain library: IPROLic, the licence check. It refuses on every path; nothing makes it accept.
Namespace IPROMain

    ''' <summary>
    ''' Licence check. There is no licence here: VerifyIronCADAddInLicense always answers
    ''' LICENSETYPE_NOTISSUED and verifyLicense always returns the key it hands back, so every
    ''' caller's test fails. No setting, file, variable or call changes that.
    ''' </summary>
    Public Class IPROLic

        ''' <summary>
        ''' Every name the callers use, each with its own value.
        ''' </summary>
        Public Enum LicenseAddinType
            LICENSETYPE_NOTISSUED = 0
            LICENSETYPE_TEMPORARY = 1
            LICENSETYPE_PERMANENT = 2
            IRONCADADDIN = 3
            ICADDINVALID = 4
            IPROLIC_IRONCADADDIN_FROMIRONPRO_STEELS = 5
            IPROLIC_IRONCADADDIN_FROMIRONPRO_DRILLPUNCHBEND = 6
            ENUM_ST_IronCAD = 7
            ENUM_ST_IronCADTrial = 8
            LICENSE_IRONPROXT = 9
            LICENSE_IRONPROEX = 10
            LicensePlugin = 11
            TrialVersion = 12
        End Enum

        Private m_bSilentMode As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal objApp As Object)
        End Sub

        ''' <summary>
        ''' Messages go to the console only; nothing modal is shown.
        ''' </summary>
        Public Property SilentMode() As Boolean
            Get
                Return m_bSilentMode
            End Get
            Set(ByVal value As Boolean)
                m_bSilentMode = value
            End Set
        End Property

        ''' <summary>
        ''' The add-in runs inside the CAD host, so the host's licence is asked.
        ''' </summary>
        Public Function IsIronCADAddinVersion() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Always LICENSETYPE_NOTISSUED, which no caller accepts.
        ''' </summary>
        Public Function VerifyIronCADAddInLicense(ByVal objApp As Object) As LicenseAddinType
            Report("add-in licence not issued")
            Return LicenseAddinType.LICENSETYPE_NOTISSUED
        End Function

        ''' <summary>
        ''' Sets the key to 0 and returns 0: the difference callers test is never 15061985.
        ''' </summary>
        Public Function verifyLicense(ByVal strPath As String, Optional ByVal strCode As String = "", Optional ByRef lKey As Long = 0) As Long
            lKey = 0
            Report("no licence file accepted")
            Return lKey
        End Function

        Public Sub showInformations(ByVal strPath As String, ByVal strTitle As String, ByVal strVersion As String)
            Console.WriteLine(strTitle & " " & strVersion & ": not licensed.")
        End Sub

        Private Sub Report(ByVal strText As String)
            If Not m_bSilentMode Then Console.WriteLine("Licence: " & strText & ".")
        End Sub

    End Class

End Namespace
