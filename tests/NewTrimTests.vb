Imports ICStandIn
Imports interop.ICApiIronCAD
Imports Profilati

Public Class NewTrimTests

    Private ReadOnly m_cApp As New ICApplication()

    Private ReadOnly Property Doc As ICDocument
        Get
            Return m_cApp.Document
        End Get
    End Property

    Private Function NewSteel(ByVal dLen As Double, ByVal x As Double, ByVal y As Double, ByVal z As Double, Optional ByVal rx As Double = 0, Optional ByVal ry As Double = 0, Optional ByVal rz As Double = 1, Optional ByVal dAngle As Double = 0) As ICNode
        Dim s As String = TestEnv.DataDir
        Dim c As New IPROSteels
        c.IDTypeComponent = 8
        c.IDNormativa = 0
        c.FileData = "RHS.dat"
        c.FileMaterial = "Steel.mat"
        c.Code = "RHS 100x50"
        c.Thickness = 4
        c.Material = "S235"
        c.Length = dLen
        Dim p As New Placement With {.Parent = Doc.shape}
        p.VecPosition.SetPosition(x, y, z)
        p.VecRotation.SetPosition(rx, ry, rz)
        p.AngleRotation = dAngle
        Return CType(c.Create(p), ICNode)
    End Function

    <Fact>
    Public Sub Scratch()
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim b As ICNode = NewSteel(1000, 1200, 0, 0, 1, 0, 0, -90)
        IO.File.WriteAllText("/tmp/issue9/out/before.txt", Doc.ListText())
        Doc.Select(a, b)
        Dim cmd As New IPROCommands
        cmd.NewExtendSteels(m_cApp, Doc, Doc.SelectedItems(), True, False)
        IO.File.WriteAllText("/tmp/issue9/out/after.txt", Doc.ListText())
    End Sub
End Class
