' Stand-in for IronCAD's solid geometry (interop.ICApiIronCAD bodies, faces, edges, ray tests). Solids are not modelled:
' a part's extrudes are prisms (the profile outline, fillets kept sharp, ellipses as polygons, extruded along local Z by
' the size-box height); subtract shapes are only recorded. Bodies are in the part's coordinates, metres.
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Namespace ICStandIn

    Friend Class Facet
        Public Id As Integer
        Public Pts As New List(Of Double())
        Public Normal As Double()
        Public Surf As eZSurfaceType = eZSurfaceType.Z_SURFACE_PLANE
        Public EdgeIds As New List(Of Integer)
        Public Holes As New List(Of List(Of Double()))

        Public Function Centroid() As Double()
            Dim c(2) As Double
            For Each p In Pts
                c(0) += p(0) : c(1) += p(1) : c(2) += p(2)
            Next
            Dim n As Integer = Math.Max(1, Pts.Count)
            Return New Double() {c(0) / n, c(1) / n, c(2) / n}
        End Function

        ''' <summary>
        ''' Gives the flat polygon area of the outer outline only, because Holes are not subtracted;
        ''' a cap with a hole therefore reports its full outline area, whereas a real face's area
        ''' excludes its inner loops.
        ''' </summary>
        Public Function Area() As Double
            Dim s As Double() = {0, 0, 0}
            For i As Integer = 0 To Pts.Count - 1
                Dim cr As Double() = MathUtil.Cross(Pts(i), Pts((i + 1) Mod Pts.Count))
                s(0) += cr(0) : s(1) += cr(1) : s(2) += cr(2)
            Next
            Return Math.Sqrt(MathUtil.Dot(s, s)) / 2
        End Function
    End Class

    Friend Class EdgeRec
        Public Id As Integer
        Public A As Double()
        Public B As Double()
        Public FaceIds As New List(Of Integer)
    End Class

    ''' <summary>A straight edge or wire line as an IZEdgeCurve; parameter = distance from the start (metres).</summary>
    Public Class ICEdgeCurve
        Implements IZEdgeCurve
        Friend A As Double()
        Friend B As Double()

        Friend ReadOnly Property Len As Double
            Get
                Return Math.Sqrt((B(0) - A(0)) ^ 2 + (B(1) - A(1)) ^ 2 + (B(2) - A(2)) ^ 2)
            End Get
        End Property

        Public Sub GetParameterRange(ByRef t0 As Double, ByRef t1 As Double) Implements IZEdgeCurve.GetParameterRange
            t0 = 0 : t1 = Len
        End Sub

        Public Sub GetLength(ByVal t0 As Double, ByVal t1 As Double, ByRef dLength As Double) Implements IZEdgeCurve.GetLength
            dLength = Math.Abs(t1 - t0)
        End Sub

        Public Sub Evaluate(ByVal t As Double, ByRef pt As IZMathPoint, ByRef tangent As IZMathVector, ByRef v2 As IZMathVector) Implements IZEdgeCurve.Evaluate
            Dim d As Double() = MathUtil.Normalize(New Double() {B(0) - A(0), B(1) - A(1), B(2) - A(2)})
            pt = New ZMathPoint(A(0) + d(0) * t, A(1) + d(1) * t, A(2) + d(2) * t)
            tangent = New ZMathVector(d(0), d(1), d(2))
            v2 = New ZMathVector(0, 0, 0)
        End Sub
    End Class

    Public Class ICFace
        Implements IZFace
        Friend F As Facet

        Public Sub GetArea(ByVal dTol As Double, ByRef dArea As Double, ByRef dError As Double) Implements IZFace.GetArea
            dArea = F.Area()
            dError = 0
        End Sub
    End Class

    ''' <summary>The ray-test hit: element, hit point and normal in the element's coordinates (metres).</summary>
    Public Class ICRayHit
        Implements IZRayTestResult, IZRayTestEntityResult
        Friend Elem As ICNode
        Friend Pt As Double()
        Friend N As Double()
        Friend Dist As Double
        Friend FaceId As Integer

        Public ReadOnly Property HitElement As IZElement Implements IZRayTestResult.HitElement
            Get
                Return Elem
            End Get
        End Property

        Public ReadOnly Property HitPoint As ZMathPoint Implements IZRayTestResult.HitPoint
            Get
                Return New ZMathPoint(Pt(0), Pt(1), Pt(2))
            End Get
        End Property

        Public ReadOnly Property NormalDirection As ZMathVector Implements IZRayTestResult.NormalDirection
            Get
                Return New ZMathVector(N(0), N(1), N(2))
            End Get
        End Property

        Public ReadOnly Property Type As Integer Implements IZRayTestResult.Type
            Get
                Return 1
            End Get
        End Property
    End Class

    ''' <summary>A part's body (faces and edges of its prisms), part coordinates, metres.</summary>
    Public Class ICBody
        Implements IZBody, IZBodyFace, IZBodyEdge, IZPolyMesh

        Friend Faces As New List(Of Facet)
        Friend Edges As New List(Of EdgeRec)
        Friend Owner As ICNode

        Friend Sub New(ByVal node As ICNode)
            Owner = node
            Geometry.BuildBody(node, Me)
        End Sub

        Friend Function FaceById(ByVal id As Integer) As Facet
            Dim f As Facet = Faces.FirstOrDefault(Function(x) x.Id = id)
            If f Is Nothing Then Throw New ArgumentException("No face " & id)
            Return f
        End Function

        Friend Function EdgeById(ByVal id As Integer) As EdgeRec
            Dim e As EdgeRec = Edges.FirstOrDefault(Function(x) x.Id = id)
            If e Is Nothing Then Throw New ArgumentException("No edge " & id)
            Return e
        End Function

        Friend Function Bounds() As Double()
            Dim pts As New List(Of Double())
            For Each f In Faces : pts.AddRange(f.Pts) : Next
            For Each e In Edges : pts.Add(e.A) : pts.Add(e.B) : Next
            If pts.Count = 0 Then Return Nothing
            Return New Double() {pts.Min(Function(p) p(0)), pts.Min(Function(p) p(1)), pts.Min(Function(p) p(2)),
                                 pts.Max(Function(p) p(0)), pts.Max(Function(p) p(1)), pts.Max(Function(p) p(2))}
        End Function

        ''' <summary>xmin, ymin, zmin, xmax, ymax, zmax (all 0 for an empty body).</summary>
        Public Function GetBoundingBox() As Object Implements IZBody.GetBoundingBox
            Dim b As Double() = Bounds()
            If b Is Nothing Then b = New Double(5) {}
            Return b
        End Function

        Public Function GetFaceIds() As Object Implements IZBody.GetFaceIds
            Return Faces.Select(Function(f) CObj(f.Id)).ToArray()
        End Function

        Public Function GetEdges() As IZArray Implements IZBody.GetEdges
            Dim a As New ZArray()
            For Each e In Edges : a.AddElement(New ICEdgeCurve With {.A = e.A, .B = e.B}) : Next
            Return a
        End Function

        Public Sub FindClosestToPoint(ByVal pt As IZMathPoint, ByRef dDist As Double, ByRef ptClosest As IZMathPoint, ByRef eType As eZEntityType, ByRef lFace As Integer, ByRef vNormal As IZMathVector) Implements IZBody.FindClosestToPoint
            Dim p As Double() = MathUtil.XYZ(pt)
            dDist = Double.MaxValue
            For Each f In Faces
                Dim q As Double() = Geometry.ClosestOnFacet(f, p)
                Dim d As Double = Math.Sqrt((q(0) - p(0)) ^ 2 + (q(1) - p(1)) ^ 2 + (q(2) - p(2)) ^ 2)
                If d < dDist Then
                    dDist = d
                    ptClosest = New ZMathPoint(q(0), q(1), q(2))
                    vNormal = New ZMathVector(f.Normal(0), f.Normal(1), f.Normal(2))
                    lFace = f.Id
                    eType = eZEntityType.Z_ENTITY_FACE
                End If
            Next
            If dDist = Double.MaxValue Then dDist = 0
        End Sub

        Default Public ReadOnly Property Item(ByVal faceId As Integer) As eZSurfaceType Implements IZBodyFace.Item
            Get
                Return FaceById(faceId).Surf
            End Get
        End Property

        Public ReadOnly Property Surface(ByVal faceId As Integer) As eZSurfaceType Implements IZBodyFace.Surface
            Get
                Return FaceById(faceId).Surf
            End Get
        End Property

        Public Sub GetFaceMidInfo(ByVal faceId As Integer, ByRef pt As IZMathPoint, ByRef normal As IZMathVector) Implements IZBodyFace.GetFaceMidInfo
            Dim f As Facet = FaceById(faceId)
            Dim c As Double() = f.Centroid()
            pt = New ZMathPoint(c(0), c(1), c(2))
            normal = New ZMathVector(f.Normal(0), f.Normal(1), f.Normal(2))
        End Sub

        Public Function GetFace(ByVal faceId As Integer) As IZFace Implements IZBodyFace.GetFace
            Return New ICFace With {.F = FaceById(faceId)}
        End Function

        Public Function GetOuterEdgeIds(ByVal faceId As Integer) As Object Implements IZBodyFace.GetOuterEdgeIds
            Return FaceById(faceId).EdgeIds.Select(Function(i) CObj(i)).ToArray()
        End Function

        Public Sub GetEdgeFaceIds(ByVal edgeId As Integer, ByRef faceIds As Object) Implements IZBodyEdge.GetEdgeFaceIds
            faceIds = EdgeById(edgeId).FaceIds.Select(Function(i) CObj(i)).ToArray()
        End Sub

        Public Sub GetEdgeStartInfo(ByVal edgeId As Integer, ByRef pt As IZMathPoint, ByRef tangent As IZMathVector) Implements IZBodyEdge.GetEdgeStartInfo
            Dim e As EdgeRec = EdgeById(edgeId)
            Dim d As Double() = MathUtil.Normalize(New Double() {e.B(0) - e.A(0), e.B(1) - e.A(1), e.B(2) - e.A(2)})
            pt = New ZMathPoint(e.A(0), e.A(1), e.A(2))
            tangent = New ZMathVector(d(0), d(1), d(2))
        End Sub

        Public Sub GetEdgeEndInfo(ByVal edgeId As Integer, ByRef pt As IZMathPoint, ByRef tangent As IZMathVector) Implements IZBodyEdge.GetEdgeEndInfo
            Dim e As EdgeRec = EdgeById(edgeId)
            Dim d As Double() = MathUtil.Normalize(New Double() {e.B(0) - e.A(0), e.B(1) - e.A(1), e.B(2) - e.A(2)})
            pt = New ZMathPoint(e.B(0), e.B(1), e.B(2))
            tangent = New ZMathVector(d(0), d(1), d(2))
        End Sub

        Public Sub GetBoundingBox(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double) Implements IZPolyMesh.GetBoundingBox
            Dim b As Double() = CType(GetBoundingBox(), Double())
            x1 = b(0) : y1 = b(1) : z1 = b(2) : x2 = b(3) : y2 = b(4) : z2 = b(5)
        End Sub
    End Class

    Public Module Geometry

        Friend Function IsSubtract(ByVal f As ICNode) As Boolean
            If Not f.HasComp(EyeShapeComponentTypes.triSweep) Then Return False
            Return CInt(f.Comp(EyeShapeComponentTypes.triSweep).GetDouble(EyeSolidComponentVariables.triOperationType)) = EyeShapeOperationTypes.triSubtract
        End Function

        ''' <summary>Closed loops of an extrude's sketch, in the extrude's coordinates (page units, z = 0).</summary>
        Friend Function FeatureLoops(ByVal f As ICNode) As List(Of List(Of Double()))
            Dim res As New List(Of List(Of Double()))
            If Not f.HasComp(EyeShapeComponentTypes.triProfile) Then Return res
            Dim sk As ICSketch = f.Comp(EyeShapeComponentTypes.triProfile).Profile
            Dim s As Double = f.Doc.UnitScale
            ' Sketch placement in page units: scale the metre matrix's translation back.
            Dim m As Double() = MathUtil.Multiply(MathUtil.Invert(PlacementPage(sk, EyeShapeComponentTypes.triAnchor)), PlacementPage(sk, EyeShapeComponentTypes.triPosition))
            For Each path In sk.CompList(EyeShapeComponentTypes.triPath)
                Dim loop1 As New List(Of Double())
                For Each p In path.PathPoints
                    If loop1.Count > 0 Then
                        Dim q As Double() = loop1(loop1.Count - 1)
                        If Math.Abs(q(0) - p(0)) < 0.000000001 AndAlso Math.Abs(q(1) - p(1)) < 0.000000001 Then Continue For
                    End If
                    loop1.Add(p)
                Next
                If loop1.Count > 1 AndAlso Math.Abs(loop1(0)(0) - loop1(loop1.Count - 1)(0)) < 0.000000001 AndAlso Math.Abs(loop1(0)(1) - loop1(loop1.Count - 1)(1)) < 0.000000001 Then loop1.RemoveAt(loop1.Count - 1)
                If loop1.Count >= 2 Then res.Add(loop1.Select(Function(p) MathUtil.TransformPoint(m, p(0), p(1), 0)).ToList())
                For Each e In path.PathEllipses
                    Dim el As New List(Of Double())
                    For k As Integer = 0 To 23
                        Dim a As Double = 2 * Math.PI * k / 24
                        el.Add(MathUtil.TransformPoint(m, e(0) + e(2) * Math.Cos(a), e(1) + e(3) * Math.Sin(a), 0))
                    Next
                    res.Add(el)
                Next
            Next
            Return res
        End Function

        Private Function PlacementPage(ByVal o As ICComponentOwner, ByVal kind As EyeShapeComponentTypes) As Double()
            Dim c As ICComponent = o.Comp(kind)
            Return MathUtil.PlacementMatrix(c.GetDouble(0), c.GetDouble(1), c.GetDouble(2), c.GetDouble(3), c.GetDouble(4), c.GetDouble(5), c.GetDouble(6), 1)
        End Function

        ''' <summary>xmin, ymin, xmax, ymax of an extrude's loops (page units), or Nothing.</summary>
        Friend Function OutlineBounds(ByVal f As ICNode) As Double()
            Dim pts = FeatureLoops(f).SelectMany(Function(l) l).ToList()
            If pts.Count = 0 Then Return Nothing
            Return New Double() {pts.Min(Function(p) p(0)), pts.Min(Function(p) p(1)), pts.Max(Function(p) p(0)), pts.Max(Function(p) p(1))}
        End Function

        ''' <summary>The outline of an IZ profile's curves (metres): a circle's polygon, or the lines' start points.</summary>
        Friend Function CurveOutline(ByVal n As ICNode) As List(Of Double())
            Dim res As New List(Of Double())
            Dim circ As ICCurve = n.Curves.FirstOrDefault(Function(c) c.IsCircle)
            If circ IsNot Nothing Then
                For k As Integer = 0 To 23
                    Dim a As Double = 2 * Math.PI * k / 24
                    res.Add(New Double() {circ.Data(0) + circ.Data(3) * Math.Cos(a), circ.Data(1) + circ.Data(3) * Math.Sin(a), 0})
                Next
            Else
                For Each c In n.Curves : res.Add(New Double() {c.Data(0), c.Data(1), 0}) : Next
            End If
            Return res
        End Function

        ''' <summary>Fills the body of a node: prisms of its live extrudes and sweeps (recursively), a box for an empty
        ''' part, lines for a wire or profile.</summary>
        Friend Sub BuildBody(ByVal node As ICNode, ByVal body As ICBody)
            If node.Kind = NodeKind.Feature Then
                AddFeature(node, MathUtil.Identity(), body)
            Else
                Dim any As Boolean = False
                For Each c In node.Children
                    any = AddNode(c, c.ToParentMatrix(), body) Or any
                Next
                If Not any AndAlso node.Curves.Count = 0 AndAlso node.Kind = NodeKind.Part Then
                    Dim sb As ICComponent = node.Comp(EyeShapeComponentTypes.triSizeBox)
                    Dim s As Double = node.Doc.UnitScale
                    Dim l As Double = sb.GetDouble(EyeSizeboxComponentVariables.triLength) * s
                    Dim w As Double = sb.GetDouble(EyeSizeboxComponentVariables.triWidth) * s
                    Dim h As Double = sb.GetDouble(EyeSizeboxComponentVariables.triHeight) * s
                    If l > 0 OrElse w > 0 OrElse h > 0 Then
                        AddPrism(New List(Of Double()) From {New Double() {0, 0, 0}, New Double() {l, 0, 0}, New Double() {l, w, 0}, New Double() {0, w, 0}}, h, MathUtil.Identity(), body, False)
                    End If
                End If
            End If
            For Each cv In node.Curves
                If cv.IsCircle Then
                    Dim prev As Double() = Nothing
                    ' In this stub a circle wire becomes 24 straight chords. A real circular edge
                    ' is one curve, so edge counts and lengths differ here. For a radius-1 circle,
                    ' 24 × 2·sin(π/24) ≈ 6.265 instead of 2π ≈ 6.283.
                    For k As Integer = 0 To 24
                        Dim a As Double = 2 * Math.PI * k / 24
                        Dim p As Double() = {cv.Data(0) + cv.Data(3) * Math.Cos(a), cv.Data(1) + cv.Data(3) * Math.Sin(a), cv.Data(2)}
                        If prev IsNot Nothing Then body.Edges.Add(New EdgeRec With {.Id = 10001 + body.Edges.Count, .A = prev, .B = p})
                        prev = p
                    Next
                Else
                    body.Edges.Add(New EdgeRec With {.Id = 10001 + body.Edges.Count, .A = New Double() {cv.Data(0), cv.Data(1), cv.Data(2)}, .B = New Double() {cv.Data(3), cv.Data(4), cv.Data(5)}})
                End If
            Next
        End Sub

        Private Function AddNode(ByVal n As ICNode, ByVal m As Double(), ByVal body As ICBody) As Boolean
            If n.IsSuppressed Then Return False
            If n.Kind = NodeKind.Feature Then Return AddFeature(n, m, body)
            Dim any As Boolean = False
            For Each c In n.Children
                any = AddNode(c, MathUtil.Multiply(c.ToParentMatrix(), m), body) Or any
            Next
            Return any
        End Function

        ''' <summary>Adds a feature's prisms; m maps the feature's coordinates into the body's.</summary>
        Private Function AddFeature(ByVal f As ICNode, ByVal m As Double(), ByVal body As ICBody) As Boolean
            If f.IsSuppressed OrElse IsSubtract(f) OrElse f.ToolNode IsNot Nothing Then Return False
            Dim s As Double = f.Doc.UnitScale
            If f.SweepOutline IsNot Nothing AndAlso f.SweepSegments.Count > 0 Then
                ' Each straight path segment becomes its own prism of the sweep outline, with caps
                ' at both of its ends. A real sweep is one solid, with no inner caps where the
                ' path turns.
                For Each seg In f.SweepSegments
                    Dim a As Double() = {seg(0), seg(1), seg(2)}
                    Dim d As Double() = {seg(3) - seg(0), seg(4) - seg(1), seg(5) - seg(2)}
                    Dim fr As Double() = MathUtil.Multiply(MathUtil.Frame(a, d, Nothing), m)
                    AddPrism(f.SweepOutline, Math.Sqrt(MathUtil.Dot(d, d)), fr, body, False)
                Next
                Return True
            End If
            If f.EyeType <> EyeShapeTypes.triExtrudeShape Then Return False
            Dim sb As ICComponent = f.Comp(EyeShapeComponentTypes.triSizeBox)
            Dim h As Double = sb.GetDouble(EyeSizeboxComponentVariables.triHeight) * s
            Dim loops As List(Of List(Of Double())) = FeatureLoops(f)
            If loops.Count = 0 Then
                Dim l As Double = sb.GetDouble(EyeSizeboxComponentVariables.triLength) * s
                Dim w As Double = sb.GetDouble(EyeSizeboxComponentVariables.triWidth) * s
                If l = 0 AndAlso w = 0 Then Return False
                loops.Add(New List(Of Double()) From {New Double() {0, 0, 0}, New Double() {l, 0, 0}, New Double() {l, w, 0}, New Double() {0, w, 0}})
            Else
                loops = loops.Select(Function(lp) lp.Select(Function(p) New Double() {p(0) * s, p(1) * s, 0}).ToList()).ToList()
            End If
            ' A loop lying inside another one is a hole: inward side faces, cut out of the outer loop's caps.
            Dim holeOf(loops.Count - 1) As Integer
            For i As Integer = 0 To loops.Count - 1
                holeOf(i) = -1
                For j As Integer = 0 To loops.Count - 1
                    If i <> j AndAlso Math.Abs(Area2D(loops(j))) > Math.Abs(Area2D(loops(i))) AndAlso Inside2D(loops(j), loops(i)(0)) Then holeOf(i) = j : Exit For
                Next
            Next
            For i As Integer = 0 To loops.Count - 1
                If holeOf(i) >= 0 Then Continue For
                Dim holes As New List(Of List(Of Double()))
                For k As Integer = 0 To loops.Count - 1
                    If holeOf(k) = i Then holes.Add(loops(k))
                Next
                AddPrism(loops(i), h, m, body, loops(i).Count = 24, holes)
                For Each hl In holes
                    AddPrism(hl, h, m, body, hl.Count = 24, Nothing, True)
                Next
            Next
            Return True
        End Function

        Private Function Area2D(ByVal lp As List(Of Double())) As Double
            Dim a As Double = 0
            For i As Integer = 0 To lp.Count - 1
                Dim p As Double() = lp(i), q As Double() = lp((i + 1) Mod lp.Count)
                a += p(0) * q(1) - q(0) * p(1)
            Next
            Return a / 2
        End Function

        Private Function Inside2D(ByVal lp As List(Of Double()), ByVal p As Double()) As Boolean
            Return InsideLoop(lp, p, 0, 1)
        End Function

        ''' <summary>Prism of a closed loop (local z = 0) up to local z = h, mapped by m.</summary>
        Private Sub AddPrism(ByVal loop1 As List(Of Double()), ByVal h As Double, ByVal m As Double(), ByVal body As ICBody, ByVal bRound As Boolean,
                             Optional ByVal holes As List(Of List(Of Double())) = Nothing, Optional ByVal bHole As Boolean = False)
            Dim n As Integer = loop1.Count
            If n < 2 Then Return
            Dim sgn As Double = If(Area2D(loop1) >= 0, 1, -1)
            If bHole Then sgn = -sgn
            Dim bot As New List(Of Double()), top As New List(Of Double())
            For Each p In loop1
                bot.Add(MathUtil.TransformPoint(m, p(0), p(1), 0))
                top.Add(MathUtil.TransformPoint(m, p(0), p(1), h))
            Next
            Dim zUp As Double() = MathUtil.Normalize(MathUtil.TransformVector(m, 0, 0, 1))
            Dim fBot As Facet = Nothing, fTop As Facet = Nothing
            If Not bHole Then
                fBot = New Facet With {.Id = body.Faces.Count + 1, .Normal = New Double() {-zUp(0), -zUp(1), -zUp(2)}}
                fBot.Pts.AddRange(bot)
                body.Faces.Add(fBot)
            End If
            If Math.Abs(h) < 0.000000001 Then Return
            If Not bHole Then
                fTop = New Facet With {.Id = body.Faces.Count + 1, .Normal = zUp}
                fTop.Pts.AddRange(top)
                body.Faces.Add(fTop)
                If holes IsNot Nothing Then
                    For Each hl In holes
                        fBot.Holes.Add(hl.Select(Function(p) MathUtil.TransformPoint(m, p(0), p(1), 0)).ToList())
                        fTop.Holes.Add(hl.Select(Function(p) MathUtil.TransformPoint(m, p(0), p(1), h)).ToList())
                    Next
                End If
            End If
            Dim sides As New List(Of Facet)
            For i As Integer = 0 To n - 1
                Dim j As Integer = (i + 1) Mod n
                Dim p As Double() = loop1(i), q As Double() = loop1(j)
                Dim nl As Double() = MathUtil.Normalize(MathUtil.TransformVector(m, sgn * (q(1) - p(1)), -sgn * (q(0) - p(0)), 0))
                If h < 0 Then nl = New Double() {-nl(0), -nl(1), -nl(2)}
                ' Every side quad of a loop with exactly 24 points, the count FeatureLoops uses
                ' for an ellipse, is tagged as a cylinder surface even though it is flat. A real
                ' extruded round outline gives curved faces, not 24 planar ones.
                Dim f As New Facet With {.Id = body.Faces.Count + 1, .Normal = nl, .Surf = If(bRound, eZSurfaceType.Z_SURFACE_CYLINDER, eZSurfaceType.Z_SURFACE_PLANE)}
                f.Pts.Add(bot(i)) : f.Pts.Add(bot(j)) : f.Pts.Add(top(j)) : f.Pts.Add(top(i))
                body.Faces.Add(f)
                sides.Add(f)
            Next
            For i As Integer = 0 To n - 1
                Dim j As Integer = (i + 1) Mod n
                AddEdge(body, bot(i), bot(j), fBot, sides(i))
                AddEdge(body, top(i), top(j), fTop, sides(i))
                AddEdge(body, bot(i), top(i), sides((i + n - 1) Mod n), sides(i))
            Next
        End Sub

        Private Sub AddEdge(ByVal body As ICBody, ByVal a As Double(), ByVal b As Double(), ByVal f1 As Facet, ByVal f2 As Facet)
            Dim e As New EdgeRec With {.Id = 10001 + body.Edges.Count, .A = a, .B = b}
            For Each f In New Facet() {f1, f2}
                If f IsNot Nothing Then e.FaceIds.Add(f.Id) : f.EdgeIds.Add(e.Id)
            Next
            body.Edges.Add(e)
        End Sub

        ''' <summary>Global axis-aligned bounds (metres) of a node's body, or Nothing.</summary>
        Friend Function GlobalBounds(ByVal n As ICNode) As Double()
            Dim body As New ICBody(n)
            Dim g As Double() = n.ToGlobalMatrix()
            Dim pts As New List(Of Double())
            For Each f In body.Faces
                For Each p In f.Pts : pts.Add(MathUtil.TransformPoint(g, p(0), p(1), p(2))) : Next
            Next
            If pts.Count = 0 Then Return Nothing
            Return New Double() {pts.Min(Function(p) p(0)), pts.Min(Function(p) p(1)), pts.Min(Function(p) p(2)),
                                 pts.Max(Function(p) p(0)), pts.Max(Function(p) p(1)), pts.Max(Function(p) p(2))}
        End Function

        ''' <summary>Distance of a point to a planar facet, and the nearest point on it.</summary>
        Friend Function ClosestOnFacet(ByVal f As Facet, ByVal p As Double()) As Double()
            Dim q0 As Double() = f.Pts(0)
            Dim d As Double = (p(0) - q0(0)) * f.Normal(0) + (p(1) - q0(1)) * f.Normal(1) + (p(2) - q0(2)) * f.Normal(2)
            Dim proj As Double() = {p(0) - d * f.Normal(0), p(1) - d * f.Normal(1), p(2) - d * f.Normal(2)}
            If InsideFacet(f, proj, 0.0000001) Then Return proj
            Dim best As Double() = q0
            Dim bd As Double = Double.MaxValue
            For i As Integer = 0 To f.Pts.Count - 1
                Dim a As Double() = f.Pts(i), b As Double() = f.Pts((i + 1) Mod f.Pts.Count)
                Dim ab As Double() = {b(0) - a(0), b(1) - a(1), b(2) - a(2)}
                Dim l2 As Double = MathUtil.Dot(ab, ab)
                Dim t As Double = If(l2 > 0, MathUtil.Dot(New Double() {p(0) - a(0), p(1) - a(1), p(2) - a(2)}, ab) / l2, 0)
                t = Math.Max(0, Math.Min(1, t))
                Dim c As Double() = {a(0) + ab(0) * t, a(1) + ab(1) * t, a(2) + ab(2) * t}
                Dim dd As Double = (c(0) - p(0)) ^ 2 + (c(1) - p(1)) ^ 2 + (c(2) - p(2)) ^ 2
                If dd < bd Then bd = dd : best = c
            Next
            Return best
        End Function

        ''' <summary>Point-in-polygon on the facet's plane, with a tolerance band around its border.</summary>
        Friend Function InsideFacet(ByVal f As Facet, ByVal p As Double(), ByVal dTol As Double) As Boolean
            Dim ax As Integer = 0
            Dim nn As Double() = f.Normal
            If Math.Abs(nn(1)) >= Math.Abs(nn(0)) AndAlso Math.Abs(nn(1)) >= Math.Abs(nn(2)) Then ax = 1
            If Math.Abs(nn(2)) >= Math.Abs(nn(0)) AndAlso Math.Abs(nn(2)) >= Math.Abs(nn(1)) Then ax = 2
            Dim u As Integer = If(ax = 0, 1, 0), v As Integer = If(ax = 2, 1, 2)
            Dim inside As Boolean = False
            Dim cnt As Integer = f.Pts.Count
            For i As Integer = 0 To cnt - 1
                Dim a As Double() = f.Pts(i), b As Double() = f.Pts((i + cnt - 1) Mod cnt)
                If ((a(v) > p(v)) <> (b(v) > p(v))) AndAlso (p(u) < (b(u) - a(u)) * (p(v) - a(v)) / (b(v) - a(v)) + a(u)) Then inside = Not inside
            Next
            If inside Then
                For Each hl In f.Holes
                    If InsideLoop(hl, p, u, v) Then inside = False : Exit For
                Next
            End If
            If inside Then Return True
            ' Near the border: within dTol of an edge.
            For i As Integer = 0 To cnt - 1
                Dim a As Double() = f.Pts(i), b As Double() = f.Pts((i + 1) Mod cnt)
                Dim ab As Double() = {b(0) - a(0), b(1) - a(1), b(2) - a(2)}
                Dim l2 As Double = MathUtil.Dot(ab, ab)
                Dim t As Double = If(l2 > 0, MathUtil.Dot(New Double() {p(0) - a(0), p(1) - a(1), p(2) - a(2)}, ab) / l2, 0)
                t = Math.Max(0, Math.Min(1, t))
                Dim dd As Double = (a(0) + ab(0) * t - p(0)) ^ 2 + (a(1) + ab(1) * t - p(1)) ^ 2 + (a(2) + ab(2) * t - p(2)) ^ 2
                If dd <= dTol * dTol Then Return True
            Next
            Return False
        End Function

        Private Function InsideLoop(ByVal pts As List(Of Double()), ByVal p As Double(), ByVal u As Integer, ByVal v As Integer) As Boolean
            Dim inside As Boolean = False
            Dim cnt As Integer = pts.Count
            For i As Integer = 0 To cnt - 1
                Dim a As Double() = pts(i), b As Double() = pts((i + cnt - 1) Mod cnt)
                If ((a(v) > p(v)) <> (b(v) > p(v))) AndAlso (p(u) < (b(u) - a(u)) * (p(v) - a(v)) / (b(v) - a(v)) + a(u)) Then inside = Not inside
            Next
            Return inside
        End Function

        Friend Iterator Function AllParts(ByVal doc As ICDocument) As IEnumerable(Of ICNode)
            For Each n In doc.Root.Descendants()
                If n.Kind = NodeKind.Part AndAlso Not n.IsSuppressed Then Yield n
            Next
        End Function

        ''' <summary>Hits of the line (both directions from the ray point) with every part's faces; points and normals in
        ''' the hit part's coordinates, sorted by distance from the ray point.</summary>
        Friend Function RayTest(ByVal doc As ICDocument, ByVal ctx As ZRayTestContext) As ZArray
            Dim res As New ZArray()
            If ctx Is Nothing OrElse ctx.RayPoint Is Nothing OrElse ctx.RayDirection Is Nothing Then Return res
            Dim p As Double() = MathUtil.XYZ(ctx.RayPoint)
            Dim d As Double() = MathUtil.Normalize(MathUtil.XYZ(ctx.RayDirection))
            If MathUtil.Dot(d, d) = 0 Then Return res
            Dim tol As Double = Math.Max(ctx.RayRadius, 0.0000001)
            Dim hits As New List(Of ICRayHit)
            For Each part In AllParts(doc).ToList()
                Dim g As Double() = part.ToGlobalMatrix()
                Dim gi As Double() = MathUtil.Invert(g)
                Dim pl As Double() = MathUtil.TransformPoint(gi, p(0), p(1), p(2))
                Dim dl As Double() = MathUtil.TransformVector(gi, d(0), d(1), d(2))
                Dim body As New ICBody(part)
                For Each f In body.Faces
                    Dim den As Double = MathUtil.Dot(dl, f.Normal)
                    If Math.Abs(den) < 0.000000001 Then Continue For
                    Dim q0 As Double() = f.Pts(0)
                    Dim t As Double = ((q0(0) - pl(0)) * f.Normal(0) + (q0(1) - pl(1)) * f.Normal(1) + (q0(2) - pl(2)) * f.Normal(2)) / den
                    Dim hp As Double() = {pl(0) + dl(0) * t, pl(1) + dl(1) * t, pl(2) + dl(2) * t}
                    If InsideFacet(f, hp, tol) Then
                        ' A hit on a shared border of two faces counts once.
                        If hits.Any(Function(o) o.Elem Is part AndAlso Math.Abs(o.Pt(0) - hp(0)) + Math.Abs(o.Pt(1) - hp(1)) + Math.Abs(o.Pt(2) - hp(2)) < 0.000000001) Then Continue For
                        Dim hg As Double() = MathUtil.TransformPoint(g, hp(0), hp(1), hp(2))
                        Dim dist As Double = Math.Sqrt((hg(0) - p(0)) ^ 2 + (hg(1) - p(1)) ^ 2 + (hg(2) - p(2)) ^ 2)
                        hits.Add(New ICRayHit With {.Elem = part, .Pt = hp, .N = f.Normal, .Dist = dist, .FaceId = f.Id})
                    End If
                Next
            Next
            Dim ordered As List(Of ICRayHit) = hits.OrderBy(Function(h) h.Dist).ToList()
            Dim max As Integer = If(ctx.MaxHitNumber > 0, ctx.MaxHitNumber, Integer.MaxValue)
            For Each h In ordered.Take(max)
                res.AddElement(h)
            Next
            Return res
        End Function

    End Module

End Namespace
