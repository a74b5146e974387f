Imports System.Reflection
Imports ICStandIn
Imports interop.ICApiIronCAD
Imports Profilati

''' <summary>
''' Railings: a run (posts, handrail, intermediate rails, kick strip) or a ready-made assembly dropped on a face and edited
''' by a double click. DropHook and DblClick refuse at their licence check, so the jobs start behind it.
''' </summary>
Public Class RailingsTests
    Inherits SceneTest

    ''' <summary>
    ''' Dialogs opened through Show. Dispose disposes them before the base class disposes whatever
    ''' forms are still open.
    ''' </summary>
    Private ReadOnly m_colForms As New List(Of Form)
    ''' <summary>
    ''' These keys are opened in the constructor and closed only at the very end of Dispose, after
    ''' every form is gone.
    ''' </summary>
    Private ReadOnly m_keyApp, m_keySettings As Microsoft.Win32.RegistryKey

    ''' <summary>
    ''' The base constructor deletes the stored settings of IronPROXT-Railings first, so each test
    ''' starts from the dialogs' defaults unless it saves its own.
    ''' </summary>
    Public Sub New()
        MyBase.New("IronPROXT-Railings")
        ' Both keys stay open while the test runs: Mono then keeps their values in memory, whatever another process
        ' writes to the registry files meanwhile. The library folders fall back to data/Library when none is set.
        m_keySettings = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\IronPROXT-Railings\Dialog")
        m_keyApp = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\\Prirevo\\IronPROXT\\")
        ' Passing False to DeleteValue makes an absent value a no-op, so IPROSteelRailingDir and
        ' the others are removed if set and skipped otherwise.
        For Each strDir In {"Railing", "Handrail", "InterRails", "KickStrip", "AssRailing"}
            m_keyApp.DeleteValue("IPROSteel" & strDir & "Dir", False)
        Next
    End Sub

    ''' <summary>
    ''' The order matters: this class's own dialogs go first, then the base disposes every other
    ''' open form and the host, and the registry keys are closed last.
    ''' </summary>
    Public Overrides Sub Dispose()
        For Each f In m_colForms
            f.Dispose()
        Next
        MyBase.Dispose()
        m_keySettings.Close()
        m_keyApp.Close()
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Writes a non-public instance field by reflection; a misspelt name makes GetField return
    ''' Nothing, and the call then fails with a NullReferenceException.
    ''' </summary>
    Private Shared Sub SetF(ByVal o As Object, ByVal strName As String, ByVal v As Object)
        o.GetType().GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(o, v)
    End Sub

    ''' <summary>
    ''' Invokes a non-public instance method by name and returns its result, which is Nothing for a
    ''' Sub; an exception thrown inside arrives wrapped in a TargetInvocationException.
    ''' </summary>
    Private Shared Function CallP(ByVal o As Object, ByVal strName As String, ParamArray args As Object()) As Object
        Return o.GetType().GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
    End Function

    ''' <summary>
    ''' Parses the scene description lines into the document and returns the first element they
    ''' create.
    ''' </summary>
    Private Function Scene(ParamArray lines As String()) As ICNode
        Return IcsLoader.Parse(Doc, lines, Nothing).Elements(0)
    End Function

    ''' <summary>
    ''' A 3000 by 1000 by 20 part whose top face lies at z = 20; its Thickness parameter of 20 is
    ''' what GetThicknessOfElementOnDrop reads for it.
    ''' </summary>
    Private Function Plate() As ICNode
        Return Scene("part Landing", "size 3000 1000 20", "param Thickness 20", "end")
    End Function

    ''' <summary>
    ''' Returns children in GetChildren order, filtered by exact name when one is given; the tests
    ''' index into this order, and on the plate run the first post found is the one at x = 2980.
    ''' </summary>
    Private Shared Function Kids(ByVal n As ICNode, Optional ByVal strName As String = Nothing) As ICNode()
        Return CType(n.GetChildren(), Object()).Cast(Of ICNode)().Where(Function(k) strName Is Nothing OrElse k.Name = strName).ToArray()
    End Function

    ''' <summary>Where the element's origin is, or where its local axis (0, 1, 2) points, in the scene (mm).</summary>
    Private Shared Function Pos(ByVal n As ICNode, Optional ByVal iAxis As Integer = -1) As Double()
        ' The transform's Data is a flat array: the origin sits at indices 12 to 14 and local axis
        ' i at 4i to 4i+2. Positions are scaled from metres to mm, while axes stay unit vectors.
        ' Both are rounded to two decimals so they compare exactly: an origin of 3.0 m gives
        ' 3000.0, and the run preview's X axis gives (-1, 0, 0).
        Dim m As Double() = CType(CType(n, IZSceneElement).GetTransformToGlobal().Data, Double())
        Dim k As Integer = If(iAxis < 0, 12, iAxis * 4)
        Dim s As Double = If(iAxis < 0, 1000, 1)
        Return {Math.Round(m(k) * s, 2), Math.Round(m(k + 1) * s, 2), Math.Round(m(k + 2) * s, 2)}
    End Function

    ''' <summary>
    ''' If the element carries no such set, the indexer runs on Nothing and fails, so tests that
    ''' expect no set call GetAttributeSet themselves.
    ''' </summary>
    Private Shared Function Attr(ByVal n As ICNode, ByVal strSet As String, ByVal strName As String) As Object
        Return n.AttributeMgr.GetAttributeSet(strSet)(strName).AttributeValue
    End Function

    ''' <summary>
    ''' A catalogue item dropped on an element at a point, then DropHook's lines after the licence check: the container
    ''' and its preview, lined up with the face hit. The caller opens the dialog.
    ''' </summary>
    Private Function Drop(ByVal strItem As String, ByVal onElem As ICNode, ByVal x As Double, ByVal y As Double, ByVal z As Double) As IPRORailings
        ' The catalogue file's first element is the drop container; it must have a RailingsPreview
        ' child, or Kids(...)(0) throws.
        Dim shape As ICNode = Doc.LoadFile(IO.Path.Combine(TestEnv.DataDir, "Catalog", strItem & ".ics"))(0)
        Utils.SetShapePosition(shape, x, y, z)
        ' The hook's page and HitElement stand in for what a drop on onElem at this point hands to
        ' DropHook.
        Dim hook As ICDragDropHook = Doc.MakeHook(onElem, x, y, z)
        Dim r As New IPRORailings
        SetF(r, "m_cIZBaseApp", m_cApp)
        SetF(r, "m_objPage", hook.page)
        SetF(r, "m_cIZAssRailings", Utils.XformShapeToIZElement(shape))
        SetF(r, "m_cIZPartPreview", Kids(shape, "RailingsPreview")(0))
        SetF(r, "m_objShapeAssembly", shape)
        SetF(r, "m_cIZSceneDoc", Doc)
        ' Lines the container and preview up with the hit face. On the plate, a drop at (1500,
        ' 500, 20) puts the container at (3000, 0, 20), the end of the 3000 long edge.
        CallP(r, "PlaceAssemblyRailing", hook.HitElement.PersID, onElem)
        ' Leaves the preview selected, the state in which the caller opens its dialog.
        Doc.SelectionMgr.AddElementToSelection(r.PreviewPart, True)
        Return r
    End Function

    ''' <summary>
    ''' Records the dialog for disposal, shows it modeless with the host as owner, and returns it so
    ''' callers can chain on it.
    ''' </summary>
    Private Function Show(Of T As Form)(ByVal dlg As T) As T
        m_colForms.Add(dlg)
        dlg.Show(m_frmHost)
        Focused(dlg)
        Return dlg
    End Function

    Private Function RunDialog(ByVal r As IPRORailings) As dlgRailings
        Return Show(New dlgRailings With {.IPRORailings = r})
    End Function

    Private Function AssDialog(ByVal r As IPRORailings) As dlgRailingAss
        Dim dlg As New dlgRailingAss With {.IPRORailings = r}
        ' This is set before the dialog is shown, so the railing fills this dialog's grid; the
        ' assembly test finds the Profile and Rails rows there.
        SetF(r, "m_cGridParam", dlg.GridParams)
        Return Show(dlg)
    End Function

    ''' <summary>
    ''' A double click on a placed run or assembly (IronCAD selects it first), then DblClick's lines after the licence
    ''' check: the settings read back, the run's elements found by their tags, a new preview, the dialog in edit mode.
    ''' </summary>
    Private Function DblClick(ByVal elem As ICNode) As Form
        Doc.Select(elem)
        Dim r As New IPRORailings
        SetF(r, "m_cIZBaseApp", m_cApp)
        SetF(r, "m_objPage", elem.page)
        SetF(r, "m_objShapeAssembly", elem)
        SetF(r, "m_cIZSceneDoc", Doc)
        SetF(r, "m_cIZAssRailings", elem)
        ' A True result means elem carries assembly attributes, and the edit goes to
        ' StartEditAssRailing; otherwise elem is handled as a run.
        If CBool(CallP(r, "GetAssRailingAttributes", elem)) Then
            SetF(r, "m_cIZRailingAssElement", elem)
            ' m_cIZAssRailings was set above only for the attribute read. The edit keeps elem in
            ' m_cIZRailingAssElement, and m_strPreviousRailing takes the model name just read
            ' back.
            SetF(r, "m_cIZAssRailings", Nothing)
            SetF(r, "m_strPreviousRailing", r.RailingAssModelName)
            CallP(r, "StartEditAssRailing")
            ' StartEditAssRailing opens its dialog itself, so it is found among the open forms,
            ' newest last. It is not in m_colForms, so the base Dispose disposes it.
            Dim dlgA As dlgRailingAss = Application.OpenForms.OfType(Of dlgRailingAss)().Last()
            Focused(dlgA)
            Return dlgA
        End If
        ' Returns the children carrying a given attribute set, in child order. The set name, not
        ' the part name, tells posts, intermediate rails, handrail and kick strip apart.
        Dim tagged = Function(strSet As String) Kids(elem).Where(Function(k) k.AttributeMgr.GetAttributeSet(strSet) IsNot Nothing).Cast(Of IZElement)().ToArray()
        Dim posts As IZElement() = tagged("IPRORailingElement"), rails As IZElement() = tagged("IPROIntermediateRailElement")
        SetF(r, "m_iRailingsNumber", posts.Length)
        ' In a single-line If, every statement after Then is conditional, so both fields stay
        ' unset on a run with no posts.
        If posts.Length > 0 Then SetF(r, "m_cIZRailings", posts) : SetF(r, "m_cIZRailingElement", posts(0))
        If rails.Length > 0 Then SetF(r, "m_cIZIntermediateRails", rails) : SetF(r, "m_cIZIntermediateRailElement", rails(0))
        ' FirstOrDefault leaves the field Nothing when the run has no handrail or no kick strip.
        SetF(r, "m_cIZHandrailElement", tagged("IPROHandrailElement").FirstOrDefault())
        SetF(r, "m_cIZKickStripElement", tagged("IPROKickStripsElement").FirstOrDefault())
        ' The stored settings are read only after the element fields are filled, and then a new
        ' preview is built for the edit.
        CallP(r, "GetAttributes")
        CallP(r, "CreatePreviewPart")
        ' Late-bound reads of RailingModelName, HandrailModelName and the others fill the
        ' m_strPrevious fields. They run after GetAttributes, so they hold the names read back
        ' from the run.
        For Each strPart In {"Railing", "Handrail", "IntermediateRail", "KickStrip"}
            SetF(r, "m_strPrevious" & strPart, CallByName(r, strPart & "ModelName", CallType.Get))
        Next
        Return Show(New dlgRailings With {.IPRORailings = r, .OnEdit = True})
    End Function

    ''' <summary>A run of four posts with intermediate rails 400 up and a kick strip, applied on the plate.</summary>
    Private Function AppliedRun(ByVal landing As ICNode) As dlgRailings
        ' The drop lands at the centre of the plate's top face. ValidateChildren makes the boxes'
        ' validation run, so the typed offset is taken before Apply.
        Dim dlg As dlgRailings = RunDialog(Drop("Railings", landing, 1500, 500, 20))
        dlg.UDNumber.Value = 4
        dlg.ToggleIntermediateRail.Checked = True
        ' Rails sit 400 above the face; on the plate that puts them at z = 20 + 400 = 420.
        dlg.txtIntRailOffset.Text = "400"
        dlg.ToggleKickStrip.Checked = True
        dlg.ValidateChildren()
        dlg.btnApply.PerformClick()
        Return dlg
    End Function
#End Region

    <Fact>
    Public Sub LicenceRefusesTheDropsAndTheDoubleClick()
        Dim landing As ICNode = Plate()
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "Railings.ics"), landing, 1500, 500, 20)
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "RailingAssembly.ics"), landing, 1500, 500, 20)
        ' Through the host's own drop path, neither catalogue item adds anything, so only the
        ' plate remains.
        Assert.Equal({"Landing"}, Doc.TopElements.Select(Function(n) n.Name).ToArray())
        Dim run As ICNode = Doc.LoadFile(IO.Path.Combine(TestEnv.DataDir, "Catalog", "Railings.ics"))(0)
        Doc.Select(run)
        ' The host reports the double click as handled (True), yet no run dialog opens.
        Assert.True(Doc.DblClick(run))
        Assert.Empty(Application.OpenForms.OfType(Of dlgRailings)())
    End Sub

    <Fact>
    Public Sub RunDroppedOnAFaceIsBuiltAlongItsLongestEdge()
        Dim landing As ICNode = Plate()
        Dim dlg As dlgRailings = AppliedRun(landing)
        Dim run As ICNode = Doc.FindByName("Railings")
        ' The container starts at the end of the 3000 long edge, the preview runs back along it.
        Assert.Equal({3000.0, 0, 20}, Pos(run))
        Assert.Equal("3000.00", dlg.txtLength.Text)
        Assert.Equal({-1.0, 0, 0}, Pos(Kids(run, "RailingsPreview")(0), 0))
        Dim posts As ICNode() = Kids(run, "Post_40x40")
        ' Posts stand 20 inside each end, half the 40 post: 3000 - 20 = 2980 and 0 + 20 = 20.
        ' Between them are three gaps of (2980 - 20) / 3 = 986.67.
        Assert.Equal({2980.0, 1993.33, 1006.67, 20}, posts.Select(Function(p) Pos(p)(0)))
        ' Height is the 800 default; ScrewOffset equals the plate's thickness of 20.
        Assert.All(posts, Sub(p) Assert.Equal({800.0, 20}, {PageValue(p, "Height", 3), PageValue(p, "ScrewOffset", 3)}))
        Dim rails As ICNode() = Kids(run, "Bar_20x20")
        ' Rails run between post faces. Each starts 20 before its post's centre (2960 from 2980)
        ' and is 986.667 - 40 = 946.667 long.
        Assert.Equal({2960.0, 1973.33, 986.67}, rails.Select(Function(p) Pos(p)(0)))
        Assert.All(rails, Sub(p) Assert.Equal({946.667, 420}, {PageValue(p, "Length", 3), Pos(p)(2)}))
        Dim handrail As ICNode = Kids(run, "Handrail_40x40")(0)
        ' The handrail sits on the posts at 20 + 800 = 820 and spans the full 3000.
        Assert.Equal({2980.0, 0, 820}, Pos(handrail))
        Assert.Equal(3000.0, PageValue(handrail, "Length", 3))
        Dim strip As ICNode = Kids(run, "Flat_100x5")(0)
        Assert.Equal({3000.0, 20}, {PageValue(strip, "Length", 3), Pos(strip)(1)})
        Assert.Equal("Post_40x40", Attr(run, "IPRORailings", "RailingName"))
        ' Apply also saves the post count to the settings.
        Assert.Equal("4", GetSetting("IronPROXT-Railings", "Dialog", "RailingsNumber"))
        ' Mirrored, the run keeps to the edge and turns to the other side of it.
        dlg.ToggleMirror.Checked = True
        dlg.btnApply.PerformClick()
        Assert.Equal({3000.0, -20}, {PageValue(strip, "Length", 3), Pos(strip)(1)})
        Assert.Equal(2980.0, Pos(posts(0))(0))
        ' OK disposes the dialog and removes the preview. What is left is 4 posts, 3 rails, the
        ' handrail and the kick strip: 9 children.
        dlg.btnOk.PerformClick()
        Assert.True(dlg.IsDisposed)
        Assert.Empty(Kids(run, "RailingsPreview"))
        Assert.Equal(9, Kids(run).Length)
    End Sub

    <Fact>
    Public Sub AssemblyDropPlacesTheLastUsedAssembly()
        ' The stored model name picks the assembly that the drop places.
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile", "Railing_A")
        Dim dlg As dlgRailingAss = AssDialog(Drop("RailingAssembly", Plate(), 1500, 500, 20))
        Dim asm As ICNode = Doc.FindByName("Railing_A")
        ' The drop container goes, the assembly stands where the preview was.
        Assert.Equal({"Landing", "Railing_A"}, Doc.TopElements.Select(Function(n) n.Name).ToArray())
        Assert.Equal({3000.0, 0, 20}, Pos(asm))
        ' The assembly takes the 3000 edge length and the 800 default height.
        Assert.Equal({3000.0, 800}, {PageValue(asm, "Length", 3), PageValue(asm, "Height", 3)})
        Assert.Equal({"Profile", "Rails"}, dlg.GridParams.Rows.Cast(Of DataGridViewRow)().Select(Function(rw) CStr(rw.Cells(0).Value)))
        dlg.txtLength.Text = "2500"
        dlg.txtHeight.Text = "1100"
        dlg.ValidateChildren()
        dlg.GridParams.Rows(0).Cells(1).Value = "50"
        ' Setting a cell's Value from code does not raise CellEndEdit, so the handler is invoked
        ' directly, as after an edit of column 1 in row 0.
        CallP(dlg, "GridParams_CellEndEdit", dlg.GridParams, New DataGridViewCellEventArgs(1, 0))
        ' Length, height and Profile reach the assembly's parameters before any Apply.
        Assert.Equal({2500.0, 1100, 50}, {PageValue(asm, "Length", 3), PageValue(asm, "Height", 3), PageValue(asm, "Profile", 3)})
        dlg.ToggleMirror.Checked = True
        Focused(dlg)
        ' With the mirror on, the assembly's local Y axis points to +Y; turned off again below, it
        ' points to -Y.
        Assert.Equal({0.0, 1, 0}, Pos(asm, 1))
        dlg.btnApply.PerformClick()
        ' Apply stores the mirror flag on the assembly and saves the chosen model name again.
        Assert.Equal(True, Attr(asm, "IPROAssRailings", "IsMirrored"))
        Assert.Equal("Railing_A", GetSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile"))
        Assert.True(Doc.DblClick(asm))
        ' Mirror off again after the host activated the dialog.
        dlg.ToggleMirror.Checked = False
        Assert.Equal({0.0, -1, 0}, Pos(asm, 1))
    End Sub

    <Fact>
    Public Sub DoubleClickReopensTheRunAndApplyRebuildsIt()
        Dim landing As ICNode = Plate()
        AppliedRun(landing).btnOk.PerformClick()
        Dim run As ICNode = Doc.FindByName("Railings")
        ' The plate run has no assembly attributes, so DblClick takes the run path and returns a
        ' dlgRailings.
        Dim dlg As dlgRailings = CType(DblClick(run), dlgRailings)
        Assert.Equal({"3000.00", "800.00", "400.00"}, {dlg.txtLength.Text, dlg.txtHeight.Text, dlg.txtIntRailOffset.Text})
        Assert.Equal(4D, dlg.UDNumber.Value)
        Assert.True(dlg.ToggleKickStrip.Checked)
        dlg.UDNumber.Value = 2
        dlg.txtHeight.Text = "1000"
        dlg.txtLength.Text = "2000"
        dlg.ValidateChildren()
        dlg.btnApply.PerformClick()
        ' Two posts over a 2000 length, measured from the container at 3000: 3000 - 20 = 2980 and
        ' 3000 - 2000 + 20 = 1020. The handrail rises to 20 + 1000.
        Assert.Equal({2980.0, 1020}, Kids(run, "Post_40x40").Select(Function(p) Pos(p)(0)))
        Assert.All(Kids(run, "Post_40x40"), Sub(p) Assert.Equal(1000.0, PageValue(p, "Height", 3)))
        Assert.Single(Kids(run, "Bar_20x20"))
        Assert.Equal({2980.0, 0, 1020}, Pos(Kids(run, "Handrail_40x40")(0)))
        ' Cancel in edit mode keeps the run and takes the preview away.
        dlg.btnCancel.PerformClick()
        Assert.Empty(Kids(run, "RailingsPreview"))
        ' Left are 2 posts, 1 rail, the handrail and the kick strip kept from AppliedRun: 5
        ' children.
        Assert.Equal(5, Kids(run).Length)
    End Sub

    <Fact>
    Public Sub DoubleClickReopensTheAssemblyAndAnotherModelReplacesIt()
        ' A fresh folder per run holds Railing_A and a copy renamed Railing_B, and the registry
        ' points the assembly library at it with a trailing backslash. Finally removes both
        ' whatever the assertions do.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "RailingsTests" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim strModel As String = IO.Path.Combine(TestEnv.DataDir, "Library", "SteelStairs", "AssRailings", "Railing_A.ics")
        IO.File.Copy(strModel, IO.Path.Combine(dir, "Railing_A.ics"))
        IO.File.WriteAllText(IO.Path.Combine(dir, "Railing_B.ics"), IO.File.ReadAllText(strModel).Replace("assembly Railing_A", "assembly Railing_B"))
        m_keyApp.SetValue("IPROSteelAssRailingDir", dir & "\")
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile", "Railing_A")
        Try
            AssDialog(Drop("RailingAssembly", Plate(), 1500, 500, 20)).btnOk.PerformClick()
            ' Railing_A carries assembly attributes, so DblClick returns the assembly dialog.
            Dim dlg As dlgRailingAss = CType(DblClick(Doc.FindByName("Railing_A")), dlgRailingAss)
            Assert.Equal({"3000.00", "800.00", "Railing_A"}, {dlg.txtLength.Text, dlg.txtHeight.Text, dlg.dropBtnRailingAss.Text})
            Assert.Equal(2, dlg.GridParams.Rows.Count)
            ' Choosing Railing_B in the list view before Apply makes the edit replace the model at
            ' the same origin.
            dlg.UltraListViewRailingAss.SelectedItems.Add(dlg.UltraListViewRailingAss.Items.Cast(Of Infragistics.Win.UltraWinListView.UltraListViewItem)().First(Function(i) i.Text = "Railing_B"))
            dlg.btnApply.PerformClick()
            Assert.Equal({"Landing", "Railing_B"}, Doc.TopElements.Select(Function(n) n.Name).ToArray())
            Assert.Equal({3000.0, 0, 20}, Pos(Doc.FindByName("Railing_B")))
            Assert.Equal("Railing_B", Attr(Doc.FindByName("Railing_B"), "IPROAssRailings", "RailingName"))
        Finally
            ' Without the flag, DeleteValue throws on an absent value; the value was set at the
            ' start of this test.
            m_keyApp.DeleteValue("IPROSteelAssRailingDir")
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PostsAreSpacedBetweenTheOffsets()
        Dim r As IPRORailings = Drop("Railings", Plate(), 1500, 500, 20)
        ' Reads the run's length first; the post positions below show it as 3000.
        r.GetLength()
        r.RailingModelName = "Post_40x40"
        r.IntermediateRailModelName = "Bar_20x20"
        r.PlaceIntermediateRail = True
        r.StartOffset = 100
        r.EndOffset = 200
        r.RailingsNumber = 5
        r.PlaceRailings()
        Dim run As ICNode = Doc.FindByName("Railings")
        ' The offsets move the end posts: 3000 - 100 - 20 = 2880 and 200 + 20 = 220. That leaves
        ' four gaps of (2880 - 220) / 4 = 665.
        Assert.Equal({2880.0, 2215, 1550, 885, 220}, Kids(run, "Post_40x40").Select(Function(p) Pos(p)(0)))
        ' Each rail fills one gap between post faces: 665 - 40 = 625.
        Assert.All(Kids(run, "Bar_20x20"), Sub(p) Assert.Equal(625.0, PageValue(p, "Length", 3)))
        ' Fewer posts: the last ones go; one post has no gap for a rail.
        r.RailingsNumber = 1
        r.PlaceRailings()
        Assert.Equal({2880.0}, Kids(run, "Post_40x40").Select(Function(p) Pos(p)(0)))
        Assert.Empty(Kids(run, "Bar_20x20"))
    End Sub

    <Fact>
    Public Sub SlopedFaceTakesPlumbOrPerpendicularPosts()
        ' A stringer rising at 30 degrees; the drop point lies on its top face.
        Dim stringer As ICNode = Scene("part Stringer", "size 3000 300 20", "position 0 0 0 0 1 0 -30", "end")
        ' The drop point lies on the stringer's top face, so the run follows the 30 degree slope.
        Dim dlg As dlgRailings = RunDialog(Drop("Railings", stringer, 1289, 150, 768))
        Assert.True(dlg.ComboPlacement.Visible)
        Assert.Equal(0, dlg.ComboPlacement.SelectedIndex)
        Dim run As ICNode = Doc.FindByName("Railings")
        ' The preview's X axis follows the slope: (cos 30, 0, sin 30), rounded to (0.87, 0, 0.5).
        Assert.Equal({0.87, 0, 0.5}, Pos(Kids(run, "RailingsPreview")(0), 0))
        ' The height in metres times 1000, checked to one decimal, is 800 × cos 30 = 692.8.
        Assert.Equal(692.8, CType(Kids(run, "RailingsPreview")(0), IZSizeBox).Height * 1000, 1)
        dlg.btnApply.PerformClick()
        Dim post As ICNode = Kids(run, "Post_40x40")(0)
        ' Plumb: the post stands upright, longer by W tan 30 and cut at 30 degrees.
        Assert.Equal({0.0, 0, 1}, Pos(post, 2))
        ' With the 40 post, the height is 800 + 40 × tan 30 = 823.094; the angle is in radians,
        ' and 30 degrees is 0.524.
        Assert.Equal({823.094, 0.524}, {PageValue(post, "Height", 3), Math.Round(PageValue(post, "Angle", 3), 3)})
        Assert.Equal({10.0, 0, 28.87}, Pos(post))
        ' Index 1 sets the posts square to the slope: their Z axis becomes (-sin 30, 0, cos 30),
        ' their height the plain 800, and the angle 0.
        dlg.ComboPlacement.SelectedIndex = 1
        dlg.btnApply.PerformClick()
        Assert.Equal({-0.5, 0, 0.87}, Pos(post, 2))
        Assert.Equal({800.0, 0}, {PageValue(post, "Height", 3), PageValue(post, "Angle", 3)})
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndReadBack()
        ' Apply saves the dialog's values, and the Cancel after it leaves them stored, so the
        ' second drop's dialog reads them back.
        Dim dlg As dlgRailings = RunDialog(Drop("Railings", Plate(), 1500, 500, 20))
        dlg.txtHeight.Text = "1100"
        dlg.txtStart.Text = "50"
        dlg.txtEndExtension.Text = "150"
        dlg.UDNumber.Value = 6
        dlg.ToggleHandrail.Checked = False
        dlg.ToggleKickStrip.Checked = True
        dlg.ValidateChildren()
        dlg.btnApply.PerformClick()
        dlg.btnCancel.PerformClick()
        Dim dlg2 As dlgRailings = RunDialog(Drop("Railings", Plate(), 1500, 500, 20))
        Assert.Equal({"1100.00", "50.00", "150.00"}, {dlg2.txtHeight.Text, dlg2.txtStart.Text, dlg2.txtEndExtension.Text})
        Assert.Equal(6D, dlg2.UDNumber.Value)
        Assert.Equal({False, True}, {dlg2.ToggleHandrail.Checked, dlg2.ToggleKickStrip.Checked})
        Assert.Equal("Post_40x40", dlg2.dropBtnRailingElement.Text)
        ' The assembly model the run dialog saves is the one the assembly dialog reads.
        Assert.Equal("Railing_A", GetSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile"))
    End Sub

    <Fact>
    Public Sub StoredHeightOfZeroFallsBackTo800()
        ' A stored height of 0 gives both dialogs the 800 default.
        SaveSetting("IronPROXT-Railings", "Dialog", "Height", "0")
        Try
            ' Finally removes the stored 0 even if an assertion fails.
            Assert.Equal("800.00", RunDialog(Drop("Railings", Plate(), 1500, 500, 20)).txtHeight.Text)
            Assert.Equal("800.00", AssDialog(Drop("RailingAssembly", Plate(), 1500, 500, 20)).txtHeight.Text)
        Finally
            DeleteSetting("IronPROXT-Railings", "Dialog", "Height")
        End Try
    End Sub

    <Fact>
    Public Sub CancelBeforeApplyAndMissingModelFiles()
        Dim landing As ICNode = Plate()
        ' Cancel before any Apply removes the container the drop made.
        RunDialog(Drop("Railings", landing, 1500, 500, 20)).btnCancel.PerformClick()
        Assert.Null(Doc.FindByName("Railings"))
        ' The stored post model has no file, so Apply leaves only the preview in the container and
        ' writes no IPRORailings attribute set.
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingFile", "NoSuchPost")
        RunDialog(Drop("Railings", landing, 1500, 500, 20)).btnApply.PerformClick()
        Dim run As ICNode = Doc.FindByName("Railings")
        Assert.Equal({"RailingsPreview"}, Kids(run).Select(Function(k) k.Name))
        Assert.Null(run.AttributeMgr.GetAttributeSet("IPRORailings"))
        ' A missing handrail leaves the posts, their settings and the rest of the run.
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingFile", "Post_40x40")
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedHandrailFile", "NoSuchHandrail")
        RunDialog(Drop("Railings", landing, 1500, 500, 20)).btnApply.PerformClick()
        ' Earlier containers stay in the scene, so the newest top element is taken rather than a
        ' search by name.
        run = Doc.TopElements.Last()
        Assert.NotEmpty(Kids(run, "Post_40x40"))
        Assert.Equal("Post_40x40", Attr(run, "IPRORailings", "RailingName"))
        SaveSetting("IronPROXT-Railings", "Dialog", "SelectedRailingAssFile", "NoSuchAssembly")
        Dim dlgA As dlgRailingAss = AssDialog(Drop("RailingAssembly", landing, 1500, 500, 20))
        ' Or evaluates both sides, so this holds only when both buttons are disabled.
        Assert.False(dlgA.btnOk.Enabled Or dlgA.btnApply.Enabled)
        Assert.Contains("NoSuchAssembly", dlgA.StatusLabel.Text)
    End Sub

    <Fact>
    Public Sub DropThicknessComesFromTheElementUnderTheRun()
        Dim steel As New IPROSteels With {.IDTypeComponent = 1, .IDNormativa = 0, .UserNormative = "EN", .FileData = "HE.dat",
            .FileMaterial = "Steel.mat", .Normative = "EN", .NormativeDescription = "EN", .Code = "HE 100 A", .Material = "S235", .Length = 1000}
        Dim r As New IPRORailings
        ' The thickness read runs here with only the page set: no drop, container or preview.
        SetF(r, "m_objPage", Doc)
        ' A "Thickness" parameter, a sheet metal's thickness, a steel's (the HE web), else none.
        For Each t In {(Plate(), 20.0), (Scene("part Sheet", "kind sheetmetal", "thickness 3", "end"), 3.0),
                       (CType(steel.Create(New Placement With {.Parent = Doc.shape}), ICNode), 5.0), (Scene("part Block", "size 100 100 100", "end"), 0.0)}
            CallP(r, "GetThicknessOfElementOnDrop", t.Item1)
            ' The result is read from the private m_dblElmDropThickness to six decimals; the
            ' block, with none of the three sources, gives 0.
            Assert.Equal(t.Item2, CDbl(r.GetType().GetField("m_dblElmDropThickness", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(r)), 6)
        Next
    End Sub

    <Fact>
    Public Sub EdgeHitTakesTheUpwardFaceBesideIt()
        Dim landing As ICNode = Plate()
        Dim body As ICBody = CType(CType(landing, IZPart).GetBody(True), ICBody)
        Dim faces As Integer() = CType(body.GetFaceIds(), Object()).Cast(Of Integer)().ToArray()
        Dim pt As IZMathPoint = Nothing, nrm As IZMathVector = Nothing
        ' Finds the face whose mid-point normal points up (Z above 0.9). nrm is read after each
        ' GetFaceMidInfo call, which fills it.
        Dim top As Integer = faces.First(Function(f)
                                             body.GetFaceMidInfo(f, pt, nrm)
                                             Return nrm.Z > 0.9
                                         End Function)
        Dim r As New IPRORailings
        ' Each outer edge of the top face also borders a side face; given that edge and a point at
        ' the origin, GetTopFace must still return the upward one.
        For Each e In CType(body.GetOuterEdgeIds(top), Object())
            Assert.Equal(top, CallP(r, "GetTopFace", landing, New ZMathPoint(), e))
        Next
    End Sub
End Class
