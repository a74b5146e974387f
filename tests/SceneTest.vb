Imports ICStandIn
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports Profilati

''' <summary>
''' Base of the tests that work in a scene: a host frame, the IronCAD stand-in on its handle and its document. The
''' settings named to the constructor are deleted first; the forms a test leaves open are disposed after it.
''' </summary>
Public MustInherit Class SceneTest
    Implements IDisposable

    ''' <summary>The families NewSteel knows, by the first word of the code: their steel type.</summary>
    Private Shared ReadOnly m_dicFamilies As New Dictionary(Of String, Integer) From {
        {"HE", 1}, {"IPN", 2}, {"UPN", 3}, {"L", 4}, {"T", 5}, {"TR", 6}, {"CHS", 7}, {"RHS", 8}, {"RD", 11}, {"UPE", 19}}

    Protected ReadOnly m_frmHost As New Form()
    Protected ReadOnly m_cApp As ICApplication
    ''' <summary>The code NewSteel builds when it is given none.</summary>
    Protected m_strSteelCode As String = "RHS 100x50"

    ''' <summary>Points the registry at data/, starts the stand-in and deletes the settings of the applications named.</summary>
    Protected Sub New(ByVal ParamArray strApps As String())
        Dim strData As String = TestEnv.DataDir
        m_cApp = New ICApplication(m_frmHost.Handle.ToInt32())
        For Each strApp In strApps
            Try
                DeleteSetting(strApp)
            Catch ex As ArgumentException
            End Try
        Next
    End Sub

    ''' <summary>Disposes the forms left open but the host, then the host.</summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot m_frmHost).ToList()
            f.Dispose()
        Next
        m_frmHost.Dispose()
    End Sub

    Protected ReadOnly Property Doc As ICDocument
        Get
            Return m_cApp.Document
        End Get
    End Property

    ''' <summary>
    ''' A steel of the EN library made as the steel dialog makes it: dLen long from (x, y, z) along local Z, turned by dAngle
    ''' about (rx, ry, rz), in parent (the scene when Nothing). The type and the data file follow the code (m_strSteelCode
    ''' when Nothing); the thickness is 4 from the hollow sections (type 7) on and 0 before them unless dThickness is given.
    ''' setUp sets what else the test wants on the steel before it is made.
    ''' </summary>
    Protected Function NewSteel(ByVal dLen As Double, Optional ByVal x As Double = 0, Optional ByVal y As Double = 0, Optional ByVal z As Double = 0,
                                Optional ByVal rx As Double = 0, Optional ByVal ry As Double = 0, Optional ByVal rz As Double = 1, Optional ByVal dAngle As Double = 0,
                                Optional ByVal strCode As String = Nothing, Optional ByVal parent As ICNode = Nothing, Optional ByVal dThickness As Double = -1,
                                Optional ByVal bConnectors As Boolean = True, Optional ByVal strNormative As String = "EN",
                                Optional ByVal setUp As Action(Of IPROSteels) = Nothing) As ICNode
        If strCode Is Nothing Then strCode = m_strSteelCode
        Dim strFamily As String = strCode.Split(" "c)(0)
        Dim iType As Integer = m_dicFamilies(strFamily)
        Dim cSteel As New IPROSteels With {.IDTypeComponent = iType, .IDNormativa = 0, .FileData = If(strFamily = "TR", "TArr", strFamily) & ".dat",
            .FileMaterial = "Steel.mat", .Code = strCode, .Thickness = If(dThickness >= 0, dThickness, If(iType >= 7, 4, 0)), .Material = "S235",
            .Normative = strNormative, .Length = dLen, .CreateConnectors = bConnectors}
        If setUp IsNot Nothing Then setUp(cSteel)
        Dim cPlacement As New Placement With {.Parent = If(parent, Doc.shape), .AngleRotation = dAngle}
        cPlacement.VecPosition.SetPosition(x, y, z)
        cPlacement.VecRotation.SetPosition(rx, ry, rz)
        Return CType(cSteel.Create(cPlacement), ICNode)
    End Function

    ''' <summary>Runs a command of the commands' start on the selection, as the host's "run" does (right button, Shift).</summary>
    Protected Sub RunCommand(ByVal strCommand As String, ByVal bRight As Boolean, ByVal bShift As Boolean, ByVal ParamArray sel As ICNode())
        Doc.Select(sel)
        GetType(IPROCommands).GetMethod(strCommand).Invoke(New IPROCommands, New Object() {m_cApp, Doc, Doc.SelectedItems(EyeSelectedItemsTypes.triShape), bRight, bShift})
    End Sub
End Class
