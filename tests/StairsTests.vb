Imports ICStandIn
Imports interop.ICApiIronCAD
Imports Profilati

''' <summary>
''' Steel stairs: the drop and the double click (behind their licence checks), dlgSteelStairs' Apply, OK and Cancel,
''' the settings and library-folder dialogs, and the size rules the stair rests on.
''' </summary>
Public Class StairsTests
    Inherits SceneTest

    Private ReadOnly m_strItem As String

    Public Sub New()
        MyBase.New("IronPROXT-SteelStairs")
        m_strItem = IO.Path.Combine(TestEnv.DataDir, "Catalog", "SteelStairs.ics")
        ' What the settings dialog writes for the EN U channels (UPN).
        For Each kv In {"SteelType|3", "IDNorma|0", "Normative|EN 10279", "DataFile|UPN.dat", "UserLibFolder|", "Material|S235"}
            SaveSetting("IronPROXT-SteelStairs", "LateralSteel", kv.Split("|"c)(0), kv.Split("|"c)(1))
        Next
    End Sub

    ''' <summary>The catalogue item dropped and selected, the drop handler's work after its licence check, and the
    ''' dialog it opens given the focus (which reads the preview's box).</summary>
    Private Function NewStair(ByRef stair As IPROSteelStairs) As dlgSteelStairs
        Dim ass As ICNode = Doc.LoadFile(m_strItem)(0)
        Doc.Select(ass)
        stair = New IPROSteelStairs()
        stair.PlaceDroppedStair(ass, Doc.MakeHook(Nothing, 0, 0, 0), m_cApp, True)
        Return Focused(Application.OpenForms.OfType(Of dlgSteelStairs)().Single())
    End Function

    ''' <summary>The stair's children carrying the attribute set, in child order.</summary>
    Private Function Tagged(ByVal strSet As String) As List(Of ICNode)
        Dim ass As IZElement = Doc.TopElements.Last()
        Return CType(ass.GetChildren(), Object()).Cast(Of ICNode)().Where(Function(n) CType(n, IZElement).AttributeMgr.GetAttributeSet(strSet) IsNot Nothing).ToList()
    End Function

    Private Shared Function Pos(ByVal n As ICNode) As Double()
        Dim x, y, z As Double
        CType(n, IZSceneElement).GetPositionTransform().GetTranslation(x, y, z)
        Return {Math.Round(x * 1000, 3), Math.Round(y * 1000, 3), Math.Round(z * 1000, 3)}
    End Function

    Private Function StairAttr(ByVal strName As String) As Object
        Return CType(Doc.TopElements.Last(), IZElement).AttributeMgr.GetAttributeSet("IPROSteelStairs")(strName).AttributeValue
    End Function

    <Fact>
    Public Sub PlaceIsRefusedAndBehindItsCheckApplyBuildsTheStair()
        ' Without stored settings the drop asks for them first; cancelled, the stair dialog closes and takes its stair away.
        DeleteSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative")
        Dim ass As ICNode = Doc.LoadFile(m_strItem)(0)
        Doc.Select(ass)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub() Application.OpenForms.OfType(Of dlgSteelStairsSettings)().ToList().ForEach(Sub(f) f.btnCancel.PerformClick())
            t.Start()
            Assert.StartsWith("Settings are not valid", MessageOf(Sub() Call New IPROSteelStairs().PlaceDroppedStair(ass, Doc.MakeHook(Nothing, 0, 0, 0), m_cApp, True)))
        End Using
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelStairs)())
        Assert.Empty(Doc.TopElements)
        SaveSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative", "EN 10279")
        ' With no dialog left open the next drop goes on to the licence check, which refuses it.
        Doc.Drop(m_strItem)
        Assert.Empty(Doc.TopElements)
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelStairs)())

        Dim st As IPROSteelStairs = Nothing
        Dim dlg As dlgSteelStairs = NewStair(st)
        Assert.Equal({"3000.00", "2800.00", "1000.00", "43.03", "16", "175.00"}, {dlg.txtLength.Text, dlg.txtHeight.Text, dlg.txtWidth.Text, dlg.txtAngle.Text, dlg.txtSteps.Text, dlg.txtStepRealClimb.Text})
        dlg.btnApply.PerformClick()

        ' Side channels UPN 100 (B 50) inside the width, turned by 90° - 43.03° onto the slope, cut flat on the floor.
        Dim dx As ICNode = Tagged("IPROSteelStairs_SteelDX").Single(), sx As ICNode = Tagged("IPROSteelStairs_SteelSX").Single()
        Assert.Equal(950.0, Pos(dx)(0))
        Assert.Equal(50.0, Pos(sx)(0))
        Assert.EndsWith(" (R)", CType(dx, IZPart).BOMPartNumber)
        Assert.EndsWith(" (L)", CType(sx, IZPart).BOMPartNumber)
        Assert.Equal("46.975", Custom(dx, "Start Cut Angle"))
        Assert.Equal({"90", "270"}, {Custom(dx, "Start Orientation Cut Angle"), Custom(sx, "Start Orientation Cut Angle")})
        ' 2800 / 170 gives 16 risers of 175; the landing's level gets none (the dialog's default), so 15 steps
        ' between the channels, screwed through their 6 mm web.
        Dim steps As List(Of ICNode) = Tagged("IPROSteelStairsStep")
        Assert.Equal(15, steps.Count)
        Assert.Equal({50.0, 187.5, 175.0}, Pos(steps(0)))
        Assert.Equal({50.0, 2812.5, 2625.0}, Pos(steps(14)))
        Assert.Equal({900.0, 6.0}, {PageValue(steps(0), "Width", 3), PageValue(steps(0), "ScrewOffset", 3)})
        ' Landing of the stair's width: three channels and a plate grown by the step left out.
        Assert.Equal(3, Tagged("IPROSteelStairs_SteelLanding").Count)
        Dim land As ICNode = Tagged("IPROSteelStairs_LandingElement").Single()
        Assert.Equal({50.0, 3000.0, 2800.0}, Pos(land))
        Assert.Equal({1000.0, 900.0}, {PageValue(land, "Depth", 3), PageValue(land, "Width", 3)})
        Assert.Equal({2800.0, 16.0, 0.0}, {CDbl(StairAttr("StairsHeight")), CDbl(StairAttr("StepNumber")), CDbl(StairAttr("SteelPlacement"))})
        Assert.Equal("UPN 100", StairAttr("SteelMeasure"))
        ' Lowering the preview and applying again resets the same landing channels and joins them anew.
        Dim beams As List(Of ICNode) = Tagged("IPROSteelStairs_SteelLanding")
        CType(st.PreviewPart, IZSizeBox).Width = 2.0
        Focused(dlg).btnApply.PerformClick()
        Assert.Equal(beams, Tagged("IPROSteelStairs_SteelLanding"))
        Assert.Equal({"UPN 100 L=1164.861", "50,3015.139,1950"}, {beams(0).Name, String.Join(",", Pos(beams(0)))})

        dlg.btnOk.PerformClick()
        Assert.True(dlg.IsDisposed)
        Assert.Null(Doc.FindByName("StairPreview"))
        Assert.Single(Doc.TopElements)

        ' Cancel on a new stair not applied takes it away.
        NewStair(st).btnCancel.PerformClick()
        Assert.Single(Doc.TopElements)
    End Sub

    <Fact>
    Public Sub PlateSizesTypedInTheirDropDownAreValidated()
        Dim st As IPROSteelStairs = Nothing
        Dim dlg As dlgSteelStairs = NewStair(st)
        dlg.ToggleLatLibrary.Checked = True
        ' A plate height under 60 is reset when the focus leaves its box, and when the drop-down closes.
        dlg.dropBtnLatDim.DropDown()
        dlg.txtLatHeight.Focus()
        dlg.txtLatHeight.Text = "20"
        dlg.txtLatWidth.Focus()
        Assert.Equal("60", dlg.txtLatHeight.Text)
        dlg.txtLatHeight.Focus()
        dlg.txtLatHeight.Text = "30"
        dlg.dropBtnLatDim.CloseUp()
        Assert.Equal("60", dlg.txtLatHeight.Text)
        dlg.btnApply.PerformClick()
        Dim plates As List(Of ICNode) = CType(CType(Doc.TopElements.Last(), IZElement).GetChildren(), Object()).Cast(Of ICNode)().Where(Function(n) n.Name = "Lateral_C").ToList()
        Assert.Equal({60.0, 60.0}, plates.Select(Function(n) PageValue(n, "Height")))
    End Sub

    <Fact>
    Public Sub KeysInADropDownGoToItsBoxesAndItsCloseGivesTheFocusBack()
        Dim st As IPROSteelStairs = Nothing
        Dim dlg As dlgSteelStairs = NewStair(st)
        dlg.ToggleLatLibrary.Checked = True
        dlg.dropBtnLatDim.Focus()
        Press(Keys.Space)
        dlg.txtLatHeight.Focus()
        dlg.txtLatHeight.SelectAll()
        ' Tab leaves the plate height, which resets 25 to 60, for the width; Enter reaches the width's own handler,
        ' which moves on to the thickness.
        Press(Keys.D2, Keys.D5, Keys.Tab, Keys.Enter)
        Assert.Equal("60", dlg.txtLatHeight.Text)
        Assert.True(dlg.txtLatTh.Focused)
        Assert.True(dlg.dropBtnLatDim.IsDroppedDown)
        ' Escape closes it and gives the focus back to its button: no hidden box takes the keys typed then.
        Press(Keys.Escape, Keys.D2, Keys.D5)
        Assert.False(dlg.dropBtnLatDim.IsDroppedDown)
        Assert.True(dlg.dropBtnLatDim.Focused)
        Assert.Equal({"60", "5.00"}, {dlg.txtLatHeight.Text, dlg.txtLatTh.Text})
    End Sub

    <Fact>
    Public Sub OkAndCancelCloseTheDialogWhenOnlyABoxWithoutTheFocusRefuses()
        Dim st As IPROSteelStairs = Nothing
        Dim dlg As dlgSteelStairs = NewStair(st)
        ' A landing 500 deep, then steps 600 deep: the landing's box, left as it is, no longer takes its value.
        dlg.txtLandingDepth.Focus()
        dlg.txtLandingDepth.Text = "500"
        dlg.txtDepth.Focus()
        dlg.txtDepth.Text = "600"
        Click(dlg.btnOk)
        Assert.True(dlg.IsDisposed)
        Assert.Single(Doc.TopElements)
        ' The next dialog opens with that pair. The landing's box with the focus keeps Cancel from running; corrected, it lets it.
        dlg = NewStair(st)
        dlg.txtLandingDepth.Focus()
        Click(dlg.btnCancel)
        Assert.False(dlg.IsDisposed)
        dlg.txtLandingDepth.Text = "700"
        Click(dlg.btnCancel)
        Assert.True(dlg.IsDisposed)
        Assert.Single(Doc.TopElements)
    End Sub

    <Fact>
    Public Sub EditReadsTheStairBackAndApplyRebuildsIt()
        Dim st As IPROSteelStairs = Nothing
        Dim dlg As dlgSteelStairs = NewStair(st)
        dlg.btnApply.PerformClick()
        dlg.btnOk.PerformClick()
        Dim ass As ICNode = Doc.TopElements.Single()
        Doc.Select(ass)
        ' The host's double click is refused by the licence check.
        Assert.True(Doc.DblClick(ass))
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelStairs)())

        Dim st2 As New IPROSteelStairs()
        st2.EditStair(ass, m_cApp)
        Dim dlg2 As dlgSteelStairs = Focused(Application.OpenForms.OfType(Of dlgSteelStairs)().Single())
        Assert.Equal({"3000.00", "2800.00", "1000.00", "UPN 100"}, {dlg2.txtLength.Text, dlg2.txtHeight.Text, dlg2.txtWidth.Text, dlg2.ComboMeasure.Text})
        Assert.True(dlg2.ToggleLanding.Checked)
        Assert.False(dlg2.btnTriBall.Visible)

        ' The user drags the new preview's height handle down to 2000 and comes back to the dialog.
        Dim preview As ICNode = Doc.FindByName("StairPreview")
        Assert.Same(ass, preview.ParentShape)
        CType(preview, IZSizeBox).Width = 2.0
        Focused(dlg2).btnApply.PerformClick()
        ' 2000 / 170 gives 11 risers of 181.82; the edit keeps the step at the landing's level (the _Last model).
        Dim steps As List(Of ICNode) = Tagged("IPROSteelStairsStep")
        Assert.Equal(11, steps.Count)
        Assert.Equal("Step_Grating_Last", steps.Last().Name)
        Assert.Equal(2000.0, Pos(steps.Last())(2))
        Assert.Equal(2000.0, CDbl(StairAttr("StairsHeight")))
        Assert.Equal(3250.0, Pos(Tagged("IPROSteelStairs_LandingElement").Single())(1))
        dlg2.btnCancel.PerformClick()
        Assert.Null(Doc.FindByName("StairPreview"))
        Assert.Single(Doc.TopElements)
    End Sub

    <Fact>
    Public Sub SettingsAndLibraryFolderDialogsWriteTheRegistryAndTheStairUsesThem()
        Dim ds As New dlgSteelStairsSettings With {.SteelType = 3}
        ds.Show()
        Assert.Equal({"UPN", "EN", "EN 10279", "S235"}, {ds.ComboSteelType.Text, ds.ComboNorma.Text, ds.ComboNormative.Text, ds.ComboMaterial.Text})
        ds.ComboSteelType.SelectedIndex = 1
        ds.btnOk.PerformClick()
        Assert.Equal({"19", "UPE.dat"}, {GetSetting("IronPROXT-SteelStairs", "LateralSteel", "SteelType"), GetSetting("IronPROXT-SteelStairs", "LateralSteel", "DataFile")})

        ' A steps folder of the user's, with one model of another name.
        Dim strSteps As String = IO.Path.Combine(IO.Path.GetTempPath(), "StairsTests.Steps" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(strSteps)
        IO.File.WriteAllText(IO.Path.Combine(strSteps, "Step_Plate.ics"), IO.File.ReadAllText(IO.Path.Combine(TestEnv.DataDir, "Library", "SteelStairs", "Steps", "Step_Grating.ics")).Replace("Step_Grating", "Step_Plate"))
        Try
            Dim dd As New dlgSteelStairsDir
            dd.Show()
            Assert.True(dd.btnApply.Enabled)
            dd.txtStepsFolder.Text = strSteps
            dd.btnApply.PerformClick()
            Assert.Equal(DialogResult.OK, dd.DialogResult)
            Assert.Equal(strSteps & "\", Utils.GetStairsStepsFolder())

            Dim st As IPROSteelStairs = Nothing
            Dim dlg As dlgSteelStairs = NewStair(st)
            Assert.Equal("UPE 120", dlg.ComboMeasure.Text)
            Assert.Equal("Step_Plate", dlg.dropBtnStepElement.Text)
            dlg.btnApply.PerformClick()
            Assert.StartsWith("UPE 120", Tagged("IPROSteelStairs_SteelDX").Single().Name)
            Assert.All(Tagged("IPROSteelStairsStep"), Sub(n) Assert.Equal("Step_Plate", n.Name))
        Finally
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\", True)
                For Each v In key.GetValueNames().Where(Function(s) s.StartsWith("IPROSteel") AndAlso s.EndsWith("Dir"))
                    key.DeleteValue(v)
                Next
            End Using
            IO.Directory.Delete(strSteps, True)
        End Try
    End Sub

    <Fact>
    Public Sub StepCountClimbAngleAndTheSizeSetters()
        Dim st As IPROSteelStairs = Nothing
        NewStair(st)
        Dim box As IZSizeBox = CType(st.PreviewPart, IZSizeBox)
        ' Whole risers of at least the climb fill the height; without a landing its level has no step.
        Assert.Equal(16, st.GetNumberOfSteps())
        Assert.Equal(175.0, st.GetRealClimb(), 6)
        st.PlaceLanding = False
        Assert.Equal(15, st.GetNumberOfSteps())
        st.StepNumberSetByUser = True
        st.StepNumber = 13
        Assert.Equal(200.0, st.GetRealClimb(), 6)
        st.StepNumberSetByUser = False
        Assert.Equal(Math.Atan(2800 / 3000.0) * 180 / Math.PI, st.GetStairAngle(), 9)

        ' A height with fewer than three risers is refused, in the box as well.
        st.SetStairHeight(500)
        Assert.Equal(2.8, box.Width, 9)
        st.SetStairHeight(2000)
        Assert.Equal(2.0, box.Width, 9)
        ' A box dragged below two risers is pushed back to the last height.
        box.Width = 0.3
        Assert.Equal(2000.0, st.GetStairHeight())
        Assert.Equal(2.0, box.Width, 9)
        ' The angle keeps the sloped length and gives the height; length and width go to the box.
        st.SetStairAngle(30)
        Assert.Equal(Math.Sqrt(3000 ^ 2 + 2000 ^ 2) / 2, st.GetStairHeight(), 6)
        st.SetStairLength(4000)
        Assert.Equal(4.0, box.Length, 9)
        st.SetStairWidth(1200)
        Assert.Equal(1.2, box.Height, 9)
        Assert.Equal(1200.0, st.GetStairWidth(), 6)
    End Sub

    <Fact>
    Public Sub AClimbOverTheHeightKeepsTheStepsOnTheStair()
        Dim st As IPROSteelStairs = Nothing
        Dim dlg As dlgSteelStairs = NewStair(st)
        ' Without a landing a climb over half the 2800 height leaves no step; back at 170 the 15 steps return.
        dlg.ToggleLanding.Checked = False
        st.StepClimb = 1500
        dlg.btnApply.PerformClick()
        For Each iClimb In {170, 1500, 170}
            st.StepClimb = iClimb
            st.PlaceStepsOnStairs()
            Assert.Equal(If(iClimb = 170, 15, 0), Tagged("IPROSteelStairsStep").Count)
        Next
        ' With the landing a climb over the whole height leaves two risers sharing it: the one step sits halfway up.
        st.PlaceLanding = True
        st.StepClimb = 3000
        st.PlaceStepsOnStairs()
        Assert.Equal({1400.0}, Tagged("IPROSteelStairsStep").Select(Function(n) Pos(n)(2)))
    End Sub
End Class
