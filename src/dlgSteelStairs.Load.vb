' Sets up the steel-stairs dialog when it loads. It restores the window position and makes sure a
' normative is stored, opening the settings dialog once if it is not. It then fills the shared
' m_cIPROSteelStairs object from one of two sources: saved settings when m_bOnEdit is False, or
' the stairs being edited. Stored lengths are millimetres; they are kept as-is when LengthUnit is
' Z_MILLERMETER and otherwise converted to the active document's page units. After that, both
' paths size and fill the three library list views and write every dimension back into the text
' boxes, all while m_bOnInit is True.
Imports Infragistics.Win.UltraWinListView
Imports interop.ICApiIronCAD

Partial Public Class dlgSteelStairs
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Both the new-stairs and edit paths end in the shared tail that sizes the list views and
    ''' formats the text boxes. The object's values must therefore be final before that tail runs.
    ''' </summary>
    Private Sub dlgSteelStairs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A failure while rescaling control images is swallowed, so the dialog still opens, only
        ' with unscaled images.
        Try
            HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception

        End Try

        ' The current position is passed as the default, so the designer position stays on first
        ' run. Val turns a missing or non-numeric value into 0, which moves the form to the screen
        ' edge.
        Me.Top = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "Top", Me.Top))
        Me.Left = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "Left", Me.Left))

        ' Runs only after the saved Top and Left have been applied, so it sees the restored
        ' coordinates.
        SetDialogPosition()


        ' Stays True through the whole fill and is reset only as the last step of Load.
        m_bOnInit = True

        ' An empty default marks the normative as not yet chosen.
        Dim sNorm As String = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative", "")

        ' Without a stored normative the settings dialog opens first, and the key is read again.
        ' If it is still empty, the form closes before any control is filled, so the rest of Load
        ' never runs. Under Mono a form does not close from inside its Load: the close waits until
        ' the form has been shown.
        If sNorm = "" Then
            ' Calls the settings button handler directly, with no sender or event arguments.
            BtnSettings_Click(Nothing, Nothing)
            sNorm = GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Normative", "")

            If sNorm = "" Then
                AddHandler Shown, Sub() Close()
                Exit Sub
            End If
        End If

        ' New stairs take every value from saved settings; an edited stairs keeps its own values
        ' and only mirrors them into the controls.
        If m_bOnEdit = False Then
            ' The measure combo must hold its items before the stored SelectedIndex below is
            ' applied. Setting an index beyond Items.Count throws ArgumentOutOfRangeException.
            GetDefaultSteelSettings()
            PopulateComboMeasure()

            ' Any stored non-zero number checks the toggle; the default 1 checks it, and a stored
            ' 0 or non-numeric text clears it.
            ToggleLaterals.Checked = Not (Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "PlaceLaterals", 1)) = 0)
            ' Stored indexes are applied without a range check against the current item count.
            ComboMeasure.SelectedIndex = Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "IDMeasure", 0))
            ComboPlacement.SelectedIndex = Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Placement", 0))
            ComboPosition.SelectedIndex = Val(GetSetting("IronPROXT-SteelStairs", "LateralSteel", "Position", 0))


            ' In the Z_MILLERMETER case the stored numbers go straight into the object. Otherwise
            ' each is read as millimetres and converted.
            If m_cIPROSteelStairs.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
                m_cIPROSteelStairs.StepClimb = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepClimb", 170))
                m_cIPROSteelStairs.StepDepth = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepDepth", 250))
                m_cIPROSteelStairs.StepThickness = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepThickness", 50))
                m_cIPROSteelStairs.LandingThickness = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingThickness", 50))
                m_cIPROSteelStairs.StepOffsetZ = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetZ", 0))
                m_cIPROSteelStairs.StepOffsetY = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetY", 0))
            Else
                ' All six values are read first with their millimetre defaults, so a missing key
                ' still yields, for example, a 170 mm climb before conversion.
                Dim dStepDepth As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepDepth", 250))
                Dim dStepThickness As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepThickness", 50))
                Dim dLandingThickness As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingThickness", 50))
                Dim dStepOffsetZ As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetZ", 0))
                Dim dStepOffsetY As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepOffsetY", 0))
                Dim dStepClimb As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "StepClimb", 170))

                ' Builds a converter on the active document so UNIT_PAGEUNITS follows that
                ' document's units. The same pattern repeats for the lateral, landing and
                ' edit-path conversions.
                Dim zDoc As IZSceneDoc = m_cIPROSteelStairs.IZBaseApp.ActiveDoc
                Dim oIPROUnits As New IPROUnits(zDoc)

                ' If the page unit were inches, the default climb of 170 would become about 6.69
                ' and the depth of 250 about 9.84.
                m_cIPROSteelStairs.StepClimb = oIPROUnits.ConvertUnits(Nothing, dStepClimb, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.StepDepth = oIPROUnits.ConvertUnits(Nothing, dStepDepth, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.StepThickness = oIPROUnits.ConvertUnits(Nothing, dStepThickness, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.LandingThickness = oIPROUnits.ConvertUnits(Nothing, dLandingThickness, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.StepOffsetZ = oIPROUnits.ConvertUnits(Nothing, dStepOffsetZ, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.StepOffsetY = oIPROUnits.ConvertUnits(Nothing, dStepOffsetY, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
            End If

            ' Lateral profile defaults are 180 height, 90 width, 5 thickness and 25 flange, all in
            ' millimetres before any conversion.
            If m_cIPROSteelStairs.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
                m_cIPROSteelStairs.LateralHeight = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralHeight", 180))
                m_cIPROSteelStairs.LateralWidth = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralWidth", 90))
                m_cIPROSteelStairs.LateralThickness = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralThickness", 5))
                m_cIPROSteelStairs.LateralFlangeC = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralFlangeC", 25))
            Else
                Dim dLatHeight As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralHeight", 180))
                Dim dLatWidth As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralWidth", 90))
                Dim dLatThickness As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralThickness", 5))
                Dim dLatFlangeC As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LateralFlangeC", 25))

                Dim zDoc As IZSceneDoc = m_cIPROSteelStairs.IZBaseApp.ActiveDoc
                Dim oIPROUnits As New IPROUnits(zDoc)

                m_cIPROSteelStairs.LateralHeight = oIPROUnits.ConvertUnits(Nothing, dLatHeight, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.LateralWidth = oIPROUnits.ConvertUnits(Nothing, dLatWidth, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.LateralThickness = oIPROUnits.ConvertUnits(Nothing, dLatThickness, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.LateralFlangeC = oIPROUnits.ConvertUnits(Nothing, dLatFlangeC, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
            End If


            ' The library toggle is turned on only when a lateral file name was explicitly saved.
            ' The folder fallback below leaves it off.
            ToggleLatLibrary.Checked = False

            Dim sLateralFile As String = GetSetting("IronPROXT-SteelStairs", "Dialog", "SelectedLateralFile", "")


            ' With no saved name, the first .ics file in the lateral folder is used, without its
            ' extension. GetFiles does not guarantee any order, so which file counts as first is
            ' not fixed.
            If sLateralFile = "" Then
                Dim sFolder As String = Utils.GetStairsLateralFolder()

                If My.Computer.FileSystem.DirectoryExists(sFolder) Then
                    Dim oInfo = New System.IO.DirectoryInfo(sFolder)

                    If Not oInfo Is Nothing Then
                        Dim files() As System.IO.FileInfo
                        files = oInfo.GetFiles("*" & ".ics")

                        If files.Length > 0 Then
                            sLateralFile = System.IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If
                End If


            Else
                ToggleLatLibrary.Checked = True
            End If

            ' When neither a saved name nor a library file is found, the object keeps whatever
            ' lateral model name it already had.
            If Not sLateralFile = "" Then
                m_cIPROSteelStairs.LateralModelName = sLateralFile
            End If

            ' Step models follow the same saved-name-then-first-file rule as laterals, but no
            ' toggle depends on it.
            Dim sStepFile As String = GetSetting("IronPROXT-SteelStairs", "Dialog", "SelectedStepFile", "")

            If sStepFile = "" Then
                Dim sFolder As String = Utils.GetStairsStepsFolder()

                If My.Computer.FileSystem.DirectoryExists(sFolder) Then
                    Dim oInfo = New System.IO.DirectoryInfo(sFolder)

                    If Not oInfo Is Nothing Then
                        Dim files() As System.IO.FileInfo
                        files = oInfo.GetFiles("*" & ".ics")

                        If files.Length > 0 Then
                            sStepFile = System.IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If
                End If
            End If

            If Not sStepFile = "" Then
                m_cIPROSteelStairs.StepModelName = sStepFile
            End If

            ' Landing models use the same lookup, against the landing library folder.
            Dim sLandFile As String = GetSetting("IronPROXT-SteelStairs", "Dialog", "SelectedLandingFile", "")

            If sLandFile = "" Then
                Dim sFolder As String = Utils.GetStairsLandingFolder()

                If My.Computer.FileSystem.DirectoryExists(sFolder) Then
                    Dim oInfo = New System.IO.DirectoryInfo(sFolder)

                    If Not oInfo Is Nothing Then
                        Dim files() As System.IO.FileInfo
                        files = oInfo.GetFiles("*" & ".ics")

                        If files.Length > 0 Then
                            sLandFile = System.IO.Path.GetFileNameWithoutExtension(files(0).Name)
                        End If
                    End If
                End If
            End If

            If Not sLandFile = "" Then
                m_cIPROSteelStairs.LandingModelName = sLandFile
            End If

            ' A landing width of 0, whether stored or from non-numeric text, is replaced with
            ' 2500. Depth and offset keep a 0 as it is.
            If m_cIPROSteelStairs.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
                m_cIPROSteelStairs.LandingDepth = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingDepth", 800))
                m_cIPROSteelStairs.LandingWidth = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingWidth", 2500))
                m_cIPROSteelStairs.LandingOffset = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingOffset", 500))

                If m_cIPROSteelStairs.LandingWidth = 0 Then
                    m_cIPROSteelStairs.LandingWidth = 2500
                End If

            Else
                Dim dLandingDepth As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingDepth", 800))
                Dim dLandingWidth As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingWidth", 2500))
                Dim dLandingOffset As Double = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingOffset", 500))

                ' The zero check runs before conversion, so the replacement 2500 is treated as
                ' millimetres like the stored values.
                If dLandingWidth = 0 Then
                    dLandingWidth = 2500
                End If

                Dim zDoc As IZSceneDoc = m_cIPROSteelStairs.IZBaseApp.ActiveDoc
                Dim oIPROUnits As New IPROUnits(zDoc)

                m_cIPROSteelStairs.LandingDepth = oIPROUnits.ConvertUnits(Nothing, dLandingDepth, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.LandingWidth = oIPROUnits.ConvertUnits(Nothing, dLandingWidth, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_cIPROSteelStairs.LandingOffset = oIPROUnits.ConvertUnits(Nothing, dLandingOffset, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)

            End If

            ' Follows the same non-zero rule as PlaceLaterals; the default 1 places a landing.
            m_cIPROSteelStairs.PlaceLanding = Not (Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "PlaceLanding", 1)) = 0)
            m_cIPROSteelStairs.LandingType = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingType", 0))
            m_cIPROSteelStairs.LandingOffsetPosition = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "LandingOffsetPosition", 0))
            ' Unlike the other landing options, this one is not read from settings. It takes the
            ' checkbox's state at this point, which is its designer value.
            m_cIPROSteelStairs.LandingDontPlaceLastStep = ToggleLandingNotLastStep.Checked

            ' The landing controls are filled from the object just set, so a stored type or
            ' offset-position index outside the combo's range throws here.
            ToggleLanding.Checked = m_cIPROSteelStairs.PlaceLanding
            ComboLandingType.SelectedIndex = m_cIPROSteelStairs.LandingType
            ComboLandOffset.SelectedIndex = m_cIPROSteelStairs.LandingOffsetPosition


            ' Filling the controls above can raise change events. Clearing the flag afterwards
            ' leaves a freshly loaded dialog with no pending update.
            m_bUpdateNeed = False
        Else
            ' The edit path needs the measure items too, before the stored measure text is looked
            ' up in them.
            PopulateComboMeasure()

            ' Each value is formatted with Precision decimals, a leading zero, no parentheses and
            ' no digit grouping. For example, 1234.5 with Precision 2 shows as "1234.50".
            Me.txtLength.Text = FormatNumber(m_cIPROSteelStairs.GetStairLength(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            Me.txtHeight.Text = FormatNumber(m_cIPROSteelStairs.GetStairHeight(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            ' The angle is rounded to two places before formatting. With Precision 3, an angle of
            ' 35.1234 becomes 35.12 and shows as "35.120".
            Me.txtAngle.Text = FormatNumber(Math.Round(m_cIPROSteelStairs.GetStairAngle(), 2), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
            Me.txtWidth.Text = FormatNumber(m_cIPROSteelStairs.GetStairWidth(), m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)


            ComboPosition.SelectedIndex = m_cIPROSteelStairs.SteelLateralPosition

            ' A placement of -1 means no laterals; the placement combo is still set to 0 so it
            ' holds a valid choice if laterals are switched back on.
            If m_cIPROSteelStairs.SteelLateralPlacement = -1 Then
                Me.ToggleLaterals.Checked = False
                ComboPlacement.SelectedIndex = 0
            Else
                Me.ToggleLaterals.Checked = True
                ComboPlacement.SelectedIndex = m_cIPROSteelStairs.SteelLateralPlacement
            End If

            ' The measure is matched by its full text; FindStringExact ignores case. A missing or
            ' unmatched measure falls back to the first item, and an empty list leaves nothing
            ' selected.
            If m_cIPROSteelStairs.SteelMeasure <> "" Then
                Dim iIndex As Integer = ComboMeasure.FindStringExact(m_cIPROSteelStairs.SteelMeasure)

                If iIndex >= 0 Then
                    ComboMeasure.SelectedIndex = iIndex
                Else
                    If ComboMeasure.Items.Count > 0 Then
                        ComboMeasure.SelectedIndex = 0
                    End If
                End If
            Else
                If ComboMeasure.Items.Count > 0 Then
                    ComboMeasure.SelectedIndex = 0
                End If
            End If


            ' When editing, any non-empty lateral model name counts as a library choice.
            ToggleLatLibrary.Checked = False

            If Not m_cIPROSteelStairs.LateralModelName = "" Then
                ToggleLatLibrary.Checked = True
            End If

            ToggleUserSteps.Checked = m_cIPROSteelStairs.StepNumberSetByUser
            ToggleLandingNotLastStep.Checked = m_cIPROSteelStairs.LandingDontPlaceLastStep

            ' A zero landing offset gets the 500 mm default, converted to page units outside
            ' Z_MILLERMETER, so the offset box never shows 0 for an edited stairs.
            If m_cIPROSteelStairs.LandingOffset = 0 Then
                If m_cIPROSteelStairs.LengthUnit = eZLengthUnit.Z_MILLERMETER Then
                    m_cIPROSteelStairs.LandingOffset = 500
                Else
                    Dim zDoc As IZSceneDoc = m_cIPROSteelStairs.IZBaseApp.ActiveDoc
                    Dim oIPROUnits As New IPROUnits(zDoc)

                    m_cIPROSteelStairs.LandingOffset = oIPROUnits.ConvertUnits(Nothing, 500, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                End If
            End If

            ToggleLanding.Checked = m_cIPROSteelStairs.PlaceLanding
            ComboLandingType.SelectedIndex = m_cIPROSteelStairs.LandingType
            ComboLandOffset.SelectedIndex = m_cIPROSteelStairs.LandingOffsetPosition

            ' Hidden only while editing an existing stairs.
            btnTriBall.Visible = False

            m_bUpdateNeed = False
        End If

        ' The helper fills both scale factors. The icon sizes below multiply a 130x85 image and a
        ' 135x90 item by them, so each item is 5 pixels larger than its image in each direction at
        ' scale 1.
        Dim dpixX As Single = 0
        Dim dpiY As Single = 0
        HighDpiHelper.GetCurrentDpiScale(Me, dpixX, dpiY)

        ' Saved list view sizes default to the current size, so they change only once a size has
        ' been stored.
        UltraListViewLaterals.Width = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLateral_W", UltraListViewLaterals.Width))
        UltraListViewLaterals.Height = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLateral_H", UltraListViewLaterals.Height))
        ' The stored number is cast straight to UltraListViewStyle, with 1 as the default view.
        UltraListViewLaterals.View = CType(Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ViewLaterals", 1)), UltraListViewStyle)
        ' CInt rounds halves to even. At a factor of 1.5 the image becomes 195x128 (127.5 rounds
        ' up to 128) and the item becomes 202x135 (202.5 rounds down to 202).
        UltraListViewLaterals.ViewSettingsIcons.ImageSize = New Size(CInt(130 * dpixX), CInt(85 * dpiY))
        ' Zero spacing packs items edge to edge, so only the 5-pixel item margin separates the
        ' images.
        UltraListViewLaterals.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewLaterals.ViewSettingsIcons.ItemSize = New Size(CInt(135 * dpixX), CInt(90 * dpiY))

        ' The list is filled only after its view style and icon sizes are set.
        populateListView(UltraListViewLaterals, 2)

        ' Shows the chosen lateral model name, which stays empty if neither settings nor the
        ' library folder supplied one.
        dropBtnLateralElement.Text = m_cIPROSteelStairs.LateralModelName

        ' The step list view is restored, sized and filled the same way as the lateral one, under
        ' its own setting keys.
        UltraListViewSteps.Width = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewStep_W", UltraListViewSteps.Width))
        UltraListViewSteps.Height = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewStep_H", UltraListViewSteps.Height))
        UltraListViewSteps.View = CType(Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ViewStep", 1)), UltraListViewStyle)
        UltraListViewSteps.ViewSettingsIcons.ImageSize = New Size(CInt(130 * dpixX), CInt(85 * dpiY))
        UltraListViewSteps.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewSteps.ViewSettingsIcons.ItemSize = New Size(CInt(135 * dpixX), CInt(90 * dpiY))

        populateListView(UltraListViewSteps, 0)

        dropBtnStepElement.Text = m_cIPROSteelStairs.StepModelName

        ' The landing list view follows the same pattern, under its own setting keys.
        UltraListViewLanding.Width = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLanding_W", UltraListViewLanding.Width))
        UltraListViewLanding.Height = Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ListViewLanding_H", UltraListViewLanding.Height))
        UltraListViewLanding.View = CType(Val(GetSetting("IronPROXT-SteelStairs", "Dialog", "ViewLanding", 1)), UltraListViewStyle)
        UltraListViewLanding.ViewSettingsIcons.ImageSize = New Size(CInt(130 * dpixX), CInt(85 * dpiY))
        UltraListViewLanding.ViewSettingsIcons.Spacing = New Size(0, 0)
        UltraListViewLanding.ViewSettingsIcons.ItemSize = New Size(CInt(135 * dpixX), CInt(90 * dpiY))

        populateListView(UltraListViewLanding, 1)

        dropBtnLandingElement.Text = m_cIPROSteelStairs.LandingModelName

        ' From here both paths meet, and every box is filled from the object in its current units,
        ' so no conversion is needed here.
        Me.txtLatHeight.Text = FormatNumber(m_cIPROSteelStairs.LateralHeight, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtLatWidth.Text = FormatNumber(m_cIPROSteelStairs.LateralWidth, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtLatTh.Text = FormatNumber(m_cIPROSteelStairs.LateralThickness, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtLatC.Text = FormatNumber(m_cIPROSteelStairs.LateralFlangeC, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)

        Me.txtDepth.Text = FormatNumber(m_cIPROSteelStairs.StepDepth, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtStepThickness.Text = FormatNumber(m_cIPROSteelStairs.StepThickness, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtLandingThickness.Text = FormatNumber(m_cIPROSteelStairs.LandingThickness, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)


        Me.txtStepClimb.Text = FormatNumber(m_cIPROSteelStairs.StepClimb, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtStepZOffset.Text = FormatNumber(m_cIPROSteelStairs.StepOffsetZ, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtStepYOffset.Text = FormatNumber(m_cIPROSteelStairs.StepOffsetY, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)

        ' The step offset distance is not read from settings in this method. Whatever the object
        ' holds is shown.
        Me.txtStepOffset.Text = FormatNumber(m_cIPROSteelStairs.StepOffsetDist, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)

        Me.txtLandingDepth.Text = FormatNumber(m_cIPROSteelStairs.LandingDepth, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtLandingWidth.Text = FormatNumber(m_cIPROSteelStairs.LandingWidth, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)
        Me.txtLandOffset.Text = FormatNumber(m_cIPROSteelStairs.LandingOffset, m_cIPROSteelStairs.Precision, TriState.True, TriState.False, TriState.False)

        ' Control events raised from here on are no longer part of initialisation.
        m_bOnInit = False
    End Sub


End Class
