Imports ICStandIn
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports Profilati

''' <summary>
''' New trim, new extend, mitre of three steels and quick trim (IPRONewTrimExtend and its dialogs).
''' </summary>
Public Class NewTrimTests
    Inherits SceneTest

    Public Sub New()
        For Each strKey In {"StartToll", "EndToll"}
            SaveSetting("IronPROXT-Steels", "Dialog", strKey, "0")
        Next
        SaveSetting("IronPROXT-Steels", "Dialog", "MinDistance", "3000")
    End Sub

#Region "Helpers"
    ''' <summary>Start and end of the steel's axis (page units, global), as the commands read them.</summary>
    Private Function Ends(ByVal part As ICNode) As Double()
        Dim cFaces As New IPROSteelSizeboxFaces(part)
        cFaces.CalculateBoundingBoxFaces()
        Return {cFaces.SteelStart.X, cFaces.SteelStart.Y, cFaces.SteelStart.Z, cFaces.SteelEnd.X, cFaces.SteelEnd.Y, cFaces.SteelEnd.Z}
    End Function

    Private Sub AssertPoint(ByVal dExpected As Double(), ByVal dActual As Double(), Optional ByVal iFrom As Integer = 0)
        For i As Integer = 0 To 2
            Assert.Equal(dExpected(i), dActual(iFrom + i), 1)
        Next
    End Sub

    Private Function Height(ByVal part As ICNode) As Double
        Return CDbl(part.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(1).Components(EyeShapeComponentTypes.triSizeBox).Item(1).Variable(EyeSizeboxComponentVariables.triHeight).Value)
    End Function

    ''' <summary>The history shapes named EndCut, with the end (number slot 2) each one is tagged with.</summary>
    Private Function Cuts(ByVal part As ICNode) As List(Of ICNode)
        Return CType(CType(part, IZElement).GetChildren(), Object()).Cast(Of ICNode)().Where(Function(n) n.Name = "EndCut").ToList()
    End Function

    Private Function CutEnd(ByVal cut As ICNode) As Integer
        Return CInt(cut.Components(EyeShapeComponentTypes.triVariable).Item(1).Variable(EyeVariableComponentVariables.triNumber, 2).Value)
    End Function

    ''' <summary>Origin (page units) and Z axis of a cut, global.</summary>
    Private Function CutPlane(ByVal cut As ICNode) As Double()
        Dim m As ZMathMatrix = CType(cut, IZSceneElement).GetTransformToGlobal()
        Dim o As New ZMathPoint
        o.TransformBy(m)
        Dim n As New ZMathVector With {.Z = 1}
        n.TransformBy(m)
        Return {o.X * 1000, o.Y * 1000, o.Z * 1000, n.X, n.Y, n.Z}
    End Function

    Private Function Wizard() As dlgSteelsNewTrimExtend
        Return Application.OpenForms.OfType(Of dlgSteelsNewTrimExtend)().SingleOrDefault()
    End Function

    Private Sub Click(ByVal dlg As Form, ByVal strButton As String)
        CType(dlg.Controls.Find(strButton, True)(0), Button).PerformClick()
    End Sub

    ''' <summary>The id of the face of the part whose global normal is (nx, ny, 0).</summary>
    Private Function FaceId(ByVal part As ICNode, ByVal nx As Double, ByVal ny As Double) As Integer
        Dim body As IZBody = CType(part, IZPart).GetBody()
        Return CType(body.GetFaceIds(), Object()).Cast(Of Integer)().First(
            Function(id)
                Dim pt As IZMathPoint = Nothing, nv As IZMathVector = Nothing
                CType(body, IZBodyFace).GetFaceMidInfo(id, pt, nv)
                nv.TransformBy(CType(part, IZSceneElement).GetTransformToGlobal())
                Return Math.Abs(nv.X - nx) < 0.000001 AndAlso Math.Abs(nv.Y - ny) < 0.000001 AndAlso Math.Abs(nv.Z) < 0.000001
            End Function)
    End Function

    Private Function Color(ByVal part As ICNode) As Integer
        Return CType(part, IZPart).SurfaceFinish.SurfaceColor
    End Function
#End Region

    <Fact>
    Public Sub NewTrimWizardTrimsTheSteelsToTheReference()
        ' A rises at 30 degrees in the XZ plane; the column R stands at x = 1200, its face at x = 1150.
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 60)
        Dim r As ICNode = NewSteel(2000, 1200, 0, 0)
        Dim iColor As Integer = Color(a)
        RunCommand("NewTrimSteels", False, False, a)
        Dim dlg As dlgSteelsNewTrimExtend = Wizard()
        Assert.Equal("Trim1", dlg.TabSelection.SelectedTab.Name)
        Assert.Equal(RGB(255, 0, 0), Color(a))
        Doc.Select(r)
        Click(dlg, "BtnSelRefTrim")
        Assert.Equal("Trim2", dlg.TabSelection.SelectedTab.Name)
        Assert.Equal(RGB(0, 255, 0), Color(r))
        dlg.txtEndToll.Text = "10"
        Click(dlg, "BtnConfirmTrim")
        Assert.Null(Wizard())
        Assert.Equal(iColor, Color(a))
        Assert.Equal(iColor, Color(r))
        Assert.Equal("10", GetSetting("IronPROXT-Steels", "Dialog", "EndToll"))
        ' The axis meets the face 1150 / cos 30 along it; the end tolerance takes 10 off, 1.5 x 100 is left for the cut.
        Dim dAxis As Double = 1150 / Math.Cos(Math.PI / 6)
        Assert.Equal(dAxis - 10 + 150, Height(a), 3)
        Dim cut As ICNode = Cuts(a).Single()
        Assert.Equal(1, CutEnd(cut))
        Dim p As Double() = CutPlane(cut)
        AssertPoint({(dAxis - 10) * Math.Cos(Math.PI / 6), 0, (dAxis - 10) / 2}, p)
        Assert.Equal(1.0, Math.Abs(p(3)), 6)
    End Sub

    <Fact>
    Public Sub NewTrimWizardTrimsTheSteelsToAPickedFace()
        ' Two steels along X at z = 0 and z = 300; the plate P's face toward them lies at x = 1175.
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim a2 As ICNode = NewSteel(1000, 0, 0, 300, 0, 1, 0, 90)
        Dim p As ICNode = NewSteel(2000, 1200, 0, -500, 0, 0, 1, 90)
        RunCommand("NewTrimSteels", False, False)
        Dim dlg As dlgSteelsNewTrimExtend = Wizard()
        Assert.Equal("Trim0", dlg.TabSelection.SelectedTab.Name)
        Doc.Select(a, a2)
        Click(dlg, "btnSelTrim")
        Assert.Equal("Trim1", dlg.TabSelection.SelectedTab.Name)
        dlg.ToggleOnlyFaces.Checked = True
        Assert.Equal(eZSelectionType.Z_SEL_FACE, Doc.SelectionMgr.SelectionFilterType)
        Doc.SelectFace(p, FaceId(p, -1, 0))
        Click(dlg, "BtnSelRefTrim")
        Click(dlg, "BtnConfirmTrim")
        Assert.Null(Wizard())
        Assert.Equal(eZSelectionType.Z_SEL_ANY, Doc.SelectionMgr.SelectionFilterType)
        Assert.Equal(1175.0, Height(a), 3)
        Assert.Equal(1175.0, Height(a2), 3)
    End Sub

    <Fact>
    Public Sub NewTrimWithoutTheWizard()
        Dim r As ICNode = NewSteel(2000, 1200, 0, -500)
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim b As ICNode = NewSteel(1000, 0, 0, 400, 0, 1, 0, 90)
        Dim c As ICNode = NewSteel(1000, 0, 0, 800, 0, 1, 0, 90)
        ' Right button on two steels: the first is trimmed to the second; on one steel: quick trim; Shift: quick trim.
        RunCommand("NewTrimSteels", True, False, a, r)
        RunCommand("NewTrimSteels", True, False, b)
        RunCommand("NewTrimSteels", False, True, c)
        Assert.Null(Wizard())
        For Each s In {a, b, c}
            Assert.Equal(1150.0, Height(s), 3)
            Assert.Empty(Cuts(s))
        Next
        Assert.Equal(2000.0, Height(r), 3)
    End Sub

    <Fact>
    Public Sub NewExtendMitresTwoSteelsWithTheRightButton()
        ' A runs along X to x = 1000 (50 wide in the XY plane), B along Y from (1200, 0) (100 wide).
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim b As ICNode = NewSteel(1000, 1200, 0, 0, 1, 0, 0, -90)
        RunCommand("NewExtendSteels", True, False, a, b)
        Assert.Null(Wizard())
        ' Both run on past the crossing of the axes by twice the larger section size, 200.
        Assert.Equal(1400.0, Height(a), 3)
        Assert.Equal(1200.0, Height(b), 3)
        AssertPoint({1200, -200, 0}, Ends(b))
        Assert.Equal("1400", CType(a, IZElement).CustomPropMgr_.GetValueByName("Length"))
        ' One cut plane for both, through the crossing and the outer and inner corners (1250, -25) and (1150, 25).
        Dim pa As Double() = CutPlane(Cuts(a).Single())
        Dim pb As Double() = CutPlane(Cuts(b).Single())
        AssertPoint({1200, 0, 0}, pa)
        AssertPoint({1200, 0, 0}, pb)
        Dim n As Double() = {1 / Math.Sqrt(5), 2 / Math.Sqrt(5), 0}
        Assert.Equal(1.0, Math.Abs(pa(3) * n(0) + pa(4) * n(1)), 6)
        ' Each steel keeps the other side of the plane.
        AssertPoint({-pa(3), -pa(4), -pa(5)}, pb, 3)
        Assert.Equal({1, 0}, {CutEnd(Cuts(a)(0)), CutEnd(Cuts(b)(0))})
        ' The connectors of the cut ends are gone.
        Assert.Equal({"IPROSteels_N", "IPROSteels_N (B1)", "IPROSteels_N (B2)", "IPROSteels_N (B3)", "IPROSteels_N (B4)"}, Connectors(a))
        Assert.Equal({"IPROSteels_N", "IPROSteels_N (T1)", "IPROSteels_N (T2)", "IPROSteels_N (T3)", "IPROSteels_N (T4)"}, Connectors(b))
    End Sub

    <Fact>
    Public Sub MitreOfTwoTubesCutsOnTheBisector()
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90, "CHS 48.3")
        Dim b As ICNode = NewSteel(1000, 1200, 0, 0, 1, 0, 0, -90, "CHS 48.3")
        RunCommand("NewExtendSteels", True, False, a, b)
        Dim pa As Double() = CutPlane(Cuts(a).Single())
        AssertPoint({1200, 0, 0}, pa)
        Assert.Equal(1.0, Math.Abs(pa(3) + pa(4)) / Math.Sqrt(2), 6)
        AssertPoint({-pa(3), -pa(4), -pa(5)}, CutPlane(Cuts(b).Single()), 3)
    End Sub

    <Fact>
    Public Sub NewExtendWizardTrimsToASteelOrExtendsToAFace()
        Dim r As ICNode = NewSteel(2000, 1200, 0, -500)
        ' The face of F is turned by 30 degrees about Z: its outer face lies 50 off the axis at (1200, 0).
        Dim f As ICNode = NewSteel(2000, 1200, 0, 1000, 0, 0, 1, 30)
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim b As ICNode = NewSteel(1000, 0, 0, 1500, 0, 1, 0, 90)
        ' One steel selected: the dialog asks for the reference; a steel leads to the join options.
        RunCommand("NewExtendSteels", False, False, a)
        Dim dlg As dlgSteelsNewTrimExtend = Wizard()
        Assert.Equal("Extend1", dlg.TabSelection.SelectedTab.Name)
        Doc.Select(r)
        Click(dlg, "BtnNextExtType")
        Assert.Equal("Extend2", dlg.TabSelection.SelectedTab.Name)
        dlg.CheckCutSelected.Checked = True
        Click(dlg, "btnConfirmExtend")
        Assert.Null(Wizard())
        Assert.Equal(1150.0, Height(a), 3)
        Assert.Equal(2000.0, Height(r), 3)
        ' Nothing selected: first the steel, then a planar face.
        RunCommand("NewExtendSteels", False, False)
        dlg = Wizard()
        Assert.Equal("Extend0", dlg.TabSelection.SelectedTab.Name)
        Doc.Select(b)
        Click(dlg, "BtnNextToExtend")
        Assert.Equal("Extend1", dlg.TabSelection.SelectedTab.Name)
        Doc.SelectFace(f, FaceId(f, -Math.Cos(Math.PI / 6), -0.5))
        Click(dlg, "BtnNextExtType")
        Assert.Equal("Extend3", dlg.TabSelection.SelectedTab.Name)
        Click(dlg, "BtnConfirmExtendToFace")
        Assert.Null(Wizard())
        ' The axis meets the face's plane at x = 1200 - 50 / cos 30; at 150 degrees the end is cut, 1.5 x 100 past it.
        Dim dHit As Double = 1200 - 50 / Math.Cos(Math.PI / 6)
        Assert.Equal(dHit + 150, Height(b), 3)
        Dim p As Double() = CutPlane(Cuts(b).Single())
        AssertPoint({dHit, 0, 1500}, p)
        AssertPoint({-Math.Cos(Math.PI / 6), -0.5, 0}, p, 3)
    End Sub

    <Fact>
    Public Sub MitreOfThreeSteelsCutsEachPair()
        ' Three steels along X, Y and Z whose axes meet at the origin.
        Dim s1 As ICNode = NewSteel(1000, 200, 0, 0, 0, 1, 0, 90)
        Dim s2 As ICNode = NewSteel(1000, 0, 200, 0, 1, 0, 0, -90)
        Dim s3 As ICNode = NewSteel(1000, 0, 0, 200)
        Dim strMessage As String = MessageOf(Sub() RunCommand("MiterExtendSteels", False, False, s1, s2))
        Assert.Contains(Profilati.My.Resources.SN_SELECTION3MITER, strMessage)
        Assert.Empty(Cuts(s1))
        RunCommand("MiterExtendSteels", False, False, s1, s2, s3)
        For Each s In {s1, s2, s3}
            Dim colCuts As List(Of ICNode) = Cuts(s)
            Assert.Equal(2, colCuts.Count)
            Assert.All(colCuts, Sub(c) Assert.Equal(0, CutEnd(c)))
            Assert.All(colCuts, Sub(c) AssertPoint({0, 0, 0}, CutPlane(c)))
            ' Each starts 200 before the corner, as long as the steel is wide.
            Assert.Equal(1400.0, Height(s), 3)
        Next
    End Sub

    <Fact>
    Public Sub QuickTrimReachesTheNearestSteelInReachAtEachEnd()
        ' Q runs along X from 0 to 1000; columns stand with faces at x = -150 and x = 1250, and a tube crosses Q at x = 600.
        Dim q As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim colLeft As ICNode = NewSteel(2000, -200, 0, -1000)
        Dim colRight As ICNode = NewSteel(2000, 1300, 0, -1000)
        Dim m As ICNode = NewSteel(1000, 600, -500, 0, 1, 0, 0, -90, "CHS 48.3")
        ' The right button asks for the settings first; they are saved and used: a reach of 300 from each end.
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim dlg As dlgQuickTrimSetting = Application.OpenForms.OfType(Of dlgQuickTrimSetting)().SingleOrDefault()
                                 If dlg Is Nothing OrElse Not dlg.Visible Then Exit Sub
                                 tmr.Stop()
                                 dlg.txtMinLen.Text = "300"
                                 dlg.txtStartToll.Text = "5"
                                 Click(dlg, "BtnConfirmTrim")
                             End Sub
        tmr.Start()
        RunCommand("QuickTrimSteels", True, False, q)
        tmr.Dispose()
        Assert.Equal("300", GetSetting("IronPROXT-Steels", "Dialog", "MinDistance"))
        ' The crossing tube lies 376 from the end, out of reach; the start stops 5 short of its column.
        AssertPoint({-145, 0, 0}, Ends(q))
        AssertPoint({1250, 0, 0}, Ends(q), 3)
        Assert.Equal(1395.0, Height(q), 3)
        ' Out of reach of both columns, a steel stays as it is.
        SaveSetting("IronPROXT-Steels", "Dialog", "MinDistance", "100")
        Dim q2 As ICNode = NewSteel(1000, 0, 0, 500, 0, 1, 0, 90)
        RunCommand("QuickTrimElement", False, False, q2)
        AssertPoint({0, 0, 500}, Ends(q2))
        AssertPoint({1000, 0, 500}, Ends(q2), 3)
    End Sub

    <Fact>
    Public Sub TrimmingTheStartMovesThePartAndKeepsTheEndCut()
        Dim q As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim colLeft As ICNode = NewSteel(2000, -200, 0, -1000)
        ' Turned by 30 degrees, the right column shows Q a face at x = 1250 whose normal is 120 degrees off Q's axis.
        Dim colRight As ICNode = NewSteel(2000, 1300, 0, -1000, 0, 0, 1, 30)
        RunCommand("NewTrimSteels", True, False, q, colRight)
        Assert.Equal(1250.0 + 150.0, Height(q), 3)
        Dim pEnd As Double() = CutPlane(Cuts(q).Single())
        AssertPoint({1250, 0, 0}, pEnd)
        AssertPoint({-0.5, Math.Sqrt(3) / 2, 0}, pEnd, 3)
        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", "5")
        RunCommand("NewTrimSteels", True, False, q, colLeft)
        ' The start stops 5 short of the face at x = -150: the part moves there and grows; the end and its cut stay.
        Dim x As Double, y As Double, z As Double
        Utils.GetShapePosition(q, x, y, z)
        Assert.Equal({-145.0, 0.0, 0.0}, {Math.Round(x, 6), Math.Round(y, 6), Math.Round(z, 6)})
        Assert.Equal(1400.0 + 145.0, Height(q), 3)
        AssertPoint({-145, 0, 0}, Ends(q))
        AssertPoint({1400, 0, 0}, Ends(q), 3)
        Assert.Equal(pEnd.Select(Function(d) Math.Round(d, 6)), CutPlane(Cuts(q).Single()).Select(Function(d) Math.Round(d, 6)))
    End Sub

    <Fact>
    Public Sub CuttingTheStartAndThenTheEndRemovesTheConnectorsOfBothEnds()
        Dim q As ICNode = NewSteel(1000, 0, 0, 0, 0, 1, 0, 90)
        Dim colLeft As ICNode = NewSteel(2000, -200, 0, -1000, 0, 0, 1, 30)
        Dim colRight As ICNode = NewSteel(2000, 1300, 0, -1000, 0, 0, 1, 30)
        RunCommand("NewTrimSteels", True, False, q, colLeft)
        Assert.Equal({"IPROSteels_N", "IPROSteels_N (T1)", "IPROSteels_N (T2)", "IPROSteels_N (T3)", "IPROSteels_N (T4)"}, Connectors(q))
        RunCommand("NewTrimSteels", True, False, q, colRight)
        Assert.Equal(2, Cuts(q).Count)
        Assert.Empty(Connectors(q))
    End Sub

    <Fact>
    Public Sub TrimToAnHEIPNOrUPEShapesTheEndToItsSection()
        ' The columns carry their section parameters from when the steel was built.
        Dim cols As ICNode() = {NewSteel(2000, 1200, 0, -500, strCode:="HE 100 A"), NewSteel(2000, 1200, 1000, -500, strCode:="IPN 100"),
                                NewSteel(2000, 1200, 2000, -500, 0, 0, 1, 180, "UPE 120")}
        ' B and H of each section: the cut is H + 20 high.
        Dim dSizes As Double(,) = {{100, 96}, {50, 100}, {60, 120}}
        For i As Integer = 0 To 2
            Dim s As ICNode = NewSteel(1000, 0, 1000 * i, 0, 0, 1, 0, 90)
            RunCommand("NewTrimSteels", True, False, s, cols(i))
            Dim cut As ICNode = Cuts(s).Single()
            Assert.Equal(1, CutEnd(cut))
            Dim sb As Object = cut.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
            Assert.Equal({dSizes(i, 0), dSizes(i, 1) + 20, 2000.0}, {CDbl(sb.Variable(EyeSizeboxComponentVariables.triLength).Value),
                         CDbl(sb.Variable(EyeSizeboxComponentVariables.triWidth).Value), CDbl(sb.Variable(EyeSizeboxComponentVariables.triHeight).Value)})
            Assert.Equal(CInt(EyeShapeOperationTypes.triSubtract), CInt(cut.Components(EyeShapeComponentTypes.triSweep).Item(1).Variable(EyeSolidComponentVariables.triOperationType).Value))
            ' The cut stands where the column's section stands.
            Dim mCut As ZMathMatrix = CType(cut, IZSceneElement).GetPositionTransform()
            mCut.MultiplyBy(CType(s, IZSceneElement).GetTransformToGlobal())
            Dim mCol As ZMathMatrix = CType(cols(i).Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(1), IZSceneElement).GetPositionTransform()
            mCol.MultiplyBy(CType(cols(i), IZSceneElement).GetTransformToGlobal())
            Assert.True(mCut.IsEqual(mCol, 0.000001), mCut.ToString() & " / " & mCol.ToString())
        Next
    End Sub

End Class
