' Stand-in for IronCAD's host side: what IronCAD does on the user's drops, double-clicks and updates (drag-drop hook,
' add-in calls by ProgId and class id), plus a text listing of the scene, for the host program and the tests.
Imports System.Reflection
Imports System.Text
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Namespace ICStandIn

    ''' <summary>The element under a drop: Part(True) gives its tree shape; points are in its coordinates (page units).</summary>
    Public Class ICHitElement
        Friend Node As ICNode
        Friend Local As Double()
        Friend HitId As Integer

        Public Function Part(Optional ByVal bTop As Boolean = True) As ICNode
            Return Node
        End Function

        Public ReadOnly Property PickPointX As Double
            Get
                Return Local(0)
            End Get
        End Property
        Public ReadOnly Property PickPointY As Double
            Get
                Return Local(1)
            End Get
        End Property
        Public ReadOnly Property PickPointZ As Double
            Get
                Return Local(2)
            End Get
        End Property
        Public ReadOnly Property Pointx As Double
            Get
                Return Local(0)
            End Get
        End Property
        Public ReadOnly Property Pointy As Double
            Get
                Return Local(1)
            End Get
        End Property
        Public ReadOnly Property Pointz As Double
            Get
                Return Local(2)
            End Get
        End Property

        ''' <summary>The face id (or a wire's curve id) under the drop.</summary>
        Public ReadOnly Property PersID As Integer
            Get
                Return HitId
            End Get
        End Property
    End Class

    ''' <summary>The drag-drop hook a drop handler receives.</summary>
    Public Class ICDragDropHook
        Friend Doc As ICDocument
        Friend Hit As ICHitElement
        Friend HitType As EyeHitElementTypes = EyeHitElementTypes.triElementHitTypeNone

        Public ReadOnly Property application As ICApplication
            Get
                Return Doc.App
            End Get
        End Property

        Public ReadOnly Property page As ICDocument
            Get
                Return Doc
            End Get
        End Property

        ''' <summary>Nothing when dropped on empty space.</summary>
        Public ReadOnly Property HitElement As ICHitElement
            Get
                Return Hit
            End Get
        End Property

        Public ReadOnly Property HitElementType As EyeHitElementTypes
            Get
                Return HitType
            End Get
        End Property

        ''' <summary>Fills the 16 values (metres) of the hit part's transform to global; identity without a hit.</summary>
        Public Sub GetFastenerParent(ByRef m As Double())
            Dim g As Double() = If(Hit Is Nothing, MathUtil.Identity(), Hit.Node.ToGlobalMatrix())
            If m Is Nothing OrElse m.Length < 16 Then ReDim m(15)
            For i As Integer = 0 To 15 : m(i) = g(i) : Next
        End Sub
    End Class

    Partial Public Class ICDocument

        ''' <summary>The last message of Drop, DblClick and UpdateElement (what was called, or why not).</summary>
        Public Property LastMessage As String = ""

        ''' <summary>The scene's top-level elements.</summary>
        Public ReadOnly Property TopElements As IList(Of ICNode)
            Get
                Return Root.Children.AsReadOnly()
            End Get
        End Property

        ''' <summary>Loads a .ics file's elements under parent (the root when Nothing); returns the top elements made.</summary>
        Public Function LoadFile(ByVal strPath As String, Optional ByVal parent As ICNode = Nothing) As List(Of ICNode)
            Return IcsLoader.Load(Me, strPath, parent).Elements
        End Function

        ''' <summary>An element by name (depth first, tree shapes before history shapes), "#id", or a path "A/B".</summary>
        Public Function FindByName(ByVal strName As String) As ICNode
            If strName.StartsWith("#") Then
                Dim id As Integer
                If Integer.TryParse(strName.Substring(1), id) Then Return FindById(id)
            End If
            If strName.Contains("/") Then Return FindByPath(strName.Replace("/"c, ChrW(13)))
            Dim all As List(Of ICNode) = Root.Descendants().ToList()
            Dim n As ICNode = all.FirstOrDefault(Function(x) x.Kind <> NodeKind.Feature AndAlso x.Name = strName)
            If n Is Nothing Then n = all.FirstOrDefault(Function(x) x.Name = strName)
            If n Is Nothing Then n = all.FirstOrDefault(Function(x) String.Equals(x.Name, strName, StringComparison.OrdinalIgnoreCase))
            Return n
        End Function

        ''' <summary>The selected elements, in selection order (a copy).</summary>
        Public ReadOnly Property SelectedElements As List(Of ICNode)
            Get
                Return Selection.ToList()
            End Get
        End Property

        ''' <summary>Replaces the selection.</summary>
        Public Sub [Select](ByVal ParamArray elems As ICNode())
            Selection.Clear()
            SelectedFaces.Clear()
            For Each n In elems
                If n IsNot Nothing AndAlso Not Selection.Contains(n) Then Selection.Add(n)
            Next
        End Sub

        ''' <summary>Adds a picked face of an element to the selection (what GetSelectedFaces gives back).</summary>
        Public Sub SelectFace(ByVal elem As ICNode, ByVal faceId As Integer)
            If Not Selection.Contains(elem) Then Selection.Add(elem)
            If Not SelectedFaces.ContainsKey(elem) Then SelectedFaces(elem) = New List(Of Integer)
            SelectedFaces(elem).Add(faceId)
        End Sub

#Region "Add-in calls"
        Private Shared Iterator Function LoadedTypes() As IEnumerable(Of Type)
            For Each a In AppDomain.CurrentDomain.GetAssemblies()
                Dim ts As Type() = Nothing
                Try
                    ts = a.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    ts = ex.Types.Where(Function(x) x IsNot Nothing).ToArray()
                Catch ex As Exception
                    ts = New Type() {}
                End Try
                For Each t In ts
                    Yield t
                Next
            Next
        End Function

        ''' <summary>The loaded class carrying this ProgId, or Nothing.</summary>
        Public Shared Function FindClassByProgId(ByVal strProgId As String) As Type
            ' Only types in assemblies already loaded in this AppDomain are searched, by their
            ' ProgIdAttribute. COM resolves a ProgId through the registry, so an add-in that is
            ' registered but not loaded here is not found.
            For Each t In LoadedTypes()
                Dim a = t.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False)
                If a.Length > 0 AndAlso String.Equals(CType(a(0), Runtime.InteropServices.ProgIdAttribute).Value, strProgId, StringComparison.OrdinalIgnoreCase) Then Return t
            Next
            Return Nothing
        End Function

        ''' <summary>The loaded class carrying this Guid ("{...}" or bare), or Nothing.</summary>
        Public Shared Function FindClassByGuid(ByVal strGuid As String) As Type
            Dim g As Guid
            If Not Guid.TryParse(strGuid.Trim(), g) Then Return Nothing
            ' As with ProgIds, only loaded types are matched, here by their GuidAttribute. COM
            ' looks a class id up in the registry instead, and the found type is then created
            ' in-process with Activator.CreateInstance rather than through COM activation.
            For Each t In LoadedTypes()
                Dim a = t.GetCustomAttributes(GetType(Runtime.InteropServices.GuidAttribute), False)
                If a.Length > 0 Then
                    Dim g2 As Guid
                    If Guid.TryParse(CType(a(0), Runtime.InteropServices.GuidAttribute).Value, g2) AndAlso g2 = g Then Return t
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Calls a public method by name, converting the arguments to its parameter types; inner exceptions rethrown.</summary>
        Public Shared Function CallMethod(ByVal target As Object, ByVal mi As MethodInfo, ByVal args As Object()) As Object
            Dim ps As ParameterInfo() = mi.GetParameters()
            Dim a(ps.Length - 1) As Object
            For i As Integer = 0 To ps.Length - 1
                Dim v As Object = If(i < args.Length, args(i), Type.Missing)
                Dim pt As Type = ps(i).ParameterType
                If pt.IsByRef Then pt = pt.GetElementType()
                If v Is Type.Missing AndAlso ps(i).IsOptional Then
                    a(i) = ps(i).DefaultValue
                ElseIf v IsNot Nothing AndAlso pt IsNot GetType(Object) AndAlso Not pt.IsInstanceOfType(v) AndAlso TypeOf v Is IConvertible Then
                    a(i) = Convert.ChangeType(v, pt, Globalization.CultureInfo.InvariantCulture)
                Else
                    a(i) = v
                End If
            Next
            Try
                Return mi.Invoke(target, a)
            Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Return Nothing
            End Try
        End Function

        Private Shared Function FindMethod(ByVal t As Type, ByVal strName As String, ByVal counts As Integer()) As MethodInfo
            For Each c In counts
                Dim mi As MethodInfo = t.GetMethods(BindingFlags.Public Or BindingFlags.Instance).FirstOrDefault(Function(m) String.Equals(m.Name, strName, StringComparison.OrdinalIgnoreCase) AndAlso m.GetParameters().Length = c)
                If mi IsNot Nothing Then Return mi
            Next
            Return Nothing
        End Function

        ''' <summary>The add-on class id ("{GUID}") of a shape, or "".</summary>
        Public Function AddOnClassId(ByVal elem As ICNode) As String
            If Not elem.HasComp(EyeShapeComponentTypes.triAddOn) Then Return ""
            Return Convert.ToString(elem.Comp(EyeShapeComponentTypes.triAddOn).GetVar(EyeAddOnComponentVariables.triClassID, -1).Value)
        End Function

        ''' <summary>False when the shape's UI behaviour explicitly leaves the event to IronCAD (triDefault).</summary>
        Private Function EventEnabled(ByVal elem As ICNode, ByVal ev As EyeBehaviorComponentVariables) As Boolean
            If Not elem.HasComp(EyeShapeComponentTypes.triUIBehavior) Then Return True
            Dim ui As ICComponent = elem.Comp(EyeShapeComponentTypes.triUIBehavior)
            If Not ui.Vars.ContainsKey(CInt(ev).ToString()) Then Return True
            Return CInt(ui.GetDouble(ev)) = EyeEventActions.triExecuteAddOn
        End Function

        ''' <summary>Makes the hook for a drop at a global point (page units) on an element (or on empty space).</summary>
        Public Function MakeHook(ByVal onElement As ICNode, ByVal x As Double, ByVal y As Double, ByVal z As Double) As ICDragDropHook
            Dim hook As New ICDragDropHook With {.Doc = Me}
            If onElement Is Nothing Then Return hook
            Dim s As Double = UnitScale
            Dim gi As Double() = MathUtil.Invert(onElement.ToGlobalMatrix())
            Dim lm As Double() = MathUtil.TransformPoint(gi, x * s, y * s, z * s)
            Dim hit As New ICHitElement With {.Node = onElement, .Local = New Double() {lm(0) / s, lm(1) / s, lm(2) / s}}
            Dim body As New ICBody(onElement)
            If body.Faces.Count > 0 Then
                Dim best As Double = Double.MaxValue
                For Each f In body.Faces
                    Dim q As Double() = Geometry.ClosestOnFacet(f, lm)
                    Dim d As Double = (q(0) - lm(0)) ^ 2 + (q(1) - lm(1)) ^ 2 + (q(2) - lm(2)) ^ 2
                    If d < best - 0.0000000001 Then best = d : hit.HitId = f.Id
                Next
                hook.HitType = EyeHitElementTypes.triElementHitTypeFace
            ElseIf onElement.Curves.Count > 0 Then
                Dim best As Double = Double.MaxValue
                For Each cv In onElement.Curves
                    Dim d As Double = If(cv.IsCircle, Math.Abs(Math.Sqrt((lm(0) - cv.Data(0)) ^ 2 + (lm(1) - cv.Data(1)) ^ 2) - cv.Data(3)),
                                         DistToSegment(lm, cv.Data))
                    If d < best Then best = d : hit.HitId = cv.Id
                Next
                hook.HitType = EyeHitElementTypes.triElementHitTypeEdge
            End If
            hook.Hit = hit
            Return hook
        End Function

        Private Shared Function DistToSegment(ByVal p As Double(), ByVal d As Double()) As Double
            Dim ab As Double() = {d(3) - d(0), d(4) - d(1), d(5) - d(2)}
            Dim l2 As Double = MathUtil.Dot(ab, ab)
            Dim t As Double = If(l2 > 0, Math.Max(0, Math.Min(1, ((p(0) - d(0)) * ab(0) + (p(1) - d(1)) * ab(1) + (p(2) - d(2)) * ab(2)) / l2)), 0)
            Return Math.Sqrt((d(0) + ab(0) * t - p(0)) ^ 2 + (d(1) + ab(1) * t - p(1)) ^ 2 + (d(2) + ab(2) * t - p(2)) ^ 2)
        End Function

        ''' <summary>
        ''' Drops a catalogue item (.ics with "addin" and "handler") at a global point (page units), on an element or on
        ''' empty space: creates what the item describes at the point, builds the hook, creates the add-in class by ProgId
        ''' and calls the handler with (shape, hook) or (hook). Returns the dropped shape (the handler may have deleted it).
        ''' </summary>
        Public Function Drop(ByVal strItemPath As String, Optional ByVal onElement As ICNode = Nothing, Optional ByVal x As Double = 0, Optional ByVal y As Double = 0, Optional ByVal z As Double = 0) As ICNode
            Dim info As IcsInfo = IcsLoader.Load(Me, strItemPath, Root)
            Dim shape As ICNode = If(info.Elements.Count > 0, info.Elements(0), Nothing)
            For Each n In info.Elements
                Dim pc As ICComponent = n.Comp(EyeShapeComponentTypes.triPosition)
                pc.SetValue(EyePositionAndAnchorComponentVariables.triX, pc.GetDouble(EyePositionAndAnchorComponentVariables.triX) + x)
                pc.SetValue(EyePositionAndAnchorComponentVariables.triY, pc.GetDouble(EyePositionAndAnchorComponentVariables.triY) + y)
                pc.SetValue(EyePositionAndAnchorComponentVariables.triZ, pc.GetDouble(EyePositionAndAnchorComponentVariables.triZ) + z)
            Next
            Dim hook As ICDragDropHook = MakeHook(onElement, x, y, z)
            ' As in IronCAD, the dropped item is the selection when its handler runs.
            If shape IsNot Nothing Then [Select](shape)
            If info.ProgId = "" OrElse info.Handler = "" Then
                LastMessage = "Dropped " & IO.Path.GetFileName(strItemPath) & " (no add-in handler)."
                Return shape
            End If
            Dim t As Type = FindClassByProgId(info.ProgId)
            If t Is Nothing Then
                LastMessage = "Add-in class " & info.ProgId & " not found; " & IO.Path.GetFileName(strItemPath) & " dropped without it."
                Return shape
            End If
            Dim mi As MethodInfo = FindMethod(t, info.Handler, New Integer() {2, 1, 0})
            If mi Is Nothing Then
                LastMessage = info.ProgId & " has no method " & info.Handler & "."
                Return shape
            End If
            Dim target As Object = Activator.CreateInstance(t)
            Select Case mi.GetParameters().Length
                Case 2 : CallMethod(target, mi, New Object() {shape, hook})
                Case 1 : CallMethod(target, mi, New Object() {hook})
                Case Else : CallMethod(target, mi, New Object() {})
            End Select
            LastMessage = "Called " & info.ProgId & "." & mi.Name & "."
            Return shape
        End Function

        Private Function AddInFor(ByVal elem As ICNode, ByRef strWhy As String) As Object
            Dim cls As String = AddOnClassId(elem)
            If cls = "" Then strWhy = elem.Name & " has no add-on class id." : Return Nothing
            Dim t As Type = FindClassByGuid(cls)
            If t Is Nothing Then strWhy = "No loaded class with Guid " & cls & "." : Return Nothing
            Return Activator.CreateInstance(t)
        End Function

        ''' <summary>Double-click: calls the add-on class's DblClick(shape, 0, 0). Returns False (with LastMessage) when not.</summary>
        Public Function DblClick(ByVal elem As ICNode) As Boolean
            If Not EventEnabled(elem, EyeBehaviorComponentVariables.triDoubleClickEvent) Then
                LastMessage = elem.Name & ": double-click is not given to the add-in."
                Return False
            End If
            Dim why As String = ""
            Dim target As Object = AddInFor(elem, why)
            If target Is Nothing Then LastMessage = why : Return False
            Dim mi As MethodInfo = FindMethod(target.GetType(), "DblClick", New Integer() {3, 1})
            If mi Is Nothing Then LastMessage = target.GetType().FullName & " has no DblClick." : Return False
            ' A double click picks the element first, as a click in the scene does.
            [Select](elem)
            CallMethod(target, mi, New Object() {elem, 0, 0})
            LastMessage = "Called " & target.GetType().FullName & ".DblClick."
            Return True
        End Function

        ''' <summary>Update: calls PreUpdate, Update and PostUpdate(shape) where the add-on class has them and the shape's
        ''' UI behaviour gives the event to the add-in. Returns the number of calls.</summary>
        Public Function UpdateElement(ByVal elem As ICNode) As Integer
            Dim why As String = ""
            Dim target As Object = AddInFor(elem, why)
            If target Is Nothing Then LastMessage = why : Return 0
            Dim calls As New List(Of String)
            Dim evs As EyeBehaviorComponentVariables() = {EyeBehaviorComponentVariables.triPreUpdateEvent, EyeBehaviorComponentVariables.triUpdateEvent, EyeBehaviorComponentVariables.triPostUpdateEvent}
            Dim names As String() = {"PreUpdate", "Update", "PostUpdate"}
            For i As Integer = 0 To 2
                If Not EventEnabled(elem, evs(i)) Then Continue For
                Dim mi As MethodInfo = FindMethod(target.GetType(), names(i), New Integer() {1})
                If mi Is Nothing Then Continue For
                CallMethod(target, mi, New Object() {elem})
                calls.Add(names(i))
            Next
            elem.Update()
            LastMessage = If(calls.Count = 0, "No update handler called.", "Called " & target.GetType().FullName & "." & String.Join(", ", calls) & ".")
            Return calls.Count
        End Function
#End Region

#Region "Listing"
        Private Shared Function Fmt(ByVal d As Double) As String
            If Math.Abs(d) < 0.0000000005 Then d = 0
            Return d.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Function V(ByVal o As Object) As String
            If o Is Nothing Then Return "Nothing"
            If TypeOf o Is Double OrElse TypeOf o Is Single Then Return Fmt(CDbl(o))
            If TypeOf o Is String Then Return """" & CStr(o) & """"
            Return Convert.ToString(o, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Function KindText(ByVal n As ICNode) As String
            Select Case n.Kind
                Case NodeKind.Group : Return "assembly"
                Case NodeKind.Part
                    Select Case n.ZType
                        Case eZElementType.Z_ELEMENT_SHEETMETAL_PART : Return "sheetmetal"
                        Case eZElementType.Z_ELEMENT_WIRE, eZElementType.Z_ELEMENT_WIRE_PART : Return "wire"
                        Case eZElementType.Z_ELEMENT_PROFILE, eZElementType.Z_ELEMENT_PROFILE_PART : Return "profile"
                        Case Else : Return "part"
                    End Select
                Case NodeKind.Feature : Return If(Geometry.IsSubtract(n) OrElse n.ToolNode IsNot Nothing, "cut", n.EyeType.ToString().Replace("tri", "").Replace("Shape", "").ToLowerInvariant())
            End Select
            Return "scene"
        End Function

        Private Shared Function VarName(ByVal c As ICComponent, ByVal strKey As String) As String
            Dim k As Integer
            If Not Integer.TryParse(strKey, k) Then Return strKey
            If c.Kind = EyeShapeComponentTypes.triSizeBox Then Return CType(k, EyeSizeboxComponentVariables).ToString().Replace("tri", "").ToLowerInvariant()
            Return CType(k, EyePositionAndAnchorComponentVariables).ToString().Replace("tri", "").ToLowerInvariant()
        End Function

        Private Shared Function Placement(ByVal c As ICComponent) As String
            Dim s As String = Fmt(c.GetDouble(0)) & " " & Fmt(c.GetDouble(1)) & " " & Fmt(c.GetDouble(2))
            Dim a As Double = c.GetDouble(6)
            If Math.Abs(a) > 0.0000001 Then s &= " rot " & Fmt(c.GetDouble(3)) & " " & Fmt(c.GetDouble(4)) & " " & Fmt(c.GetDouble(5)) & " " & Fmt(a)
            Dim ex As String = String.Join(" ", c.Vars.Values.Where(Function(x) x.Expression <> "").Select(Function(x) VarName(c, x.Key) & "=""" & x.Expression & """"))
            If ex <> "" Then s &= " expr " & ex
            Return s
        End Function

        ''' <summary>The scene as text: each element with kind, placement, size box, variables, parameters, custom
        ''' properties, attributes, connectors, BOM data and add-on; history shapes indented under their part.</summary>
        Public Function ListText() As String
            Dim sb As New StringBuilder()
            sb.AppendLine("Scene (" & LengthUnit.ToString() & "), " & Root.Children.Count & " element(s)")
            For Each n In Root.Children
                ListNode(n, 1, sb)
            Next
            If Selection.Count > 0 Then sb.AppendLine("Selected: " & String.Join(", ", Selection.Select(Function(x) x.Name & " #" & x.Id)))
            Return sb.ToString()
        End Function

        Private Sub ListNode(ByVal n As ICNode, ByVal depth As Integer, ByVal sb As StringBuilder)
            Dim ind As New String(" "c, depth * 2)
            sb.AppendLine(ind & KindText(n) & " """ & n.Name & """ #" & n.Id & " (" & n.SysName & ")" & If(n.IsSuppressed, " suppressed", ""))
            ind &= "  "
            sb.AppendLine(ind & "position " & Placement(n.Comp(EyeShapeComponentTypes.triPosition)) &
                          If(CInt(n.Comp(EyeShapeComponentTypes.triPosition).GetDouble(7)) <> 0, " mirror " & CInt(n.Comp(EyeShapeComponentTypes.triPosition).GetDouble(7)), ""))
            Dim an As ICComponent = n.Comp(EyeShapeComponentTypes.triAnchor)
            If Enumerable.Range(0, 3).Any(Function(i) Math.Abs(an.GetDouble(i)) > 0.0000001) OrElse Math.Abs(an.GetDouble(6)) > 0.0000001 Then sb.AppendLine(ind & "anchor " & Placement(an))
            Dim sbx As ICComponent = n.Comp(EyeShapeComponentTypes.triSizeBox)
            sb.AppendLine(ind & "size " & Fmt(sbx.GetDouble(EyeSizeboxComponentVariables.triLength)) & " " & Fmt(sbx.GetDouble(EyeSizeboxComponentVariables.triWidth)) & " " & Fmt(sbx.GetDouble(EyeSizeboxComponentVariables.triHeight)) &
                          String.Concat(sbx.Vars.Values.Where(Function(x) x.Expression <> "").Select(Function(x) " expr " & VarName(sbx, x.Key) & "=""" & x.Expression & """")))
            Dim idx As Integer = 0
            For Each vc In n.CompList(EyeShapeComponentTypes.triVariable)
                idx += 1
                Dim items = vc.Vars.Where(Function(kv) kv.Key.Contains(":")).OrderBy(Function(kv) CInt(kv.Key.Split(":"c)(0))).ThenBy(Function(kv) CInt(kv.Key.Split(":"c)(1))).
                    Select(Function(kv) If(kv.Key.StartsWith("0:"), "name", "number") & "[" & kv.Key.Split(":"c)(1) & "]=" & V(kv.Value.Value))
                sb.AppendLine(ind & "variables" & If(idx > 1, "(" & idx & ")", "") & " " & String.Join(" ", items))
            Next
            If n.Params.Count > 0 Then sb.AppendLine(ind & "parameters " & String.Join(" ", n.Params.Select(Function(p) p.Name & "=" & Fmt(p.PageValue) & If(p.Expression <> "", "(""" & p.Expression & """)", ""))))
            If n.CustomMgr.Props.Count > 0 Then sb.AppendLine(ind & "custom " & String.Join("; ", n.CustomMgr.Props.Select(Function(kv) kv.Key & "=" & V(kv.Value))))
            For Each st In n.AttrMgr.Sets
                sb.AppendLine(ind & "attributes " & st.Name & ": " & String.Join("; ", st.Attrs.Select(Function(a) a.Name & "=" & V(a.Value))))
            Next
            For Each c In n.Connectors
                Dim m As Double() = c.Matrix, s As Double = UnitScale
                sb.AppendLine(ind & "connector """ & c.Name & """ #" & c.Id & " at " & Fmt(m(12) / s) & " " & Fmt(m(13) / s) & " " & Fmt(m(14) / s) &
                              " z " & Fmt(m(8)) & " " & Fmt(m(9)) & " " & Fmt(m(10)) & If(c.Attached.Count > 0, " attached " & String.Join(", ", c.Attached.Select(Function(a) a.Name & " #" & a.Id)), ""))
            Next
            If n.Kind = NodeKind.Part Then
                sb.AppendLine(ind & "bom pn=""" & n.BomPN & """ desc=""" & n.BomDesc & """ included=" & n.BomIncluded & " density=" & Fmt(n.Density) &
                              If(n.Material <> "", " material=" & n.Material, "") & " color=" & n.Finish.Color & If(n.Finish.Texture <> "", " texture=" & n.Finish.Texture, ""))
            End If
            Dim cls As String = AddOnClassId(n)
            If cls <> "" Then sb.AppendLine(ind & "addon " & cls)
            If n.LinkGroup IsNot Nothing Then sb.AppendLine(ind & "linked with " & String.Join(", ", n.LinkGroup.Where(Function(x) x IsNot n).Select(Function(x) "#" & x.Id)))
            If n.Curves.Count > 0 Then sb.AppendLine(ind & "curves " & n.Curves.Count)
            If n.Kind = NodeKind.Feature AndAlso n.HasComp(EyeShapeComponentTypes.triProfile) Then
                Dim paths = n.Comp(EyeShapeComponentTypes.triProfile).Profile.CompList(EyeShapeComponentTypes.triPath)
                If paths.Count > 0 Then sb.AppendLine(ind & "profile " & String.Join(" | ", paths.Select(Function(p) p.PathPoints.Count & " points" & If(p.PathFillets.Count > 0, ", " & p.PathFillets.Count & " fillets", "") & If(p.PathEllipses.Count > 0, ", " & p.PathEllipses.Count & " ellipses", ""))))
            End If
            For Each c In n.Children
                ListNode(c, depth + 1, sb)
            Next
        End Sub
#End Region

    End Class

End Namespace
