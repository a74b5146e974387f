Imports ICStandIn
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports Profilati

''' <summary>
''' Steel profiles: the insert (drop), edit (double-click) and update jobs, the dialog's tools and the rules they rest on.
''' The licence stand-in refuses, so the full dialog is reached behind the check, through PlaceDroppedSteel. The dialog
''' keeps its settings under "IronPROXT-Steels", which other tests touch too: hence the collection.
''' </summary>
<Collection("IronPROXT-Steels settings")>
Public Class SteelsTests
    Inherits SceneTest

    Public Sub New()
        MyBase.New("IronPROXT-Steels")
    End Sub

    Private Function Dlg() As dlgSteels
        Return Application.OpenForms.OfType(Of dlgSteels)().Last()
    End Function

    ''' <summary>The drop handler's work after its licence check, with a licence: the dialog in insert mode.</summary>
    Private Function Insert(Optional ByVal onElement As ICNode = Nothing, Optional ByVal dZ As Double = 0) As dlgSteels
        Dim info As IcsInfo = IcsLoader.Load(Doc, IO.Path.Combine(TestEnv.DataDir, "Catalog", "Steel.ics"), Doc.shape)
        Call New IPROSteels().PlaceDroppedSteel(info.Elements(0), Doc.MakeHook(onElement, 0, 0, dZ), False)
        Return Dlg()
    End Function

    ''' <summary>An HE of EN 10365 made as the steel dialog makes it, with its BOM data and the end tapers given.</summary>
    Private Function NewHE(ByVal strCode As String, ByVal dLen As Double, Optional ByVal dStartTaper As Double = 0, Optional ByVal iStartOrient As Integer = 0,
                           Optional ByVal dEndTaper As Double = 0, Optional ByVal iEndOrient As Integer = 0) As ICNode
        Return NewSteel(dLen, strCode:=strCode, strNormative:="EN 10365", setUp:=Sub(c)
                                                                                     c.UserNormative = "EN"
                                                                                     c.NormativeDescription = "HE wide flange beams"
                                                                                     c.NumOfDecimalInLen = 3
                                                                                     c.AddToBOM = True
                                                                                     c.StartTaperAngle = dStartTaper
                                                                                     c.StartTaperOrientation = iStartOrient
                                                                                     c.EndTaperAngle = dEndTaper
                                                                                     c.EndTaperOrientation = iEndOrient
                                                                                 End Sub)
    End Function

    Private Shared Function Extrude(ByVal part As ICNode) As Object
        Return part.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(1)
    End Function

    Private Shared Function Size(ByVal part As ICNode) As Double()
        Dim sb As Object = Extrude(part).Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        Return {CDbl(sb.Variable(EyeSizeboxComponentVariables.triLength).Value), CDbl(sb.Variable(EyeSizeboxComponentVariables.triWidth).Value),
                CDbl(sb.Variable(EyeSizeboxComponentVariables.triHeight).Value)}
    End Function

    Private Shared Function GlobalOrigin(ByVal part As ICNode) As Double()
        Dim x As Double, y As Double, z As Double
        CType(part, IZSceneElement).GetTransformToGlobal().GetTranslation(x, y, z)
        Return {Math.Round(x * 1000, 3), Math.Round(y * 1000, 3), Math.Round(z * 1000, 3)}
    End Function

    <Fact>
    Public Sub DropOpensTheDialogThatBuildsTheSteelAndCancelRemovesIt()
        ' From the drop handler: the licence refuses, so the restricted form builds the preview with the saved settings.
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "Steel.ics"))
        Dim d As dlgSteels = Dlg()
        Assert.False(d.TabData.Visible)
        Assert.Equal({100.0, 96.0, 100.0}, Size(Doc.TopElements(0)))
        d.btnCancel.PerformClick()
        Assert.Empty(Doc.TopElements)

        ' Behind the licence check: measure, material, length and a start cut, then OK.
        d = Insert()
        d.ComboMeasure.SelectedIndex = 1
        d.ComboMaterial.SelectedIndex = 1
        d.txtLength.Text = "1500"
        d.ToggleCutStart.Checked = True
        d.btnOk.PerformClick()
        Dim part As ICNode = Assert.Single(Doc.TopElements)
        Assert.Equal({120.0, 114.0, 1500.0}, Size(part))
        Assert.Equal(2, CInt(part.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Count))
        Assert.Equal(10, Connectors(part).Length)
        ' The top side connectors face as the bottom ones: T2's Z axis is B2's.
        Dim zOf = Function(i As Integer) CType(CType(part, IZConnectorMgr).GetConnectorTransformByIndex(i).Data, Double()).Skip(8).Take(3).Select(Function(v) Math.Round(v, 6)).ToArray()
        Assert.Equal(zOf(3), zOf(7))
        Dim var As Object = part.Components(EyeShapeComponentTypes.triVariable).Item(1)
        Assert.Equal("HE 120 A", var.Variable(EyeVariableComponentVariables.triName, 14).Value)
        Assert.Equal(1500.0, CDbl(part.AttributeMgr.GetAttributeSet("IPROSteel")("Length").AttributeValue))
        Assert.Equal("1500", Custom(part, "Length"))
        Assert.Equal("HE 120 A L=1500", part.BOMPartNumber)
        Assert.Equal("HE wide flange beams HE 120 A S355", part.BOMDescription)
        Assert.Equal("HE 120 A L=1500", part.Name)
        Assert.Equal(RGB(160, 160, 170), CType(part, IZPart).SurfaceFinish.Color)
        Assert.Equal(7850.0, CType(part, IZPartProperty).MassDensity)
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteels)())
    End Sub

    <Fact>
    Public Sub DropNearTheEndOfASteelAttachesTheNewOneThere()
        Dim first As ICNode = NewHE("HE 140 A", 1500)
        ' Dropped in the middle: the settings are copied, nothing is attached.
        Dim d As dlgSteels = Insert(first, 750)
        Assert.Equal("HE 140 A", d.ComboMeasure.Text)
        Assert.False(d.btnTop.Enabled)
        d.btnCancel.PerformClick()
        ' Near the end: the new steel starts where the first one ends.
        d = Insert(first, 1450)
        d.btnApply.PerformClick()
        Dim second As ICNode = Doc.TopElements(1)
        Assert.Equal({0.0, 0.0, 1500.0}, GlobalOrigin(second))
        ' The connector buttons: a top point on the side of the first steel, then the ends again.
        d.BtnTop1.PerformClick()
        Assert.NotEqual({0.0, 0.0, 1500.0}, GlobalOrigin(second))
        d.btnTop.PerformClick()
        Assert.Equal({0.0, 0.0, 1500.0}, GlobalOrigin(second))
    End Sub

    <Fact>
    Public Sub DoubleClickEditsTheSteelAndApplyRebuildsIt()
        Dim part As ICNode = NewHE("HE 100 A", 1000)
        Assert.True(Doc.DblClick(part))
        Dim d As dlgSteels = Dlg()
        Assert.Equal("HE 100 A", d.ComboMeasure.Text)
        Assert.Equal("1000", d.txtLength.Text)
        d.ComboMeasure.SelectedIndex = 2
        d.txtLength.Text = "2000"
        d.btnApply.PerformClick()
        Assert.Equal({140.0, 133.0, 2000.0}, Size(part))
        Assert.Equal("HE 140 A", part.Components(EyeShapeComponentTypes.triVariable).Item(1).Variable(EyeVariableComponentVariables.triName, 14).Value)
        Assert.Equal("2000", Custom(part, "Length"))
        Assert.Equal(1, CInt(part.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Count))
    End Sub

    <Fact>
    Public Sub UpdateFollowsTheSizeBoxBehindTheLicenceCheck()
        Dim part As ICNode = NewHE("HE 100 A", 1000)
        Extrude(part).Components(EyeShapeComponentTypes.triSizeBox).Item(1).Variable(EyeSizeboxComponentVariables.triHeight).Value = 1200
        ' The host's update: PreUpdate's licence check refuses, so the part keeps its data.
        Assert.Equal(2, Doc.UpdateElement(part))
        Assert.Equal("1000", Custom(part, "Length"))
        ' What PreUpdate does behind the check: the stretched length goes into the BOM data and the end connector.
        Dim cSteel As New IPROSteels(part)
        Assert.Equal(1200.0, cSteel.Length)
        cSteel.setBOMInformations(part)
        cSteel.updateTaperReshape(part)
        Assert.Equal("1200", Custom(part, "Length"))
        Assert.Equal("HE 100 A L=1200", part.BOMPartNumber)
        Assert.Equal(1.2, CType(part, IZConnectorMgr).GetConnectorPositionByIndex(1).Z, 6)
    End Sub

    <Fact>
    Public Sub LegacyProfilPartsBecomeSteels()
        Dim part As ICNode = NewHE("HE 100 A", 800)
        Dim var As Object = part.Components(EyeShapeComponentTypes.triVariable).Item(1)
        var.Variable(EyeVariableComponentVariables.triName, 1).Value = "ProfilHE"
        var.Variable(EyeVariableComponentVariables.triName, 22).Value = "Profilati.ProfilHE"
        Utils.ResetShapeBehavior(part)
        Utils.SetShapeBehavior(part, "{30CA9B0A-C04C-11D4-8586-00E08110F9CF}")
        part.BOMPartNumber = ""
        Assert.Equal(2, Doc.UpdateElement(part))
        Assert.Equal("Steel", var.Variable(EyeVariableComponentVariables.triName, 1).Value)
        Assert.Equal("Profilati.IPROSteels", var.Variable(EyeVariableComponentVariables.triName, 22).Value)
        Assert.Equal("{30CA9B16-C04C-11D4-8586-00E08110F9CF}", Doc.AddOnClassId(part))
        Assert.Equal("HE 100 A L=800", part.BOMPartNumber)
        ' A legacy double-click opens the steel dialog on the part.
        Utils.ResetShapeBehavior(part)
        Utils.SetShapeBehavior(part, "{30CA9B0A-C04C-11D4-8586-00E08110F9CF}")
        Assert.True(Doc.DblClick(part))
        Assert.Equal("800", Dlg().txtLength.Text)
    End Sub

    <Fact>
    Public Sub DialogToolsRoundMeasureListAndKeepTheSelection()
        Dim d As dlgSteels = Insert()
        Dim part As ICNode = Doc.TopElements(0)
        d.txtLength.Text = "1234.5678"
        d.ComboRound.SelectedIndex = 2
        Assert.Equal("1234.57", d.txtLength.Text)
        ' Calculate Length reads the extrude stretched in the scene.
        Extrude(part).Components(EyeShapeComponentTypes.triSizeBox).Item(1).Variable(EyeSizeboxComponentVariables.triHeight).Value = 2000
        d.btnCalcLen.PerformClick()
        Assert.Equal("2000", d.txtLength.Text)
        ' A value picked from the list of a custom title goes into the grid cell.
        d.GridCustom.Rows(0).Cells(0).Value = "Supplier"
        d.GridCustom.CurrentCell = d.GridCustom.Rows(0).Cells(1)
        Assert.Equal(2, d.ComboCustomValues.Items.Count)
        d.ComboCustomValues.SelectedIndex = 1
        Assert.Equal("Steelworks Ltd", d.GridCustom.Rows(0).Cells(1).Value)
        d.btnApply.PerformClick()
        Assert.Equal("Steelworks Ltd", Custom(part, "Supplier"))
        ' Entering Apply checks the selection: the part is selected again.
        Doc.Select()
        GetType(Control).GetMethod("OnMouseEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.btnApply, {EventArgs.Empty})
        Assert.Same(part, Assert.Single(Doc.SelectedElements))
    End Sub

    <Fact>
    Public Sub PartNumberModesPrefixesAndPartName()
        Dim d As dlgSteels = Insert()
        Dim part As ICNode = Doc.TopElements(0)
        d.TogglePNPrefix.Checked = True
        d.txtBOMPrefix.Text = "P-"
        d.ComboPartName.SelectedIndex = 1
        d.ToggleUserNamePrefix.Checked = True
        d.txtUserNamePrefix.Text = "U-"
        d.btnApply.PerformClick()
        Assert.Equal("P-HE 100 A L=100", part.BOMPartNumber)
        Assert.Equal("U-HE wide flange beams HE 100 A S235", part.Name)
        ' Mode 1 keeps what is typed; mode 3 computes the description only.
        d.ComboPNMode.SelectedIndex = 1
        d.txtPN.Text = "MY-PN"
        d.txtDescr.Text = "My beam"
        d.btnApply.PerformClick()
        Assert.Equal({"MY-PN", "My beam"}, {part.BOMPartNumber, part.BOMDescription})
        d.ComboPNMode.SelectedIndex = 3
        d.btnApply.PerformClick()
        Assert.Equal({"MY-PN", "HE wide flange beams HE 100 A S235"}, {part.BOMPartNumber, part.BOMDescription})
        ' A template with "@" names the part on its own: RHS "<C>x<S> L=<L>@<C>x<S>", description with <Md>.
        d.ComboPNMode.SelectedIndex = 0
        d.ComboPartName.SelectedIndex = 0
        d.ToggleUserNamePrefix.Checked = False
        d.dropBtnSteel.DropDown()
        d.OptS7.Checked = True
        d.ComboMeasure.SelectedIndex = 0
        d.ComboThickness.SelectedIndex = 1
        d.ComboMaterial.SelectedIndex = 1
        d.btnApply.PerformClick()
        Assert.Equal("P-RHS 100x50x4 L=100", part.BOMPartNumber)
        Assert.Equal("RHS 100x50x4", part.Name)
        Assert.Equal("Rectangular hollow sections RHS 100x50x4 Structural steel S355J2", part.BOMDescription)
    End Sub

    <Fact>
    Public Sub EndTapersGiveDraftsConnectorsAndCutTypes()
        Dim d As dlgSteels = Insert()
        Dim part As ICNode = Doc.TopElements(0)
        d.ToggleStartSection.Checked = True
        d.txtAngleStart.Text = "30"
        d.ComboOrientStart.SelectedIndex = 1
        d.ToggleEndSection.Checked = True
        d.txtAngleEnd.Text = "45"
        d.ComboOrientEnd.SelectedIndex = 3
        d.btnOk.PerformClick()
        Dim sweep As Object = Extrude(part).Components(EyeShapeComponentTypes.triSweep).Item(1)
        Assert.Equal(-30.0, CDbl(sweep.Variable(EyeSolidComponentVariables.triDraftPlaneBottom).Value))
        Assert.Equal(270.0, CDbl(sweep.Variable(EyeSolidComponentVariables.triDraftPlaneOrientTop).Value))
        Assert.Equal({"IPROSteels_N", "IPROSteels_N"}, Connectors(part))
        Assert.Equal("M, a=30, b=45", Custom(part, "Cut Type"))
        ' The edit dialog reads the tapers back.
        Doc.DblClick(part)
        Assert.True(Dlg().ToggleEndSection.Checked)
        Assert.Equal({"45", "3"}, {Dlg().txtAngleEnd.Text, CStr(Dlg().ComboOrientEnd.SelectedIndex)})
        ' Other cut types.
        Assert.Equal("F, a=30", Custom(NewHE("HE 100 A", 500, 30, 1), "Cut Type"))
        Assert.Equal("B, a=45", Custom(NewHE("HE 100 A", 500, 0, 0, 45, 2), "Cut Type"))
        Assert.Equal("K, a=30, b=45", Custom(NewHE("HE 100 A", 500, 30, 0, 45, 2), "Cut Type"))
    End Sub

    <Fact>
    Public Sub DataRoundTripsThroughTheVariableComponent()
        Dim part As ICNode = NewHE("HE 120 A", 1234.5)
        Dim c As New IPROSteels(part)
        Assert.Equal({"1", "EN 10365", "HE 120 A", "HE.dat", "S235", "Steel.mat", "HE wide flange beams", "EN", "3"},
                     {CStr(c.IDTypeComponent), c.Normative, c.Code, c.FileData, c.Material, c.FileMaterial, c.NormativeDescription, c.UserNormative, CStr(c.NumOfDecimalInLen)})
        Assert.Equal(1234.5, c.Length)
        Assert.True(c.CreateConnectors)
        ' Prefixes and modes too; the caps read the same slots.
        c.AddPrefixTOPartNumber = True : c.PrefixPartNumber = "P-" : c.AddPrefixTOUserName = True : c.PrefixUserName = "U-"
        c.PartNameMode = 2 : c.PartNumberAuto = 3 : c.Thickness = 4
        c.setBOMInformations(part)
        Dim r As New IPROSteels(part)
        Assert.Equal({"True", "P-", "True", "U-", "2", "3", "4"},
                     {CStr(r.AddPrefixTOPartNumber), r.PrefixPartNumber, CStr(r.AddPrefixTOUserName), r.PrefixUserName, CStr(r.PartNameMode), CStr(r.PartNumberAuto), CStr(r.Thickness)})
        Assert.True(Utils.isIPROSteel(part))
        Assert.Equal(1, Utils.GetSteelType(part))
    End Sub

    <Fact>
    Public Sub LengthsAreInPageUnitsAndProfilesInTheirDataUnit()
        Doc.LengthUnit = eZLengthUnit.Z_INCH
        Dim part As ICNode = NewHE("HE 100 A", 40)
        Dim s As Double() = Size(part)
        Assert.Equal(100 / 25.4, s(0), 6)
        Assert.Equal(40.0, s(2))
        Assert.Equal("40", Custom(part, "Length"))
        Assert.Equal(1.016, CType(part, IZConnectorMgr).GetConnectorPositionByIndex(1).Z, 6)
    End Sub

    <Fact>
    Public Sub TubesGetTheirThicknessAndExternalSurface()
        Dim c As New IPROSteels With {.IDTypeComponent = 7, .UserNormative = "EN", .FileData = "CHS.dat", .FileMaterial = "Steel.mat",
            .Normative = "EN 10219-2", .NormativeDescription = "Circular hollow sections", .Code = "CHS 48.3", .Thickness = 3.2,
            .Material = "S235", .Length = 1000, .NumOfDecimalInLen = 3}
        Dim part As ICNode = CType(c.Create(New Placement With {.Parent = Doc.shape}), ICNode)
        Assert.Equal("CHS 48.3x3.2 L=1000", part.BOMPartNumber)
        Assert.Equal("3.2", Custom(part, "Thickness"))
        ' Perimeter (pi x D) times length, in the file's unit (mm2) and precision.
        Assert.Equal("151738.93", Custom(part, "External surface"))
    End Sub

    <Fact>
    Public Sub ABadLengthIsRefused()
        Dim d As dlgSteels = Insert()
        Dim part As ICNode = Doc.TopElements(0)
        d.txtLength.Text = "300"
        d.btnApply.PerformClick()
        Assert.Equal("", d.ErrorProvider.GetError(d.txtLength))
        Assert.Equal(300.0, Size(part)(2))
        For Each strLen In {"abc", "0", "-5"}
            d.txtLength.Text = strLen
            d.btnApply.PerformClick()
            Assert.NotEqual("", d.ErrorProvider.GetError(d.txtLength))
            Assert.Equal(300.0, Size(part)(2))
        Next
        ' The next drop builds its preview with the last length taken.
        d.btnCancel.PerformClick()
        Assert.Equal("", MessageOf(Sub() Insert()))
        Assert.Equal(300.0, Size(Doc.TopElements(1))(2))
    End Sub
End Class
