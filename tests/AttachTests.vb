Imports ICStandIn
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports Profilati

''' <summary>
''' Attach within a tolerance, remove attachments, place along a wire or a 2D profile, replace the steels of a type.
''' </summary>
Public Class AttachTests
    Inherits SceneTest

    Public Sub New()
        m_strSteelCode = "HE 100 A"
    End Sub

#Region "Helpers"
    Private Function Ctl(ByVal frm As Form, ByVal strName As String) As Control
        Return frm.Controls.Find(strName, True)(0)
    End Function

    Private Function OpenDialog(ByVal strName As String) As Form
        Return Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Name = strName)
    End Function

    ''' <summary>Runs AttachSteels and answers its modal dialog with the distance text, then OK.</summary>
    Private Sub RunAttach(ByVal strDistance As String, ByVal ParamArray sel As ICNode())
        Dim t As New Timer With {.Interval = 20}
        AddHandler t.Tick, Sub()
                               Dim dlg As Form = OpenDialog("dlgTollAttach")
                               If dlg Is Nothing OrElse Not dlg.Visible Then Exit Sub
                               t.Stop()
                               Ctl(dlg, "txtMinDistValue").Text = strDistance
                               CType(Ctl(dlg, "btnOk"), Button).PerformClick()
                           End Sub
        t.Start()
        RunCommand("AttachSteels", False, False, sel)
        t.Dispose()
    End Sub

    ''' <summary>Drops the steel item on a wire or profile at a point as the drop handler does past its licence check,
    ''' then in the steel dialog: the length of the edge, place along, OK. Settings left by other runs are cleared first.</summary>
    Private Sub DropSteelAlong(ByVal wire As ICNode, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Dim strData As String = TestEnv.DataDir
        Try : DeleteSetting("IronPROXT-Steels", "Steels") : Catch ex As Exception : End Try
        Dim shape As ICNode = Doc.LoadFile(IO.Path.Combine(strData, "Catalog", "Steel.ics"))(0)
        Call New IPROSteels().PlaceDroppedSteel(shape, Doc.MakeHook(wire, x, y, z), False)
        Dim dlg As Form = OpenDialog("dlgSteels")
        Assert.True(Ctl(dlg, "TogglePlaceAlongWire").Visible)
        CType(Ctl(dlg, "TogglePlaceAlongWire"), CheckBox).Checked = True
        CType(Ctl(dlg, "btnCalcLen"), Button).PerformClick()
        CType(Ctl(dlg, "btnOk"), Button).PerformClick()
    End Sub

    Private Function Vec(ByVal n As ICNode, ByVal x As Double, ByVal y As Double, ByVal z As Double, Optional ByVal bPoint As Boolean = False) As Double()
        Dim m As IZMathMatrix = CType(n, IZSceneElement).GetTransformToGlobal()
        If bPoint Then
            Dim p As New ZMathPoint With {.X = x, .Y = y, .Z = z}
            p.TransformBy(m)
            Return {Math.Round(p.X, 6), Math.Round(p.Y, 6), Math.Round(p.Z, 6)}
        End If
        Dim v As New ZMathVector With {.X = x, .Y = y, .Z = z}
        v.TransformBy(m)
        Return {Math.Round(v.X, 6), Math.Round(v.Y, 6), Math.Round(v.Z, 6)}
    End Function

    Private Function StartConnector(ByVal n As ICNode) As Double()
        Dim p As ZMathPoint = CType(n, IZConnectorMgr).GetConnectorPositionByIndex(0)
        Return Vec(n, p.X, p.Y, p.Z, True)
    End Function

    Private Function PosVar(ByVal n As ICNode, ByVal iVar As EyePositionAndAnchorComponentVariables) As Object
        Return n.Components(EyeShapeComponentTypes.triPosition).Item(1).Variable(iVar)
    End Function

    ''' <summary>The profile extrude's size box: length, width, height and its Z position in the part.</summary>
    Private Function Extrude(ByVal n As ICNode) As Double()
        Dim ext As Object = n.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(1)
        Dim sb As Object = ext.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        Dim dZ As Double = ext.Components(EyeShapeComponentTypes.triPosition).Item(1).Variable(EyePositionAndAnchorComponentVariables.triZ).Value
        Return {Math.Round(CDbl(sb.Variable(EyeSizeboxComponentVariables.triLength).Value), 3), Math.Round(CDbl(sb.Variable(EyeSizeboxComponentVariables.triWidth).Value), 3),
                Math.Round(CDbl(sb.Variable(EyeSizeboxComponentVariables.triHeight).Value), 3), Math.Round(dZ, 3)}
    End Function

    Private Function Steels(ByVal wire As ICNode) As List(Of ICNode)
        Return Doc.TopElements.Where(Function(n) n IsNot wire).ToList()
    End Function
#End Region

#Region "Attach and remove"
    <Fact>
    Public Sub AttachSteelsMovesTheNearestSameWayConnectorsTogether()
        Dim a As ICNode = NewSteel(1000, 0, 0, 0)
        Dim b As ICNode = NewSteel(1000, 150, 0, 0)
        Dim c As ICNode = NewSteel(1000, 600, 0, 0)
        Dim dStartB As Double() = StartConnector(b)
        ' Text reads as 0 as the dialog leaves it: only coincident connectors would attach.
        RunAttach("abc", a, b, c)
        Assert.Equal(dStartB, StartConnector(b))
        ' 150 between all the like connectors of A and B: the first pair (the starts) is attached and B turns onto A's
        ' line, below it; C is 600 away from A and far from the moved B.
        RunAttach("200", a, b, c)
        Assert.Contains("attached " & b.Name & " #" & b.Id, Doc.ListText())
        Assert.Equal({0.0, 0.0, -1.0}, Vec(b, 0, 0, 1))
        Assert.NotEqual(dStartB, StartConnector(b))
        Assert.Equal({0.6, 0.0, 0.0}, Vec(c, 0, 0, 0, True))
        Assert.DoesNotContain("attached " & c.Name & " #" & c.Id, Doc.ListText())
    End Sub

    <Fact>
    Public Sub AttachToleranceIsInclusiveAndWantsConnectorsPointingTheSameWay()
        Dim a As ICNode = NewSteel(1000, 0, 0, 0)
        Dim b As ICNode = NewSteel(1000, 150, 0, 0)
        Dim cMgr As New IPROAttachmentsMgr
        Assert.Equal(0, cMgr.SetAttachmentExpressions(New Object() {a, b}, 149.9))
        Assert.Equal({0.15, 0.0, 0.0}, Vec(b, 0, 0, 0, True))
        Assert.Equal(1, cMgr.SetAttachmentExpressions(New Object() {a, b}, 150))
        ' End to start: the end and start connectors meet but point against each other.
        Dim c As ICNode = NewSteel(1000, 0, 3000, 0)
        Dim d As ICNode = NewSteel(500, 0, 3000, 1000)
        Assert.Equal(0, New IPROAttachmentsMgr().SetAttachmentExpressions(New Object() {c, d}, 10))
        Assert.Equal(0, New IPROAttachmentsMgr().SetAttachmentExpressions(New Object() {}, 10))
    End Sub

    <Fact>
    Public Sub RemoveAttachmentsClearsTheSteelAndTheNeighboursThatPointAtIt()
        Dim a As ICNode = NewSteel(1000, 0, 0, 0)
        Dim b As ICNode = NewSteel(500, 0, 0, 1000)
        Dim c As ICNode = NewSteel(500, 0, 0, -500)
        Dim d As ICNode = NewSteel(500, 3000, 0, 0)
        PosVar(a, EyePositionAndAnchorComponentVariables.triY).Expression = "0"
        PosVar(b, EyePositionAndAnchorComponentVariables.triX).Expression = "FRAME(Parent\" & a.SystemName & "\IPROSteels_N)"
        PosVar(b, EyePositionAndAnchorComponentVariables.triZ).Expression = "1000"
        PosVar(c, EyePositionAndAnchorComponentVariables.triX).Expression = "FRAME(Parent\" & d.SystemName & ")"
        PosVar(d, EyePositionAndAnchorComponentVariables.triX).Expression = "FRAME(Parent\" & a.SystemName & ")"
        RunCommand("RemoveAttachments", False, False, a)
        Assert.Equal("", PosVar(a, EyePositionAndAnchorComponentVariables.triY).Expression)
        Assert.Equal("", PosVar(b, EyePositionAndAnchorComponentVariables.triX).Expression)
        Assert.Equal("", PosVar(b, EyePositionAndAnchorComponentVariables.triZ).Expression)
        Assert.Equal({0.0, 0.0, 1.0}, Vec(b, 0, 0, 0, True))
        ' C touches A but points at D; D points at A but is not on A's line.
        Assert.StartsWith("FRAME", PosVar(c, EyePositionAndAnchorComponentVariables.triX).Expression)
        Assert.StartsWith("FRAME", PosVar(d, EyePositionAndAnchorComponentVariables.triX).Expression)
    End Sub
#End Region

#Region "Place along a wire or a profile"
    <Fact>
    Public Sub PlaceAlongAClosedWireGivesOneJoinedSteelPerEdge()
        Dim wire As ICNode = IcsLoader.Parse(Doc, {"part Wire", "kind wire", "line 0 0 0 1000 0 0", "line 1000 0 0 1000 800 0", "line 1000 800 0 0 800 0", "line 0 800 0 0 0 0", "end"}, Nothing).Elements(0)
        DropSteelAlong(wire, 500, 0, 0)
        Dim s As List(Of ICNode) = Steels(wire)
        Assert.Equal(4, s.Count)
        ' The copies lie on edges 1 to 3, anchored at the edge's end with local Z back along it.
        Assert.Equal({1.0, 0.8, 0.0}, Vec(s(1), 0, 0, 0, True))
        Assert.Equal({0.0, 0.8, 0.0}, Vec(s(2), 0, 0, 0, True))
        Assert.Equal({0.0, 0.0, 0.0}, Vec(s(3), 0, 0, 0, True))
        Assert.Equal({0.0, -1.0, 0.0}, Vec(s(1), 0, 0, 1))
        Assert.Equal({1.0, 0.0, 0.0}, Vec(s(2), 0, 0, 1))
        Assert.Equal({0.0, 1.0, 0.0}, Vec(s(3), 0, 0, 1))
        ' Rolled as the original: the section's X stays on the wire's normal.
        For Each n In s
            Assert.Equal(1.0, Math.Abs(Vec(n, 1, 0, 0)(2)), 6)
        Next
        ' Each steel is the edge's length plus the same extension at both ends: the closing pair is joined too.
        Dim dExt As Double = -Extrude(s(0))(3)
        Assert.True(dExt > 0)
        Assert.Equal({1000 + 2 * dExt, 800 + 2 * dExt, 1000 + 2 * dExt, 800 + 2 * dExt}, s.Select(Function(n) Extrude(n)(2)).ToArray())
    End Sub

    <Fact>
    Public Sub PlaceAlongAnOpenWireKeepsTheSectionUntwistedAndTheFreeEndsAsTheyAre()
        Dim wire As ICNode = IcsLoader.Parse(Doc, {"part Wire", "kind wire", "line 0 0 0 1000 0 0", "line 1000 0 0 1000 0 600", "line 1000 0 600 1000 700 600", "end"}, Nothing).Elements(0)
        DropSteelAlong(wire, 500, 0, 0)
        Dim s As List(Of ICNode) = Steels(wire)
        Assert.Equal(3, s.Count)
        Assert.Equal({1.0, 0.0, 0.6}, Vec(s(1), 0, 0, 0, True))
        Assert.Equal({1.0, 0.7, 0.6}, Vec(s(2), 0, 0, 0, True))
        ' Turned up the first corner about Y, then along Y about X: the section follows without twist.
        Assert.Equal({0.0, 1.0, 0.0}, Vec(s(0), 0, 1, 0))
        Assert.Equal({0.0, 1.0, 0.0}, Vec(s(1), 0, 1, 0))
        Assert.Equal({0.0, 0.0, -1.0}, Vec(s(2), 0, 1, 0))
        Assert.Equal({-1.0, 0.0, 0.0}, Vec(s(2), 1, 0, 0))
        ' The wire's free ends (the original's start, the last copy's anchor) are not extended; the corners are.
        Assert.Equal(0.0, Extrude(s(0))(3))
        Assert.Equal(0.0, Extrude(s(2))(3))
        Assert.True(Extrude(s(2))(2) > 700 AndAlso Extrude(s(1))(3) < 0)
    End Sub

    <Fact>
    Public Sub PlaceAlongAProfileGivesJoinedSteelsFromEachCurveStart()
        Dim sketch As ICNode = IcsLoader.Parse(Doc, {"part Sketch", "kind profile", "position 0 0 200", "line 0 0 0 1000 0 0", "line 1000 0 0 1000 800 0", "line 1000 800 0 0 0 0", "end"}, Nothing).Elements(0)
        DropSteelAlong(sketch, 500, 0, 200)
        Dim s As List(Of ICNode) = Steels(sketch)
        Assert.Equal(3, s.Count)
        Assert.Equal({1.0, 0.0, 0.2}, Vec(s(1), 0, 0, 0, True))
        Assert.Equal({1.0, 0.8, 0.2}, Vec(s(2), 0, 0, 0, True))
        Assert.Equal({0.0, 1.0, 0.0}, Vec(s(1), 0, 0, 1))
        Assert.Equal({-0.780869, -0.624695, 0.0}, Vec(s(2), 0, 0, 1))
        For Each n In s
            Assert.Equal(1.0, Math.Abs(Vec(n, 1, 0, 0)(2)), 6)
            ' Joined at both ends by the new extend: an end cut at each, by a surface four times the section's larger side.
            Dim h As Object = n.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes
            Dim cuts As Object() = Enumerable.Range(1, CInt(h.Count)).Select(Function(i) h.Item(i)).Where(Function(c) c.Name = "EndCut").ToArray()
            Dim dSide As Double = 4 * Math.Max(Extrude(n)(0), Extrude(n)(1))
            Assert.Equal(2, cuts.Length)
            For Each c In cuts
                Dim sb As Object = c.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                Assert.Equal({dSide, dSide, 0.0}, {Math.Round(CDbl(sb.Variable(EyeSizeboxComponentVariables.triLength).Value), 3), Math.Round(CDbl(sb.Variable(EyeSizeboxComponentVariables.triWidth).Value), 3),
                             CDbl(sb.Variable(EyeSizeboxComponentVariables.triHeight).Value)})
            Next
        Next
    End Sub

    <Fact>
    Public Sub PlaceAlongAProfileStartsAtTheDroppedCurveAndTakesEachCurvesChord()
        ' Curves that share no end point are not joined, so each copy keeps its chord.
        Dim sketch As ICNode = IcsLoader.Parse(Doc, {"part Sketch", "kind profile", "line 0 0 0 300 400 0", "line 1000 0 0 2000 0 0", "line 0 1000 0 600 1800 0", "end"}, Nothing).Elements(0)
        DropSteelAlong(sketch, 1500, 0, 0)
        Dim s As List(Of ICNode) = Steels(sketch)
        Assert.Equal(3, s.Count)
        ' Curve 1 had the steel; copies follow for curves 2 and 0.
        Assert.Equal({0.0, 1.0, 0.0}, Vec(s(1), 0, 0, 0, True))
        Assert.Equal({0.0, 0.0, 0.0}, Vec(s(2), 0, 0, 0, True))
        Assert.Equal({0.6, 0.8, 0.0}, Vec(s(2), 0, 0, 1))
        Assert.Equal({1000.0, 1000.0, 500.0}, s.Select(Function(n) Extrude(n)(2)).ToArray())
    End Sub
#End Region

    <Fact>
    Public Sub EditModeGivesTheNewMeasureToTheSteelsOfTheTypeInTheAssembly()
        Dim frame As ICNode = IcsLoader.Parse(Doc, {"assembly Frame", "end"}, Nothing).Elements(0)
        Dim a As ICNode = NewSteel(1000, 0, 0, 0, parent:=frame)
        Dim b As ICNode = NewSteel(500, 500, 0, 0, parent:=frame)
        Dim c As ICNode = NewSteel(700, 1000, 0, 0, strCode:="RHS 100x50", parent:=frame)
        Dim d As ICNode = NewSteel(800, 3000, 0, 0)
        Assert.True(Doc.DblClick(a))
        Dim dlg As Form = OpenDialog("dlgSteels")
        Assert.True(Ctl(dlg, "ComboEditMode").Visible)
        CType(Ctl(dlg, "ComboEditMode"), ComboBox).SelectedIndex = 1
        CType(Ctl(dlg, "ComboMeasure"), ComboBox).SelectedIndex = 1
        CType(Ctl(dlg, "btnOk"), Button).PerformClick()
        ' HE 120 A on both HE steels of the assembly, each at its own length; the RHS and the steel outside stay.
        Assert.Equal({120.0, 114.0, 1000.0, 0.0}, Extrude(a))
        Assert.Equal({120.0, 114.0, 500.0, 0.0}, Extrude(b))
        Assert.Equal(100.0, Extrude(c)(0))
        Assert.Equal({100.0, 96.0, 800.0, 0.0}, Extrude(d))
    End Sub

End Class
