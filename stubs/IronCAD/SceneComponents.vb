' Stand-in for IronCAD's COM model components (reached late-bound through IronCADCOMInterop objects): component
' collections, components, variables, history, profile sketch and paths, parameters. Collections are 1-based.
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Namespace ICStandIn

    ''' <summary>A variable of a component: Value (page units or degrees for lengths and angles), Expression, Lock.</summary>
    Public Class ICVariable
        Private m_objValue As Object
        Private m_strExpression As String = ""
        Friend Owner As ICComponent
        Friend Key As String
        Private m_bEvaluating As Boolean

        Friend Sub New(ByVal owner As ICComponent, ByVal key As String, ByVal objDefault As Object)
            Me.Owner = owner
            Me.Key = key
            m_objValue = objDefault
        End Sub

        ''' <summary>The stored value; when an expression is set and can be evaluated, its result.</summary>
        Public Property Value As Object
            Get
                If m_strExpression <> "" AndAlso Not m_bEvaluating AndAlso Owner IsNot Nothing AndAlso Owner.OwnerNode IsNot Nothing Then
                    m_bEvaluating = True
                    Try
                        Dim d As Double
                        If Expressions.TryEvaluate(Owner.OwnerNode, m_strExpression, d) Then Return d
                    Finally
                        m_bEvaluating = False
                    End Try
                End If
                Return m_objValue
            End Get
            Set(ByVal value As Object)
                m_objValue = Normalize(value)
            End Set
        End Property

        Friend ReadOnly Property StoredValue As Object
            Get
                Return m_objValue
            End Get
        End Property

        Public Property Expression As String
            Get
                Return m_strExpression
            End Get
            Set(ByVal value As String)
                m_strExpression = If(value, "")
            End Set
        End Property

        Public Property Lock As Boolean

        Friend Shared Function Normalize(ByVal value As Object) As Object
            If value Is Nothing Then Return Nothing
            If TypeOf value Is String OrElse TypeOf value Is Boolean Then Return value
            If TypeOf value Is [Enum] OrElse TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse
               TypeOf value Is Single OrElse TypeOf value Is Decimal OrElse TypeOf value Is Byte Then
                Return Convert.ToDouble(value)
            End If
            Return value
        End Function

        Friend Function Clone(ByVal newOwner As ICComponent) As ICVariable
            Dim v As New ICVariable(newOwner, Key, m_objValue)
            v.m_strExpression = m_strExpression
            v.Lock = Lock
            Return v
        End Function

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' A component of a shape or sketch (position, anchor, size box, sweep, variables, behaviour, add-on, finish, profile,
    ''' history, parameters, path). One class serves every kind; Kind says which members apply.
    ''' </summary>
    Public Class ICComponent
        Friend Kind As EyeShapeComponentTypes
        Friend Owner As ICComponentOwner
        Friend Vars As New Dictionary(Of String, ICVariable)(StringComparer.Ordinal)
        Friend Sketch As ICSketch
        ' Path data (triPath): vertices (page units, sketch coordinates), fillets, ellipses.
        Friend PathPoints As New List(Of Double())
        Friend PathFillets As New List(Of Double())
        Friend PathEllipses As New List(Of Double())

        Friend Sub New(ByVal owner As ICComponentOwner, ByVal kind As EyeShapeComponentTypes)
            Me.Owner = owner
            Me.Kind = kind
            If kind = EyeShapeComponentTypes.triProfile Then Sketch = New ICSketch(Me)
        End Sub

        ''' <summary>The scene node this component belongs to (for a sketch's component, the extrude owning the sketch).</summary>
        Friend ReadOnly Property OwnerNode As ICNode
            Get
                If TypeOf Owner Is ICNode Then Return CType(Owner, ICNode)
                If TypeOf Owner Is ICSketch Then Return CType(Owner, ICSketch).OwnerNode
                Return Nothing
            End Get
        End Property

        Friend Function GetVar(ByVal x As Integer, ByVal slot As Integer) As ICVariable
            Dim key As String = If(slot < 0, x.ToString(), x.ToString() & ":" & slot.ToString())
            Dim v As ICVariable = Nothing
            If Not Vars.TryGetValue(key, v) Then
                Dim def As Object = 0.0
                If Kind = EyeShapeComponentTypes.triVariable AndAlso x = EyeVariableComponentVariables.triName Then def = ""
                If Kind = EyeShapeComponentTypes.triAddOn Then def = ""
                If Kind = EyeShapeComponentTypes.triPosition OrElse Kind = EyeShapeComponentTypes.triAnchor Then
                    ' A fresh rotation axis is +Z, so a zero angle still names a valid axis.
                    If x = EyePositionAndAnchorComponentVariables.triRotZ Then def = 1.0
                End If
                v = New ICVariable(Me, key, def)
                Vars(key) = v
            End If
            Return v
        End Function

        Friend Function GetDouble(ByVal x As Integer, Optional ByVal slot As Integer = -1) As Double
            Dim o As Object = GetVar(x, slot).Value
            If o Is Nothing Then Return 0
            If TypeOf o Is String Then
                Dim d As Double
                If Double.TryParse(CStr(o), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
                Return 0
            End If
            Try
                Return Convert.ToDouble(o)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Friend Sub SetValue(ByVal x As Integer, ByVal value As Object, Optional ByVal slot As Integer = -1)
            GetVar(x, slot).Value = value
        End Sub

        ''' <summary>Read: the variable object (Value, Expression, Lock). Write: sets the variable's value.</summary>
        Public Property Variable(ByVal x As Integer, Optional ByVal slot As Integer = -1) As Object
            Get
                Return GetVar(x, slot)
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is ICVariable Then
                    GetVar(x, slot).Value = CType(value, ICVariable).Value
                Else
                    GetVar(x, slot).Value = value
                End If
            End Set
        End Property

#Region "triProfile"
        ''' <summary>triProfile: the sketch holding the extrude's paths.</summary>
        Public ReadOnly Property Profile As ICSketch
            Get
                If Sketch Is Nothing Then Sketch = New ICSketch(Me)
                Return Sketch
            End Get
        End Property
#End Region

#Region "triShapeFinish"
        Public ReadOnly Property SurfaceFinish As ZSurfaceFinish
            Get
                Dim n As ICNode = OwnerNode
                If n Is Nothing Then Return New ZSurfaceFinish()
                Return n.Finish
            End Get
        End Property
#End Region

#Region "triHistory"
        ''' <summary>History shapes: a part's features, or a group's child shapes. Shapes(type).Add creates one.</summary>
        Public ReadOnly Property Shapes(Optional ByVal shapeType As Integer = -1) As ICShapeList
            Get
                Dim n As ICNode = OwnerNode
                Return New ICShapeList(n, n.Children, shapeType)
            End Get
        End Property

        ''' <summary>Inserts a copy of a shape (usually another part's extrude) into this history; returns the copy.</summary>
        Public Function InsertShape(ByVal shape As Object) As Object
            Dim n As ICNode = OwnerNode
            Dim src As ICNode = CType(shape, ICNode)
            Dim c As ICNode = src.DeepCopy(n.Doc)
            n.AddChildNode(c)
            Return c
        End Function
#End Region

#Region "triParameters"
        Private ReadOnly Property Params As List(Of ICParam)
            Get
                Return OwnerNode.Params
            End Get
        End Property

        Public ReadOnly Property NumberOfParameters As Integer
            Get
                Return Params.Count
            End Get
        End Property

        ''' <summary>1-based position to parameter id.</summary>
        Public Function GetParameterAt(ByVal i As Integer) As Integer
            Return Params(i - 1).Id
        End Function

        Friend Function FindParam(ByVal id As Integer) As ICParam
            For Each p As ICParam In Params
                If p.Id = id Then Return p
            Next
            Throw New ArgumentException("No parameter with id " & id)
        End Function

        Public ReadOnly Property ParameterName(ByVal id As Integer) As String
            Get
                Return FindParam(id).Name
            End Get
        End Property

        Public Property ParameterExpression(ByVal id As Integer) As String
            Get
                Return FindParam(id).Expression
            End Get
            Set(ByVal value As String)
                FindParam(id).Expression = value
            End Set
        End Property

        ''' <summary>Page units for length parameters.</summary>
        Public Property ParameterValue(ByVal id As Integer) As Object
            Get
                Return FindParam(id).PageValue
            End Get
            Set(ByVal value As Object)
                FindParam(id).PageValue = CDbl(value)
            End Set
        End Property

        Public Sub DeleteParameter(ByVal id As Integer)
            Params.Remove(FindParam(id))
        End Sub

        Public Function CreateNewParameter(ByVal paramType As Integer, ByVal strName As String, ByVal value As Object) As Integer
            Dim p As New ICParam(OwnerNode, strName, If(paramType = EyeParameterTypes.triParameterTypeScalar, eZParamType.Z_PARAMETER_TYPE_SCALAR, eZParamType.Z_PARAMETER_TYPE_LENGTH))
            Dim d As Double = 0
            If TypeOf value Is String Then
                Double.TryParse(CStr(value), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
            ElseIf value IsNot Nothing Then
                d = CDbl(value)
            End If
            p.PageValue = d
            Params.Add(p)
            Return p.Id
        End Function
#End Region

#Region "triPath"
        Public Sub SetStartPoint(ByVal x As Double, ByVal y As Double)
            PathPoints.Clear()
            PathFillets.Clear()
            PathPoints.Add(New Double() {x, y})
        End Sub

        Public Sub AddLineTo(ByVal x As Double, ByVal y As Double)
            PathPoints.Add(New Double() {x, y})
        End Sub

        ''' <summary>Fillet at the 1-based vertex n of the current vertex list; each fillet adds one vertex.</summary>
        Public Sub AddFilletAt(ByVal n As Integer, ByVal r As Double)
            PathFillets.Add(New Double() {n, r})
            If n >= 1 AndAlso n <= PathPoints.Count Then
                ' The fillet splits the corner in two vertices; geometry keeps the sharp corner (two equal points).
                Dim p As Double() = PathPoints(n - 1)
                PathPoints.Insert(n, New Double() {p(0), p(1)})
            End If
        End Sub

        Public Sub AddEllipse(ByVal cx As Double, ByVal cy As Double, ByVal r As Double, Optional ByVal r2 As Double = -1)
            PathEllipses.Add(New Double() {cx, cy, r, If(r2 < 0, r, r2)})
        End Sub
#End Region

        Friend Function Clone(ByVal newOwner As ICComponentOwner) As ICComponent
            Dim c As New ICComponent(newOwner, Kind)
            For Each kv In Vars
                c.Vars(kv.Key) = kv.Value.Clone(c)
            Next
            For Each p In PathPoints : c.PathPoints.Add(CType(p.Clone(), Double())) : Next
            For Each p In PathFillets : c.PathFillets.Add(CType(p.Clone(), Double())) : Next
            For Each p In PathEllipses : c.PathEllipses.Add(CType(p.Clone(), Double())) : Next
            If Sketch IsNot Nothing Then c.Sketch = Sketch.Clone(c)
            Return c
        End Function
    End Class

    ''' <summary>Something holding components: a scene node or an extrude's sketch.</summary>
    Public MustInherit Class ICComponentOwner
        Friend Comps As New Dictionary(Of Integer, List(Of ICComponent))

        ''' <summary>Components present when the owner is made (one of each).</summary>
        Friend MustOverride Function DefaultComponentKinds() As EyeShapeComponentTypes()

        Friend Function CompList(ByVal kind As Integer) As List(Of ICComponent)
            Dim l As List(Of ICComponent) = Nothing
            If Not Comps.TryGetValue(kind, l) Then
                l = New List(Of ICComponent)
                Comps(kind) = l
            End If
            Return l
        End Function

        Friend Sub AddDefaultComponents()
            For Each k As EyeShapeComponentTypes In DefaultComponentKinds()
                CompList(k).Add(New ICComponent(Me, k))
            Next
        End Sub

        ''' <summary>First component of a kind, added when missing (for the stand-in's own reads and writes).</summary>
        Friend Function Comp(ByVal kind As EyeShapeComponentTypes) As ICComponent
            Dim l As List(Of ICComponent) = CompList(kind)
            If l.Count = 0 Then l.Add(New ICComponent(Me, kind))
            Return l(0)
        End Function

        Friend Function HasComp(ByVal kind As EyeShapeComponentTypes) As Boolean
            Return CompList(kind).Count > 0
        End Function

        Public ReadOnly Property Components(ByVal kind As Integer) As ICComponentList
            Get
                Return New ICComponentList(Me, kind)
            End Get
        End Property

        Friend Sub CopyComponentsFrom(ByVal src As ICComponentOwner)
            Comps.Clear()
            For Each kv In src.Comps
                Dim l As New List(Of ICComponent)
                For Each c In kv.Value : l.Add(c.Clone(Me)) : Next
                Comps(kv.Key) = l
            Next
        End Sub
    End Class

    ''' <summary>An extrude's profile sketch: position/anchor components and paths.</summary>
    Public Class ICSketch
        Inherits ICComponentOwner
        Friend ProfileComponent As ICComponent

        Friend Sub New(ByVal profileComp As ICComponent)
            ProfileComponent = profileComp
            AddDefaultComponents()
        End Sub

        Friend ReadOnly Property OwnerNode As ICNode
            Get
                If ProfileComponent Is Nothing Then Return Nothing
                Return ProfileComponent.OwnerNode
            End Get
        End Property

        Friend Overrides Function DefaultComponentKinds() As EyeShapeComponentTypes()
            Return New EyeShapeComponentTypes() {EyeShapeComponentTypes.triPosition, EyeShapeComponentTypes.triAnchor}
        End Function

        Friend Function Clone(ByVal newProfile As ICComponent) As ICSketch
            Dim s As New ICSketch(newProfile)
            s.CopyComponentsFrom(Me)
            Return s
        End Function

        Public Sub Update()
        End Sub
    End Class

    ''' <summary>The 1-based, live collection of a kind of component (Count, Item, Add, Remove).</summary>
    Public Class ICComponentList
        Implements IEnumerable
        Private ReadOnly m_owner As ICComponentOwner
        Private ReadOnly m_kind As Integer

        Friend Sub New(ByVal owner As ICComponentOwner, ByVal kind As Integer)
            m_owner = owner
            m_kind = kind
        End Sub

        Private ReadOnly Property List As List(Of ICComponent)
            Get
                Return m_owner.CompList(m_kind)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As ICComponent
            Get
                Return List(i - 1)
            End Get
        End Property

        Public Function Add() As ICComponent
            Dim c As New ICComponent(m_owner, CType(m_kind, EyeShapeComponentTypes))
            List.Add(c)
            Return c
        End Function

        ''' <summary>Removes a component given as the object or as its 1-based index.</summary>
        Public Sub Remove(ByVal itemOrIndex As Object)
            If TypeOf itemOrIndex Is ICComponent Then
                List.Remove(CType(itemOrIndex, ICComponent))
            ElseIf itemOrIndex IsNot Nothing Then
                Dim i As Integer = CInt(itemOrIndex)
                If i >= 1 AndAlso i <= List.Count Then List.RemoveAt(i - 1)
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>A 1-based collection of shapes (tree children, history shapes, links, selection).</summary>
    Public Class ICShapeList
        Implements IEnumerable
        Private ReadOnly m_owner As ICNode
        Private ReadOnly m_list As List(Of ICNode)
        Private ReadOnly m_iType As Integer

        Friend Sub New(ByVal owner As ICNode, ByVal list As List(Of ICNode), Optional ByVal iType As Integer = -1)
            m_owner = owner
            m_list = list
            m_iType = iType
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As ICNode
            Get
                Return m_list(i - 1)
            End Get
        End Property

        ''' <summary>History only: adds a new shape of the collection's type (extrude in a part, compound in a group).</summary>
        Public Function Add() As ICNode
            If m_owner Is Nothing Then Throw New InvalidOperationException("Shapes can be added only to a history.")
            Dim t As EyeShapeTypes
            If m_iType >= 0 Then
                t = CType(m_iType, EyeShapeTypes)
            ElseIf m_owner.Kind = NodeKind.Part Then
                t = EyeShapeTypes.triExtrudeShape
            Else
                t = EyeShapeTypes.triCompoundShape
            End If
            Return m_owner.NewChild(t, "")
        End Function

        ''' <summary>Removes a shape (object or 1-based index) from the history or tree.</summary>
        Public Sub Remove(ByVal itemOrIndex As Object)
            Dim n As ICNode = Nothing
            If TypeOf itemOrIndex Is ICNode Then
                n = CType(itemOrIndex, ICNode)
            ElseIf itemOrIndex IsNot Nothing Then
                Dim i As Integer = CInt(itemOrIndex)
                If i >= 1 AndAlso i <= m_list.Count Then n = m_list(i - 1)
            End If
            If n IsNot Nothing AndAlso m_list.Contains(n) Then
                If m_owner IsNot Nothing Then n.Delete() Else m_list.Remove(n)
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>A parameter of a shape: Eye view (page units) and IZParameter view (system units, metres).</summary>
    Public Class ICParam
        Implements IZParameter

        Friend Id As Integer
        Friend Owner As ICNode
        Private m_strName As String
        Private m_dValue As Double
        Private m_strExpression As String = ""
        Private m_eType As eZParamType
        Private m_bEvaluating As Boolean
        Private m_bSystemUnits As Boolean
        Friend NotesText As String = ""

        Friend Sub New(ByVal owner As ICNode, ByVal strName As String, ByVal eType As eZParamType)
            Me.Owner = owner
            m_strName = strName
            m_eType = eType
            Id = owner.Doc.NextId()
        End Sub

        Friend ReadOnly Property IsLength As Boolean
            Get
                Return m_eType = eZParamType.Z_PARAMETER_TYPE_LENGTH
            End Get
        End Property

        ''' <summary>Value in page units (lengths) or as is; an evaluable expression wins.</summary>
        Friend Property PageValue As Double
            Get
                If m_strExpression <> "" AndAlso Not m_bEvaluating Then
                    m_bEvaluating = True
                    Try
                        Dim d As Double
                        If Expressions.TryEvaluate(Owner, m_strExpression, d, m_bSystemUnits) Then Return If(m_bSystemUnits AndAlso IsLength, d / Owner.Doc.UnitScale, d)
                    Finally
                        m_bEvaluating = False
                    End Try
                End If
                Return m_dValue
            End Get
            Set(ByVal value As Double)
                m_dValue = value
            End Set
        End Property

        Public Property Value As Object Implements IZParameter.Value
            Get
                Return If(IsLength, PageValue * Owner.Doc.UnitScale, PageValue)
            End Get
            Set(ByVal value As Object)
                Dim d As Double = CDbl(value)
                PageValue = If(IsLength, d / Owner.Doc.UnitScale, d)
                ' A value given through the API replaces the parameter's expression.
                m_strExpression = ""
            End Set
        End Property

        ''' <summary>The expression as the Eye model and .ics files give it: numbers and references in page units.</summary>
        Public Property Expression As String
            Get
                Return m_strExpression
            End Get
            Set(ByVal value As String)
                m_strExpression = If(value, "")
                m_bSystemUnits = False
            End Set
        End Property

        ''' <summary>The expression as the ICApi gives it: numbers and references in system units (metres, radians).</summary>
        Private Property ApiExpression As String Implements IZParameter.Expression
            Get
                Return m_strExpression
            End Get
            Set(ByVal value As String)
                m_strExpression = If(value, "")
                m_bSystemUnits = True
            End Set
        End Property

        Public ReadOnly Property Name As String Implements IZParameter.Name
            Get
                Return m_strName
            End Get
        End Property

        Public ReadOnly Property Notes As String Implements IZParameter.Notes
            Get
                Return NotesText
            End Get
        End Property

        Public ReadOnly Property Type As eZParamType Implements IZParameter.Type
            Get
                Return m_eType
            End Get
        End Property

        Friend Function Clone(ByVal newOwner As ICNode) As ICParam
            Dim p As New ICParam(newOwner, m_strName, m_eType)
            p.m_dValue = m_dValue
            p.m_strExpression = m_strExpression
            p.m_bSystemUnits = m_bSystemUnits
            p.NotesText = NotesText
            Return p
        End Function
    End Class

End Namespace
