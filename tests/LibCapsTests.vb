Imports ICStandIn
Imports interop.ICApiIronCAD
Imports Profilati

''' <summary>
''' Library caps and ribs (IPROSteelLibCap, IPROSteelLibRib and their dialogs) on steels made by the add-in. The drops and
''' double clicks are refused by the licence check; the jobs start behind it, where the handlers go on. The library cap
''' dialog keeps its settings under "IronPROXT-SteelCap" as the end cap dialog does: hence the collection.
''' </summary>
<Collection("IronPROXT-SteelCap settings")>
Public Class LibCapsTests
    Inherits SceneTest

    Public Sub New()
        MyBase.New("IronPROXT-SteelCap", "IronPROXT-SteelRib", "IronPROXT-SteelLib")
    End Sub

    Private Function DropCap(ByVal steel As ICNode, ByVal dblZ As Double) As dlgSteelLibCap
        Call New IPROSteelLibCap().PlaceDroppedCap(Doc.MakeHook(steel, 0, 0, dblZ), m_cApp)
        Return Application.OpenForms.OfType(Of dlgSteelLibCap)().Single()
    End Function

    Private Function DropRib(ByVal steel As ICNode, ByVal dblZ As Double) As dlgSteelLibRib
        Call New IPROSteelLibRib().PlaceDroppedRib(Doc.MakeHook(steel, 0, 0, dblZ), m_cApp)
        Return Application.OpenForms.OfType(Of dlgSteelLibRib)().SingleOrDefault()
    End Function

    ''' <summary>The library element the add-in put beside the steel (the last top element).</summary>
    Private Function Element() As ICNode
        Return Doc.TopElements.Last()
    End Function

    ''' <summary>A parameter of the steel (Params\...), in page units.</summary>
    Private Shared Function SteelParam(ByVal n As ICNode, ByVal strName As String) As Double
        Dim d As Double
        ParamUtils.GetParamInShape(n, strName, d)
        Return d
    End Function

    Private Shared Function SizeBox(ByVal n As ICNode) As Double()
        Dim sb As Object = n.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        Return {CDbl(sb.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triLength).Value), CDbl(sb.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triWidth).Value),
                CDbl(sb.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value)}
    End Function

    ''' <summary>A connector's origin and Z axis in global coordinates.</summary>
    Private Shared Function ConnectorFrame(ByVal n As ICNode, ByVal iIndex As Integer) As Double()
        Dim cMgr As IZConnectorMgr = n
        Dim m As ZMathMatrix = cMgr.GetConnectorTransform(cMgr.GetConnectorIdByIndex(iIndex))
        m.MultiplyBy(CType(n, IZSceneElement).GetTransformToGlobal())
        Dim p As New ZMathPoint(), v As New ZMathVector()
        v.Z = 1
        p.TransformBy(m)
        v.TransformBy(m)
        Return {p.X, p.Y, p.Z, v.X, v.Y, v.Z}.Select(Function(d) Math.Round(d, 6)).ToArray()
    End Function

    ''' <summary>The first history shape of a part.</summary>
    Private Shared Function Shape1(ByVal n As ICNode) As ICNode
        Return n.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(1)
    End Function

    Private Shared Function Model(ByVal n As ICNode) As String
        Return CStr(n.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1).Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 10).Value)
    End Function

    Private Shared Function LibItem(ByVal lv As Infragistics.Win.UltraWinListView.UltraListView, ByVal strModel As String) As Infragistics.Win.UltraWinListView.UltraListViewItem
        Return lv.Items.Cast(Of Infragistics.Win.UltraWinListView.UltraListViewItem)().First(Function(i) i.Text = strModel)
    End Function

    Private Shared Function Number(ByVal n As ICNode, ByVal iSlot As Integer) As Double
        Return CDbl(n.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1).Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, iSlot).Value)
    End Function

    <Fact>
    Public Sub CapDropInsertsTheModelAtTheNearerEndBoundToTheSteel()
        Dim steel As ICNode = NewSteel(1000, strCode:="HE 100 A")
        ' From the host the licence check refuses: nothing is placed and no dialog opens.
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "LibCap.ics"), steel, 0, 0, 900)
        Assert.Equal(1, Doc.TopElements.Count)
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelLibCap)())

        ' The model last chosen is inserted.
        SaveSetting("IronPROXT-SteelCap", "Dialog", "SelectedCapFile", "FlatCap")
        Dim dlg As dlgSteelLibCap = DropCap(steel, 900)
        Dim cap As ICNode = Element()
        Assert.Equal("FlatCap", dlg.dropBtnLibElement.Text)
        ' The picker lists the library's models: a thumbnail where the .jpg is, no picture otherwise.
        Dim items = dlg.UltraListViewLib.Items.Cast(Of Infragistics.Win.UltraWinListView.UltraListViewItem)().OrderBy(Function(i) i.Text).ToList()
        Assert.Equal({"FlatCap", "HoleCap"}, items.Select(Function(i) i.Text))
        Assert.NotNull(items(0).Appearance.Image)
        Assert.Null(items(1).Appearance.Image)
        ' The steel got its parameters, the cap's W and L follow its size box and the plate grows by the offsets.
        Assert.Equal({96.0, 100.0, 50.0, 5.0, 8.0}, {"H", "B", "LRib", "A", "E"}.Select(Function(p) SteelParam(steel, p)))
        Assert.Equal("Parent\" & steel.SystemName & "\Shape1\Sizebox\Width", Param(cap, "W").Expression)
        Assert.Equal({96.0, 100.0, 10.0}, {PageValue(cap, "W"), PageValue(cap, "L"), PageValue(cap, "Th")})
        Assert.Equal({120.0, 116.0, 10.0}, SizeBox(Shape1(cap)))
        ' It sits on the end near the pick, facing it: its connector on the steel's end connector.
        Dim endFrame As Double() = ConnectorFrame(steel, 1)
        Dim capFrame As Double() = ConnectorFrame(cap, 0)
        Assert.Equal(endFrame.Take(3), capFrame.Take(3))
        Assert.Equal(endFrame.Skip(3).Select(Function(d) -d), capFrame.Skip(3))
        Assert.Equal({-60.0, -58, 1000, 60, 58, 1010}, GlobalBox(cap))
        Assert.Equal(1.0, Number(cap, 10))
        Assert.Equal("PL10-HE 100 A", CType(cap, IZPart).BOMPartNumber)
        Assert.Equal("Cap HE 100 A", cap.Name)
        Assert.Equal("{BB3B3DDC-0992-4AF8-ACCF-C9F048EB5B21}", Doc.AddOnClassId(cap))
    End Sub

    <Fact>
    Public Sub RibDropInsertsTheModelBesideTheWebOfTheISection()
        Dim steel As ICNode = NewSteel(1000, strCode:="HE 100 A")
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "LibRib.ics"), steel, 0, 0, 100)
        Assert.Equal(1, Doc.TopElements.Count)
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelLibRib)())

        SaveSetting("IronPROXT-SteelRib", "Dialog", "SelectedRibFile", "PlateRib")
        Dim dlg As dlgSteelLibRib = DropRib(steel, 100)
        Dim rib As ICNode = Element()
        Assert.Equal("PlateRib", dlg.dropBtnLibElement.Text)
        Assert.Equal(2, dlg.UltraListViewLib.Items.Count)
        ' W is the clear height between the flanges, L the rib length of the I section, ThW the web.
        Assert.Equal("Parent\" & steel.SystemName & "\Shape1\Sizebox\Width - (Parent\" & steel.SystemName & "\Params\e * 2) ", Param(rib, "W").Expression)
        Assert.Equal({80.0, 50.0, 5.0}, {PageValue(rib, "W"), PageValue(rib, "L"), PageValue(rib, "ThW")})
        ' Beside the web: the plate's centre at -LRib/2 + A/2.
        Dim x As Double, y As Double, z As Double
        Utils.GetShapePosition(Shape1(rib), x, y, z)
        Assert.Equal(-22.5, x, 6)
        ' At the start, the end near the pick, inside the section.
        Dim startFrame As Double() = ConnectorFrame(steel, 0)
        Dim ribFrame As Double() = ConnectorFrame(rib, 0)
        Assert.Equal(startFrame.Take(3), ribFrame.Take(3))
        Assert.Equal(startFrame.Skip(3).Select(Function(d) -d), ribFrame.Skip(3))
        Assert.Equal({-37.5, -30, 0, -7.5, 30, 10}, GlobalBox(rib))
        Assert.Equal({0.0, 1.0}, {Number(rib, 10), Number(rib, 1)})
        Assert.Equal("{BB370B06-F51F-456C-90A3-552080253E86}", Doc.AddOnClassId(rib))
    End Sub

    <Fact>
    Public Sub CapDoubleClickOpensTheStoredValuesAndApplyUpdatesTheCap()
        Dim steel As ICNode = NewSteel(1000, strCode:="HE 100 A")
        SaveSetting("IronPROXT-SteelCap", "Dialog", "SelectedCapFile", "FlatCap")
        Dim dlg As dlgSteelLibCap = DropCap(steel, 900)
        dlg.ComboType.SelectedIndex = 2
        dlg.txtParam.Text = "3"
        dlg.txtOffsetW1.Text = "1"
        dlg.txtOffsetW2.Text = "2"
        dlg.txtOffsetL1.Text = "3"
        dlg.txtOffsetL2.Text = "4"
        dlg.ComboThickness.Text = "8"
        dlg.TogglePNPrefix.Checked = True
        dlg.txtBOMPrefix.Text = "P-"
        dlg.btnOk.PerformClick()
        Dim cap As ICNode = Element()
        Assert.Equal(2, Doc.TopElements.Count)
        Assert.Equal("P-PL8-HE 100 A", CType(cap, IZPart).BOMPartNumber)
        Assert.Equal({0.0, 1.0}, {PageValue(cap, "SuppressionBlend"), PageValue(cap, "SuppressionChamfer")})

        ' From the host the licence check refuses the double click.
        Doc.Select(cap)
        Doc.DblClick(cap)
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelLibCap)())
        Call New IPROSteelLibCap().EditCap(cap, m_cApp)
        dlg = Application.OpenForms.OfType(Of dlgSteelLibCap)().Single()
        ' What SetData stored, GetData gives back.
        Assert.Equal({"FlatCap", "1", "2", "3", "4", "3", "8", "P-"}, {dlg.dropBtnLibElement.Text, dlg.txtOffsetW1.Text, dlg.txtOffsetW2.Text, dlg.txtOffsetL1.Text,
                     dlg.txtOffsetL2.Text, dlg.txtParam.Text, dlg.ComboThickness.Text, dlg.txtBOMPrefix.Text})
        Assert.Equal(2, dlg.ComboType.SelectedIndex)
        Assert.True(dlg.TogglePNPrefix.Checked)
        dlg.txtOffsetL1.Text = "6"
        dlg.ComboThickness.Text = "12"
        dlg.btnApply.PerformClick()
        Assert.Equal({6.0, 12.0}, {PageValue(cap, "OffsetL1"), PageValue(cap, "Th")})
        Assert.Equal({110.0, 99.0, 12.0}, SizeBox(Shape1(cap)))
        Assert.Equal("P-PL12-HE 100 A", CType(cap, IZPart).BOMPartNumber)
        ' Another model takes the cap's place, bound to the same steel.
        dlg.UltraListViewLib.ActiveItem = LibItem(dlg.UltraListViewLib, "HoleCap")
        dlg.btnApply.PerformClick()
        cap = Element()
        Assert.Equal("HoleCap", Model(cap))
        Assert.Equal("Parent\" & steel.SystemName & "\Shape1\Sizebox\Width", Param(cap, "W").Expression)
        Assert.Equal({12.0, 96.0}, {PageValue(cap, "Th"), PageValue(cap, "W")})
        ' Cancel in an edit keeps the cap.
        dlg.btnCancel.PerformClick()
        Assert.Equal(2, Doc.TopElements.Count)
    End Sub

    <Fact>
    Public Sub RibPlacementTurnsTheRibToTheOtherSideOfTheWeb()
        Dim steel As ICNode = NewSteel(1000, strCode:="HE 100 A")
        SaveSetting("IronPROXT-SteelRib", "Dialog", "SelectedRibFile", "PlateRib")
        Dim dlg As dlgSteelLibRib = DropRib(steel, 900)
        Assert.True(dlg.ComboPlacement.Enabled)
        dlg.btnOk.PerformClick()
        Dim rib As ICNode = Element()
        Dim dirBefore As Double() = AxisX(rib)

        Doc.Select(rib)
        Doc.DblClick(rib)
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelLibRib)())
        Call New IPROSteelLibRib().EditRib(rib, m_cApp)
        dlg = Application.OpenForms.OfType(Of dlgSteelLibRib)().Single()
        Assert.Equal(0, dlg.ComboPlacement.SelectedIndex)
        dlg.ComboPlacement.SelectedIndex = 1
        dlg.btnApply.PerformClick()
        ' Turned half a turn about the steel's axis, still on the steel's end connector.
        Assert.Equal(dirBefore.Select(Function(d) -d), AxisX(rib))
        Assert.Equal(ConnectorFrame(steel, 1).Take(3), ConnectorFrame(rib, 0).Take(3))
        Assert.Equal(1.0, Number(rib, 8))
        Assert.Equal(50.0, PageValue(rib, "L"))
        ' Another model takes the rib's place, turned to the same side.
        dlg.UltraListViewLib.ActiveItem = LibItem(dlg.UltraListViewLib, "SnipedRib")
        dlg.btnApply.PerformClick()
        Assert.Equal(2, Doc.TopElements.Count)
        Assert.NotSame(rib, Element())
        rib = Element()
        Assert.Equal("SnipedRib", Model(rib))
        Assert.Equal(dirBefore.Select(Function(d) -d), AxisX(rib))
        ' Turning back gives the first side again.
        dlg.ComboPlacement.SelectedIndex = 0
        dlg.btnApply.PerformClick()
        Assert.Equal(dirBefore, AxisX(rib))
        ' OK keeps the steel's material, as the drop wrote it.
        dlg.btnOk.PerformClick()
        Assert.Equal("S235", Custom(rib, "Material"))
    End Sub

    ''' <summary>The element's X axis in global coordinates.</summary>
    Private Shared Function AxisX(ByVal n As ICNode) As Double()
        Dim v As New ZMathVector()
        v.X = 1
        v.TransformBy(CType(n, IZSceneElement).GetTransformToGlobal())
        Return {v.X, v.Y, v.Z}.Select(Function(d) Math.Round(d, 6) + 0.0).ToArray()
    End Function

    <Fact>
    Public Sub CancelRemovesANewCapThatWasNeverApplied()
        Dim steel As ICNode = NewSteel(1000, strCode:="HE 100 A")
        DropCap(steel, 900).btnCancel.PerformClick()
        Assert.Equal(1, Doc.TopElements.Count)
        Dim dlg As dlgSteelLibCap = DropCap(steel, 900)
        dlg.btnApply.PerformClick()
        dlg.btnCancel.PerformClick()
        Assert.Equal(2, Doc.TopElements.Count)
    End Sub

    <Fact>
    Public Sub UpdateModesReplaceTheModelSetTheParametersOrOnlyTheBOM()
        Dim steel As ICNode = NewSteel(1000, strCode:="HE 100 A")
        SaveSetting("IronPROXT-SteelCap", "Dialog", "SelectedCapFile", "FlatCap")
        Dim dlg As dlgSteelLibCap = DropCap(steel, 900)
        Dim cap As ICNode = Element()
        ' Mode 2 (BOM data) leaves the parameters as they are.
        Param(cap, "Th").Value = 0.005
        dlg.ComboPNMode.SelectedIndex = 1
        dlg.txtPN.Text = "X-1"
        dlg.btnApply.PerformClick()
        Assert.Equal("X-1", CType(cap, IZPart).BOMPartNumber)
        Assert.Equal(5.0, PageValue(cap, "Th"))
        ' Mode 3 (geometry) sets them.
        dlg.ComboThickness.Text = "12"
        dlg.btnApply.PerformClick()
        Assert.Equal(12.0, PageValue(cap, "Th"))
        ' Mode 1 (another model) puts the new model in the old one's place.
        dlg.UltraListViewLib.ActiveItem = LibItem(dlg.UltraListViewLib, "HoleCap")
        Assert.Equal("HoleCap", dlg.dropBtnLibElement.Text)
        dlg.btnApply.PerformClick()
        Assert.Equal(2, Doc.TopElements.Count)
        Dim newCap As ICNode = Element()
        Assert.NotSame(cap, newCap)
        Assert.Equal("HoleCap", Model(newCap))
        Assert.Equal({12.0, 96.0}, {PageValue(newCap, "Th"), PageValue(newCap, "W")})
        Assert.Equal(ConnectorFrame(steel, 1).Take(3), ConnectorFrame(newCap, 0).Take(3))
    End Sub

    <Fact>
    Public Sub OffsetLocksKeepTheLockedOffsetsEqual()
        Dim dlg As dlgSteelLibRib = DropRib(NewSteel(1000, strCode:="HE 100 A"), 900)
        dlg.ToggleLockW.Checked = True
        dlg.txtOffsetW1.Text = "4"
        Assert.Equal({"4", "10", "10"}, {dlg.txtOffsetW2.Text, dlg.txtOffsetL1.Text, dlg.txtOffsetL2.Text})
        dlg.ToggleLockW.Checked = False
        dlg.ToggleLockOffset.Checked = True
        Assert.Equal({"10", "10", "10"}, {dlg.txtOffsetL2.Text, dlg.txtOffsetW1.Text, dlg.txtOffsetW2.Text})
        dlg.txtOffsetL2.Text = "7"
        Assert.Equal({"7", "7", "7"}, {dlg.txtOffsetL1.Text, dlg.txtOffsetW1.Text, dlg.txtOffsetW2.Text})
    End Sub

    <Fact>
    Public Sub InternalCapOfAHollowSectionTakesItsOffsetsFromTheWall()
        Dim rhs As ICNode = NewSteel(1000, strCode:="RHS 100x50")
        Dim dlg As dlgSteelLibCap = DropCap(rhs, 900)
        Dim cap As ICNode = Element()
        Assert.True(dlg.ComboPlacement.Enabled)
        Assert.Equal(3, dlg.ComboType.Items.Count)
        ' Internal: the type "same as profile" is offered, and it takes the steel's inner radius.
        dlg.ComboPlacement.SelectedIndex = 1
        dlg.ComboType.SelectedIndex = 3
        dlg.btnApply.PerformClick()
        ' (The offset goes into the expression in system units.)
        Assert.Equal("-(Parent\" & rhs.SystemName & "\Params\S +0.01)", Param(cap, "OffsetW1").Expression)
        Assert.Equal({-14.0, SteelParam(rhs, "RInt")}, {PageValue(cap, "OffsetL2"), PageValue(cap, "BlendChamfer")})
        Assert.Equal({100.0 - 28.0, 50.0 - 28.0, 10.0}, SizeBox(Shape1(cap)))
        Dim x As Double, y As Double, z As Double
        Utils.GetShapePosition(Shape1(cap), x, y, z)
        Assert.Equal(-10.0, z)
        Assert.Equal({-36.0, -11, 990, 36, 11, 1000}, GlobalBox(cap))
        ' External again: that type goes and the offsets are values.
        dlg.ComboPlacement.SelectedIndex = 0
        Assert.Equal({2, 3}, {dlg.ComboType.SelectedIndex, dlg.ComboType.Items.Count})
        dlg.btnApply.PerformClick()
        Assert.Equal(10.0, PageValue(cap, "OffsetW1"))
        Utils.GetShapePosition(Shape1(cap), x, y, z)
        Assert.Equal(0.0, z)
        ' An I section has no inside: no placement.
        dlg.Close()
        Assert.False(DropCap(NewSteel(1000, strCode:="HE 100 A"), 900).ComboPlacement.Enabled)
    End Sub

    <Fact>
    Public Sub RibIsRefusedOnAnAngle()
        ' A library cap dialog whose picker was used, then closed; the refusal's message box then gets a key press.
        Dim dlgCap As dlgSteelLibCap = DropCap(NewSteel(1000, strCode:="HE 100 A"), 900)
        dlgCap.dropBtnLibElement.PerformClick()
        dlgCap.UltraListViewLib.ActiveItem = LibItem(dlgCap.UltraListViewLib, "HoleCap")
        dlgCap.btnCancel.PerformClick()
        Dim dlg As dlgSteelLibRib = Nothing
        Dim strMessage As String = MessageOf(Sub() dlg = DropRib(NewSteel(1000, strCode:="L 50x5"), 900), 100, True)
        Assert.Null(dlg)
        Assert.Equal(2, Doc.TopElements.Count)
        Assert.Contains(Profilati.My.Resources.No_SteelRib, strMessage)
    End Sub

End Class
