' Stand-in for IronCAD's scene files: loads the stand-in's own plain-text ".ics" format (library models, catalogue items).
'
' FORMAT. One statement a line; "#" starts a comment line; tokens are separated by blanks, "double quotes" make one token.
' Lengths are in the file's unit (statement "unit mm|cm|m|in|ft|yd", default mm), angles in degrees.
'   addin PROGID            catalogue item: the add-in class the drop creates (its ProgId)
'   handler METHOD          catalogue item: the drop handler, called with (shape, hook) or (hook)
'   title TEXT              a description (ignored)
'   assembly NAME ... end   an assembly (group); blocks nest
'   part NAME ... end       a part
'   extrude NAME ... end    inside a part: a history shape (prism of its outline, height = size H)
' Inside an element (part, assembly or extrude):
'   size L W H | position X Y Z [RX RY RZ ANGLE] | anchor X Y Z [RX RY RZ ANGLE] | mirror N | suppressed
'   name SLOT TEXT | number SLOT VALUE            variable component, name and number slots
'   expr size|position|anchor VAR TEXT            an expression on a variable (VAR: length width height x y z rotx roty rotz rotangle)
' Inside a part or assembly:
'   kind part|sheetmetal|wire|profile|facet       the ICApi element type (default part / assembly)
'   param NAME VALUE [length|scalar] [EXPRESSION]  a parameter (length by default)
'   property TITLE VALUE                           a custom property
'   attribute SET NAME VALUE                       an attribute (number, true/false or text)
'   connector NAME X Y Z [ZX ZY ZZ [XX XY XZ]]     a connector: origin (a value may be an expression), Z axis, X axis (part coordinates)
'   bom PARTNUMBER DESCRIPTION [yes|no]            BOM data (included by default)
'   density KG/M3 | material NAME | color R G B [TRANSPARENCY%] | thickness T
'   classid {GUID}          add-on and UI behaviour components: double-click, pre-update and update run the add-on
'   behavior EVENT addon|default   EVENT: dblclick preupdate update postupdate drop; "behavior move nomove"
'   line X1 Y1 Z1 X2 Y2 Z2 | circle X Y Z R        curves of a wire or profile
' Inside an extrude:
'   outline X1 Y1 X2 Y2 ... a closed path (sketch coordinates) | ellipse CX CY R [R2] | sketch X Y Z (sketch position)
'   subtract                the shape is a cut (recorded, not in the geometry)
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Namespace ICStandIn

    ''' <summary>What a catalogue item names besides its elements.</summary>
    Public Class IcsInfo
        Public ProgId As String = ""
        Public Handler As String = ""
        Public Title As String = ""
        Public Elements As New List(Of ICNode)
    End Class

    Public Module IcsLoader

        Public Function Tokenize(ByVal line As String) As List(Of String)
            Dim res As New List(Of String)
            Dim i As Integer = 0
            While i < line.Length
                If Char.IsWhiteSpace(line(i)) Then
                    i += 1
                ElseIf line(i) = """"c Then
                    Dim j As Integer = line.IndexOf(""""c, i + 1)
                    If j < 0 Then j = line.Length
                    res.Add(line.Substring(i + 1, j - i - 1))
                    i = j + 1
                Else
                    Dim j As Integer = i
                    While j < line.Length AndAlso Not Char.IsWhiteSpace(line(j))
                        j += 1
                    End While
                    res.Add(line.Substring(i, j - i))
                    i = j
                End If
            End While
            Return res
        End Function

        Private Function Num(ByVal s As String) As Double
            Dim d As Double
            If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            Throw New FormatException("Number expected: " & s)
        End Function

        Private Function UnitMetres(ByVal s As String) As Double
            Select Case s.ToLowerInvariant()
                Case "mm" : Return 0.001
                Case "cm" : Return 0.01
                Case "m" : Return 1
                Case "in", "inch" : Return 0.0254
                Case "ft" : Return 0.3048
                Case "yd" : Return 0.9144
            End Select
            Throw New FormatException("Unknown unit " & s)
        End Function

        Private Function ValueOf(ByVal s As String) As Object
            Dim d As Double
            If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            If String.Equals(s, "true", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(s, "false", StringComparison.OrdinalIgnoreCase) Then Return False
            Return s
        End Function

        ''' <summary>Reads a .ics file and creates its elements under parent (the scene root when Nothing).</summary>
        Public Function Load(ByVal doc As ICDocument, ByVal strPath As String, ByVal parent As ICNode) As IcsInfo
            Dim fullPath As String = strPath
            If Not IO.File.Exists(fullPath) Then fullPath = strPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
            If Not IO.File.Exists(fullPath) Then Throw New IO.FileNotFoundException("Model file not found: " & strPath, strPath)
            Return Parse(doc, IO.File.ReadAllLines(fullPath), If(parent, doc.Root), fullPath)
        End Function

        Public Function Parse(ByVal doc As ICDocument, ByVal lines As IEnumerable(Of String), ByVal parent As ICNode, Optional ByVal strSource As String = "") As IcsInfo
            Dim info As New IcsInfo()
            Dim stack As New Stack(Of ICNode)
            stack.Push(If(parent, doc.Root))
            Dim dScale As Double = 0.001 / doc.UnitScale
            Dim lineNo As Integer = 0
            For Each raw In lines
                lineNo += 1
                Dim line As String = raw.Trim()
                If line = "" OrElse line.StartsWith("#") Then Continue For
                Dim t As List(Of String) = Tokenize(line)
                Dim kw As String = t(0).ToLowerInvariant()
                Dim cur As ICNode = stack.Peek()
                Try
                    Select Case kw
                        Case "unit" : dScale = UnitMetres(t(1)) / doc.UnitScale
                        Case "addin" : info.ProgId = t(1)
                        Case "handler" : info.Handler = t(1)
                        Case "title" : info.Title = String.Join(" ", t.Skip(1))
                        Case "assembly", "part", "extrude"
                            Dim et As EyeShapeTypes = If(kw = "assembly", EyeShapeTypes.triGroupShape, If(kw = "part", EyeShapeTypes.triCompoundShape, EyeShapeTypes.triExtrudeShape))
                            Dim n As ICNode = cur.NewChild(et, If(t.Count > 1, t(1), ""))
                            If stack.Count = 1 Then info.Elements.Add(n)
                            stack.Push(n)
                        Case "end"
                            If stack.Count <= 1 Then Throw New FormatException("'end' without a block")
                            stack.Pop()
                        Case Else
                            Statement(cur, kw, t, dScale)
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IcsFormatException
                    Throw New IcsFormatException(String.Format("{0}({1}): {2}", strSource, lineNo, ex.Message), ex)
                End Try
            Next
            If stack.Count > 1 Then Throw New IcsFormatException(strSource & ": missing 'end'", Nothing)
            Return info
        End Function

        Private Sub SetPlacement(ByVal c As ICComponent, ByVal t As List(Of String), ByVal dScale As Double)
            c.SetValue(EyePositionAndAnchorComponentVariables.triX, Num(t(1)) * dScale)
            c.SetValue(EyePositionAndAnchorComponentVariables.triY, Num(t(2)) * dScale)
            c.SetValue(EyePositionAndAnchorComponentVariables.triZ, Num(t(3)) * dScale)
            If t.Count >= 8 Then
                c.SetValue(EyePositionAndAnchorComponentVariables.triRotX, Num(t(4)))
                c.SetValue(EyePositionAndAnchorComponentVariables.triRotY, Num(t(5)))
                c.SetValue(EyePositionAndAnchorComponentVariables.triRotZ, Num(t(6)))
                c.SetValue(EyePositionAndAnchorComponentVariables.triRotAngle, Num(t(7)))
            End If
        End Sub

        Private Sub Statement(ByVal n As ICNode, ByVal kw As String, ByVal t As List(Of String), ByVal s As Double)
            Select Case kw
                Case "size"
                    Dim sb As ICComponent = n.Comp(EyeShapeComponentTypes.triSizeBox)
                    sb.SetValue(EyeSizeboxComponentVariables.triLength, Num(t(1)) * s)
                    sb.SetValue(EyeSizeboxComponentVariables.triWidth, Num(t(2)) * s)
                    sb.SetValue(EyeSizeboxComponentVariables.triHeight, Num(t(3)) * s)
                Case "position" : SetPlacement(n.Comp(EyeShapeComponentTypes.triPosition), t, s)
                Case "anchor" : SetPlacement(n.Comp(EyeShapeComponentTypes.triAnchor), t, s)
                Case "mirror" : n.Comp(EyeShapeComponentTypes.triPosition).SetValue(EyePositionAndAnchorComponentVariables.triMirror, Num(t(1)))
                Case "suppressed" : n.IsSuppressed = True
                Case "name" : VarComp(n).SetValue(EyeVariableComponentVariables.triName, t(2), CInt(Num(t(1))))
                Case "number" : VarComp(n).SetValue(EyeVariableComponentVariables.triNumber, Num(t(2)), CInt(Num(t(1))))
                Case "expr"
                    Dim kind As EyeShapeComponentTypes = EyeShapeComponentTypes.triSizeBox
                    If t(1).ToLowerInvariant() = "position" Then kind = EyeShapeComponentTypes.triPosition
                    If t(1).ToLowerInvariant() = "anchor" Then kind = EyeShapeComponentTypes.triAnchor
                    Dim names As String() = If(kind = EyeShapeComponentTypes.triSizeBox, New String() {"length", "width", "height"}, New String() {"x", "y", "z", "rotx", "roty", "rotz", "rotangle"})
                    Dim ids As Integer() = If(kind = EyeShapeComponentTypes.triSizeBox, New Integer() {EyeSizeboxComponentVariables.triLength, EyeSizeboxComponentVariables.triWidth, EyeSizeboxComponentVariables.triHeight}, New Integer() {0, 1, 2, 3, 4, 5, 6})
                    Dim k As Integer = Array.IndexOf(names, t(2).ToLowerInvariant())
                    If k < 0 Then Throw New FormatException("Unknown variable " & t(2))
                    CType(n.Comp(kind).Variable(ids(k)), ICVariable).Expression = t(3)
                Case "kind"
                    Select Case t(1).ToLowerInvariant()
                        Case "part" : n.ZType = eZElementType.Z_ELEMENT_PART
                        Case "sheetmetal" : n.ZType = eZElementType.Z_ELEMENT_SHEETMETAL_PART
                        Case "wire" : n.ZType = eZElementType.Z_ELEMENT_WIRE
                        Case "wirepart" : n.ZType = eZElementType.Z_ELEMENT_WIRE_PART
                        Case "profile" : n.ZType = eZElementType.Z_ELEMENT_PROFILE
                        Case "facet" : n.ZType = eZElementType.Z_ELEMENT_FACET_PART
                        Case "assembly" : n.ZType = eZElementType.Z_ELEMENT_ASSEMBLY
                        Case Else : Throw New FormatException("Unknown kind " & t(1))
                    End Select
                Case "param"
                    Dim bScalar As Boolean = t.Count > 3 AndAlso t(3).ToLowerInvariant() = "scalar"
                    Dim p As New ICParam(n, t(1), If(bScalar, eZParamType.Z_PARAMETER_TYPE_SCALAR, eZParamType.Z_PARAMETER_TYPE_LENGTH))
                    p.PageValue = Num(t(2)) * If(bScalar, 1, s)
                    If t.Count > 4 Then p.Expression = t(4)
                    n.Params.Add(p)
                    If Not n.HasComp(EyeShapeComponentTypes.triParameters) Then n.Comp(EyeShapeComponentTypes.triParameters)
                Case "property" : n.CustomMgr.AddCustomProp(t(1), If(t.Count > 2, t(2), ""))
                Case "attribute" : n.AttrMgr.CreateAttributeSet(t(1)).Add(t(2), ValueOf(t(3)), False)
                Case "connector"
                    Dim u As Double = s * n.Doc.UnitScale
                    ' An origin value that is not a number is an expression (page units), followed when read.
                    Dim ex As String() = {t(2), t(3), t(4)}
                    Dim o(2) As Double
                    For i As Integer = 0 To 2
                        If Double.TryParse(ex(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, o(i)) Then o(i) *= u : ex(i) = ""
                    Next
                    Dim z As Double() = If(t.Count >= 8, New Double() {Num(t(5)), Num(t(6)), Num(t(7))}, New Double() {0, 0, 1})
                    Dim x As Double() = If(t.Count >= 11, New Double() {Num(t(8)), Num(t(9)), Num(t(10))}, Nothing)
                    n.CreateConnector(eZConnectorType.Z_CONNECTOR_AXES, t(1), New ZMathMatrix(MathUtil.Frame(o, z, x)))
                    If ex.Any(Function(e) e <> "") Then n.Connectors.Last().Expr = ex : n.Connectors.Last().Owner = n
                Case "bom"
                    n.BomPN = t(1)
                    n.BomDesc = If(t.Count > 2, t(2), "")
                    n.BomIncluded = Not (t.Count > 3 AndAlso t(3).ToLowerInvariant() = "no")
                Case "density" : n.Density = Num(t(1))
                Case "material" : n.Material = t(1)
                Case "color"
                    n.Finish.Color = RGB(CInt(Num(t(1))), CInt(Num(t(2))), CInt(Num(t(3))))
                    If t.Count > 4 Then n.Finish.Transparency = Num(t(4)) / 100
                Case "thickness" : n.SheetThickness = Num(t(1)) * s
                Case "classid"
                    Dim ui As ICComponent = n.Comp(EyeShapeComponentTypes.triUIBehavior)
                    ui.SetValue(EyeBehaviorComponentVariables.triDoubleClickEvent, EyeEventActions.triExecuteAddOn)
                    ui.SetValue(EyeBehaviorComponentVariables.triPreUpdateEvent, EyeEventActions.triExecuteAddOn)
                    ui.SetValue(EyeBehaviorComponentVariables.triUpdateEvent, EyeEventActions.triExecuteAddOn)
                    n.Comp(EyeShapeComponentTypes.triAddOn).SetValue(EyeAddOnComponentVariables.triClassID, t(1))
                Case "behavior"
                    Dim ui As ICComponent = n.Comp(EyeShapeComponentTypes.triUIBehavior)
                    Dim ev As String = t(1).ToLowerInvariant()
                    If ev = "move" Then
                        ui.SetValue(EyeBehaviorComponentVariables.triMoveControl, If(t(2).ToLowerInvariant() = "nomove", EyeMoveBehaviorTypes.triNoMove, EyeMoveBehaviorTypes.triFreeMove))
                    Else
                        Dim evs As String() = {"dblclick", "preupdate", "update", "move", "drop", "postupdate"}
                        Dim k As Integer = Array.IndexOf(evs, ev)
                        If k < 0 Then Throw New FormatException("Unknown event " & t(1))
                        ui.SetValue(k, If(t(2).ToLowerInvariant() = "addon", EyeEventActions.triExecuteAddOn, EyeEventActions.triDefault))
                    End If
                Case "line"
                    n.CreateLine(New Double() {Num(t(1)) * s * n.Doc.UnitScale, Num(t(2)) * s * n.Doc.UnitScale, Num(t(3)) * s * n.Doc.UnitScale},
                                 New Double() {Num(t(4)) * s * n.Doc.UnitScale, Num(t(5)) * s * n.Doc.UnitScale, Num(t(6)) * s * n.Doc.UnitScale}, 1)
                Case "circle"
                    n.CreateCircle(New Double() {Num(t(1)) * s * n.Doc.UnitScale, Num(t(2)) * s * n.Doc.UnitScale, Num(t(3)) * s * n.Doc.UnitScale}, Num(t(4)) * s * n.Doc.UnitScale, eZArcType.Z_ARC_CIRCLE)
                Case "outline"
                    Dim sk As ICSketch = n.Comp(EyeShapeComponentTypes.triProfile).Profile
                    Dim path As ICComponent = sk.CompList(EyeShapeComponentTypes.triPath).AddAndReturn(sk)
                    path.SetStartPoint(Num(t(1)) * s, Num(t(2)) * s)
                    For i As Integer = 3 To t.Count - 2 Step 2
                        path.AddLineTo(Num(t(i)) * s, Num(t(i + 1)) * s)
                    Next
                Case "ellipse"
                    Dim sk As ICSketch = n.Comp(EyeShapeComponentTypes.triProfile).Profile
                    Dim path As ICComponent = sk.CompList(EyeShapeComponentTypes.triPath).AddAndReturn(sk)
                    path.AddEllipse(Num(t(1)) * s, Num(t(2)) * s, Num(t(3)) * s, If(t.Count > 4, Num(t(4)) * s, -1))
                Case "sketch"
                    Dim sk As ICSketch = n.Comp(EyeShapeComponentTypes.triProfile).Profile
                    SetPlacement(sk.Comp(EyeShapeComponentTypes.triPosition), t, s)
                Case "subtract"
                    n.Comp(EyeShapeComponentTypes.triSweep).SetValue(EyeSolidComponentVariables.triOperationType, EyeShapeOperationTypes.triSubtract)
                Case Else
                    Throw New FormatException("Unknown statement '" & kw & "'")
            End Select
        End Sub

        Private Function VarComp(ByVal n As ICNode) As ICComponent
            Return n.Comp(EyeShapeComponentTypes.triVariable)
        End Function

    End Module

    Public Class IcsFormatException
        Inherits Exception
        Public Sub New(ByVal msg As String, ByVal inner As Exception)
            MyBase.New(msg, inner)
        End Sub
    End Class

End Namespace
