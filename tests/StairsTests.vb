Imports System.Windows.Forms
Imports ICStandIn
Imports interop.ICApiIronCAD
Imports Profilati

Public Class StairsTests
    Implements IDisposable

    Private ReadOnly m_frame As New Form()
    Private ReadOnly m_cApp As ICApplication

    Public Sub New()
        Dim s As String = TestEnv.DataDir
        m_cApp = New ICApplication(m_frame.Handle.ToInt32())
        For Each kv In {"SteelType|3", "IDNorma|0", "Normative|EN 10279", "DataFile|UPN.dat", "UserLibFolder|", "Material|S235"}
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", kv.Split("|"c)(0), kv.Split("|"c)(1))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f IsNot m_frame Then f.Dispose()
        Next
        m_frame.Dispose()
    End Sub

    Private ReadOnly Property Doc As ICDocument
        Get
            Return m_cApp.Document
        End Get
    End Property

    <Fact>
    Public Sub Explore()
        Dim strItem As String = IO.Path.Combine(TestEnv.DataDir, "Catalog", "SteelStairs.ics")
        Dim shape As ICNode = Doc.Drop(strItem)
        Console.WriteLine(Doc.LastMessage)
        Console.WriteLine(Doc.ListText())
        Dim ass As ICNode = Doc.LoadFile(strItem)(0)
        Doc.Select(ass)
        Dim st As New IPROSteelStairs
        st.PlaceDroppedStair(ass, Doc.MakeHook(Nothing, 0, 0, 0), m_cApp, True)
        Dim dlg As dlgSteelStairs = Application.OpenForms.OfType(Of dlgSteelStairs)().First()
        dlg.Activate()
        Application.DoEvents()
        Console.WriteLine("active=" & (Form.ActiveForm Is dlg) & " vis=" & dlg.Visible)
        Console.WriteLine(st.GetStairLength() & " " & st.IsMatrixPositionChanged() & " " & st.GetStairHeight() & " " & st.GetStairAngle() & " " & st.GetStairWidth() & " " & st.GetNumberOfSteps() & " " & st.GetRealClimb())
        dlg.GetType().GetMethod("dlgSteelStairActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, {Nothing, Nothing})
        Console.WriteLine(dlg.txtLength.Text & " " & dlg.txtHeight.Text & " " & dlg.txtWidth.Text & " " & dlg.txtAngle.Text & " steps " & dlg.txtSteps.Text & " meas " & dlg.ComboMeasure.Text)
        dlg.btnApply.PerformClick()
        dlg.btnOk.PerformClick()
        Console.WriteLine("open forms " & Application.OpenForms.Count & " children " & CType(ass, IZElement).GetChildren().Length)
        Doc.Select(ass)
        Dim st2 As New IPROSteelStairs
        st2.EditStair(ass, m_cApp)
        Dim dlg2 As dlgSteelStairs = Application.OpenForms.OfType(Of dlgSteelStairs)().First()
        dlg2.GetType().GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg2, {EventArgs.Empty})
        Console.WriteLine(dlg2.txtLength.Text & " " & dlg2.txtHeight.Text & " " & dlg2.txtWidth.Text & " " & dlg2.txtAngle.Text & " steps " & dlg2.txtSteps.Text & " meas " & dlg2.ComboMeasure.Text & " pl " & dlg2.ComboPlacement.SelectedIndex & " landing " & dlg2.ToggleLanding.Checked & " tri " & dlg2.btnTriBall.Visible)
        dlg2.txtHeight.Text = "2000"
        dlg2.GetType().GetMethod("txtHeight_Validating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg2, {Nothing, New System.ComponentModel.CancelEventArgs()})
        dlg2.btnApply.PerformClick()
        dlg2.btnCancel.PerformClick()
        Console.WriteLine(Doc.ListText())
    End Sub
End Class
