Imports ICStandIn
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports Profilati

''' <summary>
''' End caps and ribs (IPROSteelEndCap, dlgSteelCap) on steels the add-in builds. The drops are tried behind the
''' licence check: the tests call what the drop handlers call once the check has passed.
''' </summary>
Public Class CapsTests
    Inherits SceneTest

    Public Sub New()
        MyBase.New("IronPROXT-SteelCap")
        SaveSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", "0")
    End Sub

    ''' <summary>A 1000 long steel made as the steel dialog makes it, with the BOM data the caps take theirs from.</summary>
    Private Function SteelOf(ByVal strCode As String, Optional ByVal dS As Double = 0) As ICNode
        Return NewSteel(1000, strCode:=strCode, dThickness:=dS, setUp:=Sub(c)
                                                                           c.UserNormative = "EN"
                                                                           c.NormativeDescription = "EN"
                                                                           c.AddToBOM = True
                                                                       End Sub)
    End Function

    ''' <summary>What the cap (or rib) drop at local Z dZ does after the licence check; the dialog it opened.</summary>
    Private Function DropOn(ByVal steel As ICNode, ByVal dZ As Double, Optional ByVal bRib As Boolean = False) As dlgSteelCap
        Dim cCap As New IPROSteelEndCap
        If bRib Then
            cCap.PlaceSteelRib(Doc.MakeHook(steel, 0, 0, dZ), m_cApp)
        Else
            cCap.PlaceSteelEndCap(Doc.MakeHook(steel, 0, 0, dZ), m_cApp)
        End If
        Return Application.OpenForms.OfType(Of dlgSteelCap)().LastOrDefault()
    End Function

    Private Function LastPart() As ICNode
        Return Doc.TopElements.Last()
    End Function

    ''' <summary>The part's body box in its own coordinates (mm): x1 y1 z1 x2 y2 z2.</summary>
    Private Function Box(ByVal n As ICNode) As Double()
        Return CType(CType(n, IZPart).GetBody().GetBoundingBox(), Array).Cast(Of Object)().Select(Function(v) Math.Round(CDbl(v) * 1000, 2)).ToArray()
    End Function

    Private Function Feature(ByVal n As ICNode, ByVal i As Integer) As Object
        Return CObj(n).Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(i)
    End Function

    Private Function FeatureCount(ByVal n As ICNode) As Integer
        Return CObj(n).Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Count
    End Function

    Private Function PathCount(ByVal objFeature As Object) As Integer
        Return objFeature.Components(EyeShapeComponentTypes.triProfile).Item(1).Profile.Components(EyeShapeComponentTypes.triPath).Count
    End Function

    Private Function PositionZ(ByVal n As ICNode) As Double
        Dim x, y, z As Double
        Utils.GetShapePosition(n, x, y, z)
        Return Math.Round(z, 3)
    End Function

    <Fact>
    Public Sub DropCapAndRibOnASteelBehindTheLicence()
        Dim steel As ICNode = SteelOf("HE 100 A")
        ' The real handlers stop at the licence check: nothing is made.
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "SteelEndCap.ics"), steel, 0, 0, 900)
        Doc.Drop(IO.Path.Combine(TestEnv.DataDir, "Catalog", "SteelRib.ics"), steel, 0, 0, 100)
        Assert.Equal(1, Doc.TopElements.Count)
        Assert.Empty(Application.OpenForms.OfType(Of dlgSteelCap)())

        SaveSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", "1")
        Dim dlg As dlgSteelCap = DropOn(steel, 900)
        Dim cap As ICNode = LastPart()
        ' A plate of the section (100 x 96) and the default thickness 10 on the far end face, with four holes.
        Assert.Equal({-50.0, -48.0, 0, 50, 48, 10}, Box(cap))
        Assert.Equal("SteelCap", Feature(cap, 1).name)
        Assert.Equal("Holes", Feature(cap, 2).name)
        Assert.Equal(4, PathCount(Feature(cap, 2)))
        Assert.Equal("PL10-HE 100 A", CType(cap, IZPart).BOMPartNumber)
        Assert.Equal("Cap HE 100 A", cap.Name)
        Assert.Contains("Thickness=""10""", Doc.ListText())
        Assert.Equal("{BE4EF518-885A-43B1-AF17-FF8B8A68236D}", Doc.AddOnClassId(cap))
        ' Its connector is attached onto the steel's end connector.
        Dim pCap As ZMathPoint = CType(cap, IZConnectorMgr).GetConnectorPositionByIndex(0)
        pCap.TransformBy(CType(cap, IZSceneElement).GetTransformToGlobal())
        Dim pEnd As ZMathPoint = CType(steel, IZConnectorMgr).GetConnectorPositionByIndex(1)
        pEnd.TransformBy(CType(steel, IZSceneElement).GetTransformToGlobal())
        Assert.Equal({pEnd.X, pEnd.Y, pEnd.Z}, {pCap.X, pCap.Y, pCap.Z})
        ' So the plate lies on the end face, on an angle's too.
        Assert.Equal({-50.0, -48, 1000, 50, 48, 1010}, GlobalBox(cap))
        dlg.btnOk.PerformClick()
        Assert.Contains(cap, Doc.TopElements)
        DropOn(SteelOf("L 50x5"), 900).btnOk.PerformClick()
        Assert.Equal({0.0, 0, 1000, 50, 50, 1010}, GlobalBox(LastPart()))

        ' The rib sits inside the section at the start, on one side of the web (A 5), with the default
        ' reinforcement tab (100 x 100) beyond the flange tips.
        SaveSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", "0")
        DropOn(steel, 100, True).btnOk.PerformClick()
        Dim rib As ICNode = LastPart()
        Assert.Equal(0.0, PositionZ(rib))
        Dim b As Double() = Box(rib)
        Assert.Equal({-150.0, -50, -2.5, 50}, {b(0), b(1), b(3), b(4)})
    End Sub

    <Fact>
    Public Sub EditAppliesByUpdateModeAndCancelDeletesANewCap()
        Dim steel As ICNode = SteelOf("HE 100 A")
        DropOn(steel, 900).btnCancel.PerformClick()
        Assert.Equal(1, Doc.TopElements.Count)

        DropOn(steel, 900).btnOk.PerformClick()
        Dim cap As ICNode = LastPart()
        Doc.Select(cap)
        Assert.True(Doc.DblClick(cap))
        Dim dlg As dlgSteelCap = Application.OpenForms.OfType(Of dlgSteelCap)().Last()
        Assert.Equal("10", dlg.ComboThickness.Text)
        Assert.Equal("96", dlg.txtCapWidth.Text)
        ' Thickness with holes: the cap is rebuilt, holes included.
        dlg.ComboThickness.Text = "15"
        dlg.btnApply.PerformClick()
        Assert.Equal(15.0, Box(cap)(5))
        Assert.Equal(15.0, CDbl(Feature(cap, 2).Components(EyeShapeComponentTypes.triSizeBox).Item(1).Variable(EyeSizeboxComponentVariables.triHeight).Value))
        Assert.Equal("PL15-HE 100 A", CType(cap, IZPart).BOMPartNumber)
        ' Part number by hand: BOM data only.
        dlg.ComboPNMode.SelectedIndex = 1
        dlg.txtPN.Text = "CAP-1"
        dlg.btnOk.PerformClick()
        Assert.Equal("CAP-1", CType(cap, IZPart).BOMPartNumber)
        ' The host's update calls PreUpdate and Update, which leave the cap as it is.
        Assert.Equal(2, Doc.UpdateElement(cap))
        Assert.Equal(15.0, Box(cap)(5))

        ' A rib on an angle has no holes: a thickness change is applied alone, the offset waits for a rebuild.
        DropOn(SteelOf("L 50x5"), 900, True).btnOk.PerformClick()
        Dim rib As ICNode = LastPart()
        Dim bBefore As Double() = Box(rib)
        Doc.Select(rib)
        Doc.DblClick(rib)
        dlg = Application.OpenForms.OfType(Of dlgSteelCap)().Last()
        Assert.False(dlg.ToggleCreateHoles.Enabled)
        dlg.ComboThickness.Text = "6"
        dlg.txtOffset.Text = "2"
        dlg.btnApply.PerformClick()
        Assert.Equal(6.0, Box(rib)(5) - Box(rib)(2))
        Assert.Equal(bBefore(3), Box(rib)(3))
        dlg.txtOffset.Text = "3"
        dlg.btnOk.PerformClick()
        Assert.Equal(bBefore(3) - 3, Box(rib)(3))

        ' A round tube's chamfered cap edited back to square edges loses its chamfer.
        dlg = DropOn(SteelOf("CHS 48.3", 3.2), 900)
        dlg.ComboType.SelectedIndex = 2
        dlg.txtParam.Text = "3"
        dlg.btnOk.PerformClick()
        cap = LastPart()
        Doc.Select(cap)
        Doc.DblClick(cap)
        dlg = Application.OpenForms.OfType(Of dlgSteelCap)().Last()
        dlg.ComboType.SelectedIndex = 0
        dlg.btnOk.PerformClick()
        Assert.Equal(0.0, CDbl(Feature(cap, 1).Components(EyeShapeComponentTypes.triSweep).Item(1).Variable(EyeSolidComponentVariables.triChamferSideLeft).Value))
    End Sub

    <Fact>
    Public Sub EachFamilyGetsThePlateOfItsOutline()
        SaveSetting("IronPROXT-SteelCap", "Dialog", "EnforcementL", "0")
        For Each f In {Tuple.Create("HE 100 A", 0.0), Tuple.Create("IPN 100", 0.0), Tuple.Create("UPN 100", 0.0), Tuple.Create("UPE 120", 0.0), Tuple.Create("L 50x5", 0.0),
                       Tuple.Create("T 50", 0.0), Tuple.Create("TR 50", 0.0), Tuple.Create("CHS 48.3", 3.2), Tuple.Create("RHS 100x50", 4.0)}
            Dim steel As ICNode = SteelOf(f.Item1, f.Item2)
            Dim s As Double() = Box(steel)
            DropOn(steel, 900).btnOk.PerformClick()
            Dim c As Double() = Box(LastPart())
            Assert.Equal({s(0), s(1), s(3), s(4), 10.0}, {c(0), c(1), c(3), c(4), c(5)})
            DropOn(steel, 900, True).btnOk.PerformClick()
            Dim r As Double() = Box(LastPart())
            Assert.True(r(0) >= s(0) AndAlso r(3) <= s(3) AndAlso r(3) - r(0) < s(3) - s(0), f.Item1)
        Next

        ' Offset, chamfer and holes as set on a cap.
        Dim he As ICNode = SteelOf("HE 100 A")
        Dim dlg As dlgSteelCap = DropOn(he, 900)
        dlg.TxtOffsetCap.Text = "10"
        dlg.ValidateChildren()
        dlg.ComboType.SelectedIndex = 2
        dlg.txtParam.Text = "3"
        dlg.ToggleHole2.Checked = False
        dlg.btnOk.PerformClick()
        Dim cap As ICNode = LastPart()
        Assert.Equal({-55.0, -53.0, 55, 53}, Box(cap).Where(Function(v, i) i Mod 3 <> 2).ToArray())
        Assert.Equal(3.0, CDbl(Feature(cap, 1).Components(EyeShapeComponentTypes.triSweep).Item(1).Variable(EyeSolidComponentVariables.triChamferSideLeft).Value))
        Assert.Equal(3, PathCount(Feature(cap, 2)))

        ' A triangular rib on an angle: one side less than the plain rib, and no holes.
        Dim angle As ICNode = SteelOf("L 50x5")
        DropOn(angle, 900, True).btnOk.PerformClick()
        Dim iFaces As Integer = CType(CType(LastPart(), IZPart).GetBody().GetFaceIds(), Array).Length
        dlg = DropOn(angle, 900, True)
        dlg.ToggleTriangular.Checked = True
        dlg.btnOk.PerformClick()
        Assert.Equal(iFaces - 1, CType(CType(LastPart(), IZPart).GetBody().GetFaceIds(), Array).Length)
        Assert.Equal(1, FeatureCount(LastPart()))

        ' A chamfered rib on a rounded T: the Up outline is the mirror of the Down one, so their faces have the same areas.
        Dim tr As ICNode = SteelOf("TR 50")
        Dim areas As New List(Of Double())
        For Each iSide In {0, 1}
            dlg = DropOn(tr, 900, True)
            dlg.ComboType.SelectedIndex = 2
            dlg.txtParam.Text = "3"
            dlg.ComboShapePos.SelectedIndex = iSide
            dlg.btnOk.PerformClick()
            Dim body As IZBody = CType(LastPart(), IZPart).GetBody()
            areas.Add(CType(body.GetFaceIds(), Object()).Select(Function(id)
                                                                    Dim dArea, dError As Double
                                                                    CType(body, IZBodyFace).GetFace(CInt(id)).GetArea(0, dArea, dError)
                                                                    Return Math.Round(dArea * 1000000.0, 3)
                                                                End Function).OrderBy(Function(d) d).ToArray())
        Next
        Assert.Equal(areas(0), areas(1))

        ' In an inch document the cap still takes the section's size.
        Doc.LengthUnit = eZLengthUnit.Z_INCH
        Dim steelIn As ICNode = SteelOf("HE 100 A")
        DropOn(steelIn, 900).btnOk.PerformClick()
        Assert.Equal(Box(steelIn).Take(2), Box(LastPart()).Take(2))
    End Sub

    <Fact>
    Public Sub NearerEndTakesThePartAndOtherTypesAreRejected()
        Dim steel As ICNode = SteelOf("HE 100 A")
        DropOn(steel, 100).btnOk.PerformClick()
        ' At the start the plate is turned to lie outside the steel.
        Assert.Equal(0.0, PositionZ(LastPart()))
        Assert.Equal({-10.0, 0}, {Box(LastPart())(2), Box(LastPart())(5)})
        DropOn(steel, 900).btnOk.PerformClick()
        Assert.Equal(1000.0, PositionZ(LastPart()))
        ' A tie goes to the far end.
        DropOn(steel, 500).btnOk.PerformClick()
        Assert.Equal(1000.0, PositionZ(LastPart()))

        ' Round bars (like flats, square bars, omegas and Z) get no cap.
        Dim bar As ICNode = SteelOf("RD 20")
        Dim iCount As Integer = Doc.TopElements.Count
        Assert.Null(DropOn(bar, 900))
        Assert.Equal(iCount, Doc.TopElements.Count)
    End Sub

    <Fact>
    Public Sub StoredDataComesBackOnEdit()
        Dim steel As ICNode = SteelOf("HE 100 A")
        Dim dlg As dlgSteelCap = DropOn(steel, 900)
        dlg.ComboThickness.Text = "12"
        dlg.ComboType.SelectedIndex = 3
        dlg.txtParam.Text = "4"
        dlg.ToggleHole3.Checked = False
        dlg.TxtDiam.Text = "13"
        dlg.TxtA.Text = "11"
        dlg.txtB.Text = "9"
        dlg.TogglePNPrefix.Checked = True
        dlg.txtBOMPrefix.Text = "P-"
        dlg.GridCustom.Rows(10).Cells(0).Value = "Note"
        dlg.GridCustom.Rows(10).Cells(1).Value = "galvanised"
        dlg.btnOk.PerformClick()
        Dim cap As ICNode = LastPart()
        Doc.Select(cap)
        Dim strBefore As String = Doc.ListText()
        Doc.DblClick(cap)
        dlg = Application.OpenForms.OfType(Of dlgSteelCap)().Last()
        Assert.Equal({"12", "4", "13", "11", "9", "P-"}, {dlg.ComboThickness.Text, dlg.txtParam.Text, dlg.TxtDiam.Text, dlg.TxtA.Text, dlg.txtB.Text, dlg.txtBOMPrefix.Text})
        Assert.Equal(3, dlg.ComboType.SelectedIndex)
        Assert.Equal({True, True, False, True, True}, {dlg.ToggleHole1.Checked, dlg.ToggleHole2.Checked, dlg.ToggleHole3.Checked, dlg.ToggleHole4.Checked, dlg.TogglePNPrefix.Checked})
        Assert.Equal("P-PL12-HE 100 A", dlg.txtPN.Text)
        ' Nothing changed: applying again leaves the scene as it was.
        dlg.btnOk.PerformClick()
        Assert.Equal(strBefore, Doc.ListText())
        Assert.Contains("Note=""galvanised""", strBefore)

        ' Properties added in the host up to 31, the six before the last one left empty: the last one still shows.
        Dim props As IZCustomPropMgr = CType(cap, IZElement).CustomPropMgr_
        For i As Integer = props.Count To 30
            props.AddCustomProp("P" & i, If(i >= 24 AndAlso i < 30, "", "x"))
        Next
        Doc.DblClick(cap)
        dlg = Application.OpenForms.OfType(Of dlgSteelCap)().Last()
        Assert.Equal({"P30", "x"}, {dlg.GridCustom.Rows(30).Cells(0).Value, dlg.GridCustom.Rows(30).Cells(1).Value})
    End Sub
End Class
