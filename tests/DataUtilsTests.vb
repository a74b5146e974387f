Imports Profilati

''' <summary>
''' The readers of the steel library (DataUtils) on the data/ library, through the folders Utils reads from the registry.
''' </summary>
Public Class DataUtilsTests

    ''' <summary>
    ''' The three paths are built once per test from what Utils reads from the registry for library
    ''' 0: the data folder with a trailing backslash, the INI inside it, and the data folder with
    ''' its backslash trimmed before the component folder is appended, so the separator between them
    ''' comes from GetLibraryCompFolder. File names such as "RHS.dat" are appended straight onto
    ''' m_strProfiles.
    ''' </summary>
    Private ReadOnly m_strNorm As String
    Private ReadOnly m_strIni As String
    Private ReadOnly m_strProfiles As String

    Public Sub New()
        Dim strData As String = TestEnv.DataDir
        m_strNorm = Utils.GetLibraryDataFolder(0) & "\"
        m_strIni = m_strNorm & Utils.GetLibraryINIFile(0)
        m_strProfiles = m_strNorm.TrimEnd("\"c) & Utils.GetLibraryCompFolder(0)
    End Sub

    <Fact>
    Public Sub NormsAndTypesComeFromRegistryAndIni()
        Dim combo As New ComboBox()
        ' populateComboNorme reports success and fills the combo with the norms in order, "EN"
        ' then "DIN".
        Assert.True(DataUtils.populateComboNorme(combo))
        Assert.Equal(New Object() {"EN", "DIN"}, combo.Items.Cast(Of Object).ToArray())
        ' Component 1 is available in the INI and component 9 is not; the same 9 is refused for
        ' part numbers further on.
        Assert.True(DataUtils.verifyComponentIsAvailable(m_strIni, 1))
        Assert.False(DataUtils.verifyComponentIsAvailable(m_strIni, 9))
        ' The combo still holds the norms from the previous call, so this check on Items(0) relies
        ' on populateComboNormative replacing them. Its items are read through a Name property,
        ' not as strings.
        DataUtils.populateComboNormative(m_strIni, 8, combo)
        Assert.Equal("EN 10219-2", combo.Items(0).Name)
        Dim strNorm As String = "", strDescr As String = ""
        ' Norm and description are looked up by the data file name and come back through the ByRef
        ' arguments.
        Assert.True(DataUtils.GetNormeInfoFromIni(m_strIni, "HE.dat", strNorm, strDescr))
        Assert.Equal("EN 10365", strNorm)
        Assert.Equal("HE wide flange beams", strDescr)
    End Sub

    <Fact>
    Public Sub MeasuresThicknessesAndRadii()
        Dim combo As New ComboBox()
        DataUtils.populateComboMisure(m_strProfiles & "RHS.dat", combo)
        Assert.Equal(New Object() {"RHS 100x50", "RHS 120x60"}, combo.Items.Cast(Of Object).ToArray())
        DataUtils.populateComboThickness(m_strProfiles & "RHS.dat", "RHS 100x50", combo)
        ' Here the combo is reused again and must hold exactly the three thicknesses of RHS
        ' 100x50. Items are compared through ToString, while the temp-file case below compares
        ' them as they are.
        Assert.Equal(New Object() {"3", "4", "5"}, combo.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
        ' A tab next to a value in the thickness row is dropped, not read as a digit.
        Dim strDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "DataUtilsTests" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(strDir)
        Try
            IO.File.WriteAllText(IO.Path.Combine(strDir, "RHS.dat"), "RHS 100x50|100|0|@T|50|RHS100x50" & vbCrLf & "@T|3" & vbTab & "|4" & vbCrLf)
            DataUtils.populateComboThickness(IO.Path.Combine(strDir, "RHS.dat"), "RHS 100x50", combo)
            Assert.Equal(New Object() {"3", "4"}, combo.Items.Cast(Of Object).ToArray())
        Finally
            IO.Directory.Delete(strDir, True)
        End Try
        Dim dRI As Double, dRO As Double
        ' For thickness 4, RHS.dat gives an outer radius of 8 and an inner radius of 4. HE.dat has
        ' no such data and returns -1 for the outer radius.
        DataUtils.GetSteelRoundRadiusUsingS(m_strProfiles & "RHS.dat", 4, dRI, dRO)
        Assert.Equal(8.0, dRO)
        Assert.Equal(4.0, dRI)
        DataUtils.GetSteelRoundRadiusUsingS(m_strProfiles & "HE.dat", 4, dRI, dRO)
        Assert.Equal(-1.0, dRO)
    End Sub

    <Fact>
    Public Sub RowUnitAndColourOfAMeasure()
        Dim iUnit As ICAOCommon.UnitUtils.ICUnit, strValues() As String = Nothing
        ' GetComponentData returns the file's unit and the measure's row split into values: field
        ' 1 is "114", and the last field is "HEA120". A measure missing from the file returns
        ' False.
        Assert.True(DataUtils.GetComponentData(m_strProfiles & "HE.dat", "HE 120 A", iUnit, strValues))
        Assert.Equal(ICAOCommon.UnitUtils.ICUnit.MILLIMETERS, iUnit)
        Assert.Equal("114", strValues(1))
        Assert.Equal("HEA120", strValues(strValues.Length - 1))
        Assert.False(DataUtils.GetComponentData(m_strProfiles & "HE.dat", "HE 999", iUnit, strValues))
        ' The expected colour, 255 + 128 * 256 = 33023, has 255 in the low byte and 128 in the
        ' next. A measure with no entry in HE.rgb gives -1.
        Assert.Equal(255 + 128 * 256, DataUtils.GetComponentColor(m_strProfiles & "HE.rgb", "HE 100 A"))
        Assert.Equal(-1, DataUtils.GetComponentColor(m_strProfiles & "HE.rgb", "HE 120 A"))
    End Sub

    <Fact>
    Public Sub PartNumberTemplatesMaterialAndCustoms()
        Dim strPN As String = "", strDescr As String = ""
        ' The folder and INI name are passed separately. The part number and description templates
        ' come back verbatim, placeholders and all, for component 8.
        Assert.True(DataUtils.GetPartNumberAndDescription(m_strNorm, "Profilati.ini", 8, strPN, strDescr))
        Assert.Equal("<C>x<S> L=<L>@<C>x<S>", strPN)
        Assert.Equal("<ND> <C>x<S> <Md>", strDescr)
        Assert.False(DataUtils.GetPartNumberAndDescription(m_strNorm, "Profilati.ini", 9, strPN, strDescr))
        Dim strCode As String = "", strMatDescr As String = ""
        Assert.True(DataUtils.GetMaterialInfo(m_strNorm & "Steel.mat", "S355", strCode, strMatDescr))
        Assert.Equal("1.0045", strCode)
        Assert.Equal("Structural steel S355J2", strMatDescr)
        ' GetMaterialFiniture reads from Utils.GetMaterialFolder rather than the norm folder, and
        ' returns its four numbers as one comma-separated string.
        Assert.Equal("160,160,170,20", DataUtils.GetMaterialFiniture(Utils.GetMaterialFolder() & "Steel.mat", "S355"))
        Dim combo As New ComboBox()
        DataUtils.populateComboItems("Supplier", combo)
        Assert.Equal(New Object() {"ACME", "Steelworks Ltd"}, combo.Items.Cast(Of Object).ToArray())
    End Sub
End Class
