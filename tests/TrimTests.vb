Imports ICStandIn
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports Profilati

''' <summary>
''' The trim, cut-and-trim, extend/join and cut-at-a-point commands, started as IronCAD's toolbar starts them
''' (IPROCommands) or dropped from the catalogue, on RHS 100x50 steels the add-in builds. The commands read their
''' tolerances and dialog places under "IronPROXT-Steels", which other tests touch too: hence the collection.
''' </summary>
<Collection("IronPROXT-Steels settings")>
Public Class TrimTests
    Inherits SceneTest

    Private ReadOnly m_cmd As New IPROCommands

    Public Sub New()
        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", "0")
        SaveSetting("IronPROXT-Steels", "Dialog", "EndToll", "0")
    End Sub

    ''' <summary>The page's selection of shapes, as the toolbar hands it to a command.</summary>
    Private Function Sel() As Object
        Return Doc.SelectedItems(EyeSelectedItemsTypes.triShape)
    End Function

    ''' <summary>An RHS 100x50x4 made as the steel dialog makes it, without connectors or norm (axis along its Z, section
    ''' centred on it), placed and turned.</summary>
    Private Function Rhs(ByVal dLen As Double, ByVal x As Double, ByVal y As Double, ByVal z As Double, Optional ByVal rx As Double = 0, Optional ByVal ry As Double = 0, Optional ByVal rz As Double = 1, Optional ByVal dAngle As Double = 0) As ICNode
        Return NewSteel(dLen, x, y, z, rx, ry, rz, dAngle, "RHS 100x50", bConnectors:=False, strNormative:=Nothing)
    End Function

    ''' <summary>A steel along +X from x0 (at y, z).</summary>
    Private Function AlongX(ByVal dLen As Double, ByVal x0 As Double, ByVal y As Double, Optional ByVal z As Double = 0) As ICNode
        Return Rhs(dLen, x0, y, z, 0, 1, 0, 90)
    End Function

    ''' <summary>A steel along +Y from y0 (at x).</summary>
    Private Function AlongY(ByVal dLen As Double, ByVal x As Double, ByVal y0 As Double) As ICNode
        Return Rhs(dLen, x, y0, 0, 1, 0, 0, -90)
    End Function

    Private Shared Function History(ByVal part As ICNode) As List(Of Object)
        Dim h As Object = part.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes
        Return Enumerable.Range(1, CInt(h.Count)).Select(Function(i) h.Item(i)).ToList()
    End Function

    ''' <summary>The part's position X, Y, Z, then its profile extrude's Z and height.</summary>
    Private Shared Function Placing(ByVal part As ICNode) As Double()
        Dim p As Object = part.Components(EyeShapeComponentTypes.triPosition).Item(1)
        Dim e As Object = History(part)(0)
        Dim v As Double() = {p.Variable(0).Value, p.Variable(1).Value, p.Variable(2).Value, e.Components(EyeShapeComponentTypes.triPosition).Item(1).Variable(2).Value,
                             e.Components(EyeShapeComponentTypes.triSizeBox).Item(1).Variable(EyeSizeboxComponentVariables.triHeight).Value}
        Return v.Select(Function(d) Math.Round(d, 6)).ToArray()
    End Function

    ''' <summary>The subtractive end cuts of a part, as "tag end@z" (its variables and its place along the part's Z).</summary>
    Private Shared Function EndCuts(ByVal part As ICNode) As String()
        Return History(part).Where(Function(s) s.name = "EndCut").Select(Function(s)
                    Dim v As Object = s.Components(EyeShapeComponentTypes.triVariable).Item(1)
                    Assert.Equal(EyeShapeOperationTypes.triSubtract, CInt(s.Components(EyeShapeComponentTypes.triSweep).Item(1).Variable(EyeSolidComponentVariables.triOperationType).Value))
                    Return CStr(v.Variable(EyeVariableComponentVariables.triName, 1).Value) & " " & CStr(v.Variable(EyeVariableComponentVariables.triNumber, 2).Value) & "@" &
                           Math.Round(CDbl(s.Components(EyeShapeComponentTypes.triPosition).Item(1).Variable(2).Value), 6)
                End Function).ToArray()
    End Function

    ''' <summary>The global direction a cut removes material towards: its Z, turned over when its profile is reversed.</summary>
    Private Shared Function CutSide(ByVal cut As ICNode) As Double()
        Dim d As Double() = CType(CType(cut, IZSceneElement).GetTransformToGlobal().Data, Double())
        Dim prof As Object = cut.Components(EyeShapeComponentTypes.triProfile).Item(1).Profile.Components(EyeShapeComponentTypes.triPosition).Item(1)
        Dim s As Double = If(Math.Abs(CDbl(prof.Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Value)) > 90, -1, 1)
        Return {Math.Round(s * d(8), 6), Math.Round(s * d(9), 6), Math.Round(s * d(10), 6)}
    End Function

    Private Function Dlg(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Single()
    End Function

    ''' <summary>Selects, enables Next as the dialog does when it sees a selection, and presses it.</summary>
    Private Sub PickAndNext(ByVal btnNext As Button, ByVal ParamArray elems As ICNode())
        Doc.Select(elems)
        btnNext.Enabled = True
        btnNext.PerformClick()
    End Sub

#Region "Jobs"
    <Fact>
    Public Sub TrimQuickPathCutsTheSteelBetweenTwoReferencesLessTheTolerances()
        ' References across x = 0 and x = 1000 (faces at 50 and 950), the steel from -200 to 1300.
        Dim r1 As ICNode = Rhs(2000, 0, 0, 0, 1, 0, 0, 90)
        Dim r2 As ICNode = Rhs(2000, 1000, 0, 0, 1, 0, 0, 90)
        Dim m As ICNode = AlongX(1500, -200, -1000)
        ' Attached by an expression: the trim detaches it first (DetachSteel, 1 by default).
        Dim pc As Object = m.Components(EyeShapeComponentTypes.triPosition).Item(1)
        pc.Variable(EyePositionAndAnchorComponentVariables.triX).Expression = "FRAME(Parent\" & r1.SystemName & "\Attachpt1;0)"
        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", "5")
        SaveSetting("IronPROXT-Steels", "Dialog", "EndToll", "10")
        Doc.Select(r1, r2, m)
        m_cmd.TrimSteels(m_cApp, Doc, Sel(), True, False)
        ' 55 to 940, and the section width (50) beyond each end, which the end cuts on the faces take off.
        Assert.Equal({55.0, -1000, 0, -50, 885 + 100}, Placing(m))
        Assert.Equal("", CStr(pc.Variable(EyePositionAndAnchorComponentVariables.triX).Expression))
        Assert.Equal({"EndTaperCut 0@0", "EndTaperCut 1@885"}, EndCuts(m))
        Assert.Equal({-1.0, 0, 0}, CutSide(CType(History(m)(1), ICNode)))
        Assert.Equal({1.0, 0, 0}, CutSide(CType(History(m)(2), ICNode)))
        Assert.Equal("985", CStr(m.CustomPropMgr_.GetValueByName("Length")))
        ' The references are not touched.
        Assert.Equal({0.0, 0, 0, 0, 2000}, Placing(r1))
    End Sub

    <Fact>
    Public Sub TrimWithTooFewSteelsOpensTheWizardWhichExtendsToOneReference()
        Dim r1 As ICNode = Rhs(2000, 0, 0, 0, 1, 0, 0, 90)
        ' The steel's end is the one near the reference; its axis passes 20 above the reference's (skew lines).
        Dim m As ICNode = AlongX(500, -800, -1000, 20)
        Dim finish As Object = m.Components(EyeShapeComponentTypes.triShapeFinish).Item(1).SurfaceFinish
        Dim iColor As Integer = finish.SurfaceColor
        Doc.Select(m)
        m_cmd.TrimSteels(m_cApp, Doc, Sel(), True, False)
        Assert.Equal({-800.0, -1000, 20, 0, 500}, Placing(m))
        Dim d As dlgSteelsTrim = Dlg(Of dlgSteelsTrim)()
        ' A pick without steels is refused with the message.
        Assert.Equal(Global.Profilati.My.Resources.Resources.SN_NOVALIDSELECTION_2, MessageOf(Sub() PickAndNext(d.btnNext)))
        PickAndNext(d.btnNext, r1)
        PickAndNext(d.btnNext, m)
        Assert.Equal(RGB(255, 0, 0), CInt(finish.SurfaceColor))
        d.btnOk.PerformClick()
        ' Up to the face at x = -50, plus the section width for the end cut there.
        Assert.Equal({-800.0, -1000, 20, 0, 750 + 50}, Placing(m))
        Assert.Equal({"EndTaperCut 1@750"}, EndCuts(m))
        Assert.Equal(iColor, CInt(finish.SurfaceColor))
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelsTrim)())
    End Sub

    <Fact>
    Public Sub TrimQuickPathOnHESteelsKeepsOneEndCutPerEnd()
        ' HE steels: the reference's own section is the cutter at the steel's end.
        Dim r1 As ICNode = NewSteel(2000, 0, 0, 0, 1, 0, 0, 90, "HE 100 A", bConnectors:=False, strNormative:=Nothing)
        Dim m As ICNode = NewSteel(500, -800, -1000, 0, 0, 1, 0, 90, "HE 100 A", bConnectors:=False, strNormative:=Nothing)
        Doc.Select(r1, m)
        m_cmd.TrimSteels(m_cApp, Doc, Sel(), True, False)
        Assert.Equal({"EndCut 1@800"}, EndCuts(m))
        ' The reference moved and the trim run again: the old cut goes, the new one takes its place.
        Utils.SetShapePosition(r1, 200, 0, 0)
        Doc.Select(r1, m)
        m_cmd.TrimSteels(m_cApp, Doc, Sel(), True, False)
        Assert.Equal({"EndCut 1@1000"}, EndCuts(m))
        ' Trimmed between a second reference and r1: still one cut at each end.
        Dim r2 As ICNode = NewSteel(2000, -600, 0, 0, 1, 0, 0, 90, "HE 100 A", bConnectors:=False, strNormative:=Nothing)
        Doc.Select(r2, r1, m)
        m_cmd.TrimSteels(m_cApp, Doc, Sel(), True, False)
        Assert.Equal({"EndCut 0@-2.5", "EndCut 1@797.5"}, EndCuts(m))
    End Sub

    <Fact>
    Public Sub CutAndTrimQuickPathSplitsTheSteelAtTheReference()
        Dim r1 As ICNode = Rhs(2000, 0, 0, 0, 1, 0, 0, 90)
        Dim m As ICNode = AlongX(1500, -500, -1000)
        ' This one stops short of the reference: it is only extended to it.
        Dim m2 As ICNode = AlongX(300, 200, -1500)
        Doc.Select(r1, m, m2)
        m_cmd.CutAndTrimSteels(m_cApp, Doc, Sel(), True, False)
        Dim parts As ICNode() = Doc.TopElements.ToArray()
        Assert.Equal(4, parts.Length)
        Assert.DoesNotContain(m, parts)
        ' The start piece up to the face at -50 (its end cut there), the end piece from the face at 50.
        Assert.Equal({-500.0, -1000, 0, 0, 500}, Placing(parts(2)))
        Assert.Equal({"EndTaperCut 1@450"}, EndCuts(parts(2)))
        Assert.Equal({50.0, -1000, 0, -50, 1000}, Placing(parts(3)))
        Assert.Equal({"EndTaperCut 0@0"}, EndCuts(parts(3)))
        Assert.Equal({50.0, -1500, 0, -50, 450 + 50}, Placing(m2))
    End Sub

    <Fact>
    Public Sub CutAndTrimWizardSplitsThePickedSteels()
        Dim r1 As ICNode = Rhs(2000, 0, 0, 0, 1, 0, 0, 90)
        Dim m As ICNode = AlongX(1000, -300, -1000)
        Doc.Select()
        m_cmd.CutAndTrimSteels(m_cApp, Doc, Sel(), False, False)
        Dim d As dlgSteelsCutAndTrim = Dlg(Of dlgSteelsCutAndTrim)()
        ' Step one asks for the cutting steel and keeps it as the reference; step two for the steels to cut.
        Assert.Equal(Profilati.My.Resources.SN_SELECTION_CUTTING, d.lblInfo.Text)
        PickAndNext(d.btnNext, r1)
        Assert.Equal(Profilati.My.Resources.SN_SELECTION_TOCUT, d.lblInfo.Text)
        PickAndNext(d.btnNext, m, r1)
        d.btnOk.PerformClick()
        Dim parts As ICNode() = Doc.TopElements.ToArray()
        Assert.Equal(3, parts.Length)
        Assert.Equal({-300.0, -1000, 0, 0, 300}, Placing(parts(1)))
        Assert.Equal({50.0, -1000, 0, -50, 700}, Placing(parts(2)))
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelsCutAndTrim)())
    End Sub

    <Fact>
    Public Sub ExtendQuickPathMitresTwoSteels()
        Dim s1 As ICNode = AlongX(1000, 0, 0)
        Dim s2 As ICNode = AlongY(1000, 0, 0)
        Doc.Select(s1, s2)
        m_cmd.ExtendSteels(m_cApp, Doc, Sel(), True, False)
        ' Both run past the joint by 1.3 times the section width, cut on the plane x = y, each on its own side.
        Assert.Equal({0.0, 0, 0, -65, 1065}, Placing(s1))
        Assert.Equal({0.0, 0, 0, -65, 1065}, Placing(s2))
        Dim h As Double = Math.Round(Math.Sqrt(0.5), 6)
        Assert.Equal({-h, h, 0}, CutSide(CType(History(s1)(1), ICNode)))
        Assert.Equal({h, -h, 0}, CutSide(CType(History(s2)(1), ICNode)))
        Assert.Equal("1065", CStr(s1.CustomPropMgr_.GetValueByName("Length")))
    End Sub

    <Fact>
    Public Sub ExtendWizardExtendsSteelsToAPickedFace()
        Dim s1 As ICNode = Rhs(1000, 0, 0, 0)
        Dim s2 As ICNode = Rhs(1000, 500, 0, 0)
        ' Parallel to the face: it has no crossing with its plane and stays as it is.
        Dim s3 As ICNode = AlongX(300, 0, 300, 1200)
        Dim plate As ICNode = CType(Doc.CreatePart(), ICNode)
        Utils.SetShapePosition(plate, -200, -200, 1500)
        CType(plate, IZSizeBox).Length = 1.0 : CType(plate, IZSizeBox).Width = 0.4 : CType(plate, IZSizeBox).Height = 0.02
        Doc.Select(s1)
        m_cmd.ExtendSteels(m_cApp, Doc, Sel(), False, False)
        Dim d As dlgSteelsExtend = Dlg(Of dlgSteelsExtend)()
        PickAndNext(d.btnNext, s1, s2, s3)
        ' The plate's bottom face (normal -Z, at z = 1500).
        Doc.Select()
        Doc.SelectFace(plate, 1)
        d.btnNext.Enabled = True
        d.btnNext.PerformClick()
        Assert.True(d.btnOk.Visible)
        d.btnOk.PerformClick()
        For Each s In {s1, s2}
            Assert.Equal({0.0, 1500 + 50}, Placing(s).Skip(3).ToArray())
            Assert.Equal({"EndTaperCut 1@1500"}, EndCuts(s))
            Assert.Equal({0.0, 0, 1}, CutSide(CType(History(s)(1), ICNode)))
        Next
        Assert.Equal({0.0, 300, 1200, 0, 300}, Placing(s3))
    End Sub

    <Fact>
    Public Sub ExtendWizardJoinsSteelTwoToSteelOne()
        Dim s1 As ICNode = AlongX(1000, 0, 0)
        Dim s2 As ICNode = AlongY(800, 500, 200)
        Doc.Select()
        m_cmd.ExtendSteels(m_cApp, Doc, Sel(), False, False)
        Dim d As dlgSteelsExtend = Dlg(Of dlgSteelsExtend)()
        PickAndNext(d.btnNext, s1)
        PickAndNext(d.btnNext, s2)
        Assert.True(d.ComboJoin.Visible)
        d.ComboJoin.SelectedIndex = 1
        d.btnOk.PerformClick()
        ' Steel 2 comes down to steel 1's face at y = 25; steel 1 stays.
        Assert.Equal({500.0, 25, 0, -50, 975 + 50}, Placing(s2))
        Assert.Equal({"EndTaperCut 0@0"}, EndCuts(s2))
        Assert.Equal({0.0, 0, 0, 0, 1000}, Placing(s1))
    End Sub

    <Fact>
    Public Sub CutCatalogueItemSplitsTheSteelAndMovesTheNeighbourToItsPiece()
        Dim s1 As ICNode = AlongX(1000, 0, 500)
        ' A post at the steel's end, placed by an expression on the steel's end attach point.
        Dim post As ICNode = Rhs(1000, 1050, 500, -500)
        Dim pc As Object = post.Components(EyeShapeComponentTypes.triPosition).Item(1)
        pc.Variable(EyePositionAndAnchorComponentVariables.triX).Expression = "FRAME(Parent\" & s1.SystemName & "\Attachpt2;0)"
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "Cut.ics"), s1, 400, 500, 0)
        Dim parts As ICNode() = Doc.TopElements.ToArray()
        Assert.Equal(3, parts.Length)
        Assert.DoesNotContain(s1, parts)
        Assert.Equal({0.0, 500, 0, 0, 400}, Placing(parts(1)))
        Assert.Equal({400.0, 500, 0, 0, 600}, Placing(parts(2)))
        Assert.Equal("FRAME(Parent\" & parts(2).SystemName & "\Attachpt2;0)", CStr(pc.Variable(EyePositionAndAnchorComponentVariables.triX).Expression))
    End Sub
#End Region

#Region "Rules"
    <Fact>
    Public Sub ParallelSteelsHaveNoIntersectionToJoinAt()
        Dim s1 As ICNode = AlongX(1000, 0, 0)
        Dim s2 As ICNode = AlongX(1000, 0, 300)
        Doc.Select(s1, s2)
        Assert.Equal(Global.Profilati.My.Resources.Resources.SN_INTERSECTION_NOT_FOUND, MessageOf(Sub() m_cmd.ExtendSteels(m_cApp, Doc, Sel(), True, False)))
        Assert.Equal({0.0, 300, 0, 0, 1000}, Placing(s2))
        Assert.Single(History(s1))
    End Sub
#End Region

End Class
