Imports ICStandIn
Imports interop.ICApiIronCAD
Imports Profilati

''' <summary>
''' The shared modules the jobs rest on: unit conversion, the profile builders, JPoint's frames and the connector attachment.
''' </summary>
Public Class FoundationTests

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so each test gets its own application and
    ''' document, starting in millimetres.
    ''' </summary>
    Private ReadOnly m_cApp As New ICApplication()

    Private ReadOnly Property Doc As ICDocument
        Get
            Return m_cApp.Document
        End Get
    End Property

    ''' <summary>
    ''' The arguments 96 and 100 become the size box width and length, and dblLen becomes its
    ''' height, as the next test checks.
    ''' </summary>
    Private Function NewHE(ByVal dblLen As Double) As ICNode
        Dim part As ICNode = CType(Doc.CreatePart(), ICNode)
        GeomUtils.CreateHE(part, 96, 100, 5, 8, 12, dblLen)
        Return part
    End Function

    <Fact>
    Public Sub UnitsFollowTheDocumentAndSystemCodes()
        Dim cUnits As New IPROUnits(CType(Doc, IZSceneDoc))
        ' System length units are metres here, so 100 mm converts to 0.1.
        Assert.Equal(0.1, cUnits.ConvertUnits(Nothing, 100, GARSAVIKUnits.ICUnit.UNIT_MILLIMETERS, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS), 9)
        Assert.Equal(100.0, Utils.ConvertMMtoScene(Doc, 100), 9)
        Doc.LengthUnit = eZLengthUnit.Z_INCH
        ' Page units follow the document's length unit: with inches, 100 / 25.4 = 3.937008.
        Assert.Equal(3.937008, cUnits.ConvertUnits(Nothing, 100, GARSAVIKUnits.ICUnit.UNIT_MILLIMETERS, GARSAVIKUnits.ICUnit.UNIT_PAGEUNITS), 5)
        Doc.LengthUnit = eZLengthUnit.Z_METER
        ' With the document set to metres, scene values follow it, so 100 mm becomes 0.1.
        Assert.Equal(0.1, Utils.ConvertMMtoScene(Doc, 100), 9)
        ' System angle units are radians, so 90 degrees converts to π/2.
        Assert.Equal(Math.PI / 2, cUnits.ConvertUnits(Nothing, 90, GARSAVIKUnits.ICUnit.UNIT_DEGREES, GARSAVIKUnits.ICUnit.UNIT_SYSTEM_ANGLE_UNITS), 9)
        ' A length and an angle do not convert into each other.
        Assert.Equal(0.0, cUnits.ConvertUnits(Nothing, 90, GARSAVIKUnits.ICUnit.UNIT_DEGREES, GARSAVIKUnits.ICUnit.UNIT_MILLIMETERS))
    End Sub

    <Fact>
    Public Sub ProfileBuildersGiveSizeBoxAnchorAndOutline()
        Dim part As ICNode = NewHE(1000)
        ' The first shape in the part's history is the extrude CreateHE made, and its size box
        ' holds the section and the length.
        Dim ext As Object = part.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(1)
        Dim sb As Object = ext.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        Assert.Equal(100.0, CDbl(sb.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triLength).Value))
        Assert.Equal(96.0, CDbl(sb.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triWidth).Value))
        Assert.Equal(1000.0, CDbl(sb.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value))
        Dim x As Double, y As Double, z As Double
        Utils.GetShapeAnchorPosition(ext, x, y, z)
        ' The anchor (set at H, B with the sketch) is the section's middle, measured from the size box's corner.
        Assert.Equal({50.0, 48.0, 0.0}, {x, y, z})
        ' The body is the outline (B wide, H high) times the length, in metres.
        Dim box As Object = CType(part, IZPart).GetBody().GetBoundingBox()
        ' The bounding box is in metres, so the 100 mm length of the section reads 0.1, checked to
        ' six decimals.
        Assert.Equal(0.1, CDbl(box(3)) - CDbl(box(0)), 6)
        Assert.Equal(0.096, CDbl(box(4)) - CDbl(box(1)), 6)
        Assert.Equal(1.0, CDbl(box(5)) - CDbl(box(2)), 6)
        ' Building again reuses the extrude instead of adding a second one.
        GeomUtils.CreateHE(part, 96, 100, 5, 8, 12, 500)
        ' After the rebuild with length 500, the history still holds a single shape.
        Assert.Equal(1, CInt(part.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.Count))
        Dim tube As ICNode = CType(Doc.CreatePart(), ICNode)
        ' A tube of outer diameter 48.3, wall 3.2 and length 600 spans 0.0483 m across, checked to
        ' four decimals only, and 0.6 m along Z.
        GeomUtils.CreateTubo(tube, 48.3, 3.2, 600)
        box = CType(tube, IZPart).GetBody().GetBoundingBox()
        Assert.Equal(0.0483, CDbl(box(3)) - CDbl(box(0)), 4)
        Assert.Equal(0.6, CDbl(box(5)) - CDbl(box(2)), 6)
    End Sub

    <Fact>
    Public Sub JPointGivesStartAndEndFramesOfTheProfile()
        Dim part As ICNode = NewHE(1000)
        ' The part is moved to (10, 20, 30). The local frames ignore this: the start stays at the
        ' origin and the end at z 1000. The global end frame adds the offset: z = 1000 + 30 = 1030
        ' and x = 10.
        Utils.SetShapePosition(part, 10, 20, 30)
        Dim jp As New JPoint(part)
        Dim x As Double, y As Double, z As Double
        jp.LocalStartMatrix.GetTranslation(x, y, z)
        Assert.Equal({0.0, 0.0, 0.0}, {x, y, z})
        jp.LocalEndMatrix.GetTranslation(x, y, z)
        Assert.Equal(1000.0, z, 6)
        jp.EndMatrix.GetTranslation(x, y, z)
        Assert.Equal(1030.0, z, 3)
        Assert.Equal(10.0, x, 3)
    End Sub

    <Fact>
    Public Sub AttachElementsMovesTheSlaveConnectorOntoTheMaster()
        Dim master As ICNode = NewHE(1000)
        Dim slave As ICNode = NewHE(500)
        Dim cMath As IZMathUtility = m_cApp
        Dim m As ZMathMatrix = New ZMathMatrix()
        ' Connector matrices are in metres, so a translation of 1.0 puts the master's End
        ' connector at the far end of the 1000 mm part.
        m.SetTranslation(0, 0, 1.0)
        CType(master, IZConnectorMgr).CreateConnector(eZConnectorType.Z_CONNECTOR_AXES, "End", m)
        CType(slave, IZConnectorMgr).CreateConnector(eZConnectorType.Z_CONNECTOR_AXES, "Start", New ZMathMatrix())
        ' The slave is moved 300 along X first, so matching positions afterwards can only come
        ' from the attachment moving it.
        Utils.SetShapePosition(slave, 300, 0, 0)
        Assert.True(SetConnector.AttachElements(master, slave, 0, 0))
        ' Both connector positions are taken in each part's own coordinates and transformed to
        ' global ones before they are compared.
        Dim pM As ZMathPoint = CType(master, IZConnectorMgr).GetConnectorPosition(CType(master, IZConnectorMgr).GetConnectorIdByIndex(0))
        pM.TransformBy(CType(master, IZSceneElement).GetTransformToGlobal())
        Dim pS As ZMathPoint = CType(slave, IZConnectorMgr).GetConnectorPosition(CType(slave, IZConnectorMgr).GetConnectorIdByIndex(0))
        pS.TransformBy(CType(slave, IZSceneElement).GetTransformToGlobal())
        Assert.Equal(pM.X, pS.X, 6)
        Assert.Equal(pM.Y, pS.Y, 6)
        Assert.Equal(pM.Z, pS.Z, 6)
        ' Without connectors on one side nothing is attached.
        Assert.False(SetConnector.AttachElements(master, NewHE(100), 0, 0))
    End Sub
End Class
