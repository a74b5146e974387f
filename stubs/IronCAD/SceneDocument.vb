' Stand-in for IronCAD's application, frame, scene document and selection: the ICApi objects (IZBaseApp, IZSceneDoc, ...)
' and the COM model's Application and Page (late-bound), all views of one ICStandIn scene.
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Namespace ICStandIn

    Public Class ICFrame
        Implements IZFrame
        Private ReadOnly m_app As ICApplication

        Friend Sub New(ByVal app As ICApplication)
            m_app = app
        End Sub

        Public ReadOnly Property HWND As Integer Implements IZFrame.HWND
            Get
                Return m_app.hwnd
            End Get
        End Property

        ''' <summary>Screen rectangle of the host window (a default one when there is none).</summary>
        Public Sub GetWindowRect(ByRef l As Integer, ByRef t As Integer, ByRef r As Integer, ByRef b As Integer) Implements IZFrame.GetWindowRect
            l = 0 : t = 0 : r = 1024 : b = 768
            Try
                Dim c As System.Windows.Forms.Control = System.Windows.Forms.Control.FromHandle(New IntPtr(m_app.hwnd))
                If c IsNot Nothing Then
                    Dim rc As System.Drawing.Rectangle = c.RectangleToScreen(c.ClientRectangle)
                    If TypeOf c Is System.Windows.Forms.Form Then rc = CType(c, System.Windows.Forms.Form).Bounds
                    l = rc.Left : t = rc.Top : r = rc.Right : b = rc.Bottom
                End If
            Catch ex As Exception
            End Try
        End Sub
    End Class

    Public Class ICGeneralOptions
        Implements IZGeneralOptions
        Public Property DialogPrecision As Integer = 2 Implements IZGeneralOptions.DialogPrecision
    End Class

    ''' <summary>
    ''' The application: ICApi IZBaseApp (+ math utility, options, setups) and the COM model's Application
    ''' (ZIronCADApp, ZInovateApp, hwnd, activepage). One document.
    ''' </summary>
    Public Class ICApplication
        Implements IZBaseApp, IZMathUtility, IZBaseAppOptions, IZBaseAppSetups

        Private ReadOnly m_doc As ICDocument
        Private ReadOnly m_frame As ICFrame
        Private ReadOnly m_general As New ICGeneralOptions()

        ''' <summary>The window handle of the host frame (add-in dialogs are owned by it).</summary>
        Public Property hwnd As Integer

        Public Sub New(Optional ByVal iHwnd As Integer = 0)
            hwnd = iHwnd
            m_frame = New ICFrame(Me)
            m_doc = New ICDocument(Me)
        End Sub

        Public ReadOnly Property Document As ICDocument
            Get
                Return m_doc
            End Get
        End Property

        Public ReadOnly Property ZIronCADApp As ICApplication
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ZInovateApp As ICApplication
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property activepage As ICDocument
            Get
                Return m_doc
            End Get
        End Property

        Public ReadOnly Property ActiveDoc As IZSceneDoc Implements IZBaseApp.ActiveDoc
            Get
                Return m_doc
            End Get
        End Property

        Public ReadOnly Property ApiVersion As String Implements IZBaseApp.ApiVersion
            Get
                Return "21"
            End Get
        End Property

        Public ReadOnly Property Frame As IZFrame Implements IZBaseApp.Frame
            Get
                Return m_frame
            End Get
        End Property

        Public Function GetProcessID() As Integer Implements IZBaseApp.GetProcessID
            Return Process.GetCurrentProcess().Id
        End Function

        ''' <summary>A catalogue picture; the stand-in has none.</summary>
        Default Public ReadOnly Property Item(ByVal strPath As String) As stdole.IPictureDisp Implements IZBaseApp.Item
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property General As IZGeneralOptions Implements IZBaseAppOptions.General
            Get
                Return m_general
            End Get
        End Property

        Public Property SilentMode As Boolean Implements IZBaseAppSetups.SilentMode

#Region "IZMathUtility"
        Private Shared Function Numbers(ByVal data As Object, ByVal n As Integer) As Double()
            Dim d(n - 1) As Double
            If data Is Nothing Then Return d
            Dim i As Integer = 0
            For Each v As Object In CType(data, System.Array)
                If i >= n Then Exit For
                d(i) = CDbl(v) : i += 1
            Next
            Return d
        End Function

        Public Function CreateMathMatrix(ByVal data As Object) As ZMathMatrix Implements IZMathUtility.CreateMathMatrix
            Return New ZMathMatrix(Numbers(data, 16))
        End Function

        Public Function CreateMathPoint(ByVal data As Object) As ZMathPoint Implements IZMathUtility.CreateMathPoint
            Dim d As Double() = Numbers(data, 3)
            Return New ZMathPoint(d(0), d(1), d(2))
        End Function

        Public Function CreateMathVector(ByVal data As Object) As ZMathVector Implements IZMathUtility.CreateMathVector
            Dim d As Double() = Numbers(data, 3)
            Return New ZMathVector(d(0), d(1), d(2))
        End Function

        ''' <summary>Rotation by dAngle radians about the axis through pt.</summary>
        Public Function CreateRotationMathMatrixAboutAxis(ByVal dAngle As Double, ByVal pt As IZMathPoint, ByVal axis As IZMathVector) As ZMathMatrix Implements IZMathUtility.CreateRotationMathMatrixAboutAxis
            Dim p As Double() = MathUtil.XYZ(pt), a As Double() = MathUtil.XYZ(axis)
            Return New ZMathMatrix(MathUtil.RotationAbout(p(0), p(1), p(2), a(0), a(1), a(2), dAngle))
        End Function

        ''' <summary>Moves p1 onto p2 and turns v1 onto v2 (the shortest turn).</summary>
        Public Function CreateMathMatrixTransformPointVectorTo(ByVal p1 As IZMathPoint, ByVal v1 As IZMathVector, ByVal p2 As IZMathPoint, ByVal v2 As IZMathVector) As ZMathMatrix Implements IZMathUtility.CreateMathMatrixTransformPointVectorTo
            Dim a As Double() = MathUtil.Normalize(MathUtil.XYZ(v1)), b As Double() = MathUtil.Normalize(MathUtil.XYZ(v2))
            Dim r As Double() = MathUtil.Identity()
            If MathUtil.Dot(a, a) > 0 AndAlso MathUtil.Dot(b, b) > 0 Then
                Dim ax As Double() = MathUtil.Cross(a, b)
                Dim s As Double = Math.Sqrt(MathUtil.Dot(ax, ax)), c As Double = MathUtil.Dot(a, b)
                If s > 0.000000001 Then
                    r = MathUtil.Rotation(ax(0), ax(1), ax(2), Math.Atan2(s, c))
                ElseIf c < 0 Then
                    Dim perp As Double() = MathUtil.Cross(a, If(Math.Abs(a(0)) < 0.9, New Double() {1, 0, 0}, New Double() {0, 1, 0}))
                    r = MathUtil.Rotation(perp(0), perp(1), perp(2), Math.PI)
                End If
            End If
            Dim q1 As Double() = MathUtil.XYZ(p1), q2 As Double() = MathUtil.XYZ(p2)
            Return New ZMathMatrix(MathUtil.Multiply(MathUtil.Multiply(MathUtil.Translation(-q1(0), -q1(1), -q1(2)), r), MathUtil.Translation(q2(0), q2(1), q2(2))))
        End Function

        ''' <summary>Maps the frame (P1, Z1, X1) onto the frame (P2, Z2, X2).</summary>
        Public Function CreateMathMatrixTransformXYZToUVWSystem(ByVal p1 As IZMathPoint, ByVal z1 As IZMathVector, ByVal x1 As IZMathVector, ByVal p2 As IZMathPoint, ByVal z2 As IZMathVector, ByVal x2 As IZMathVector) As ZMathMatrix Implements IZMathUtility.CreateMathMatrixTransformXYZToUVWSystem
            Dim f1 As Double() = MathUtil.Frame(MathUtil.XYZ(p1), MathUtil.XYZ(z1), MathUtil.XYZ(x1))
            Dim f2 As Double() = MathUtil.Frame(MathUtil.XYZ(p2), MathUtil.XYZ(z2), MathUtil.XYZ(x2))
            Return New ZMathMatrix(MathUtil.Multiply(MathUtil.Invert(f1), f2))
        End Function

        Public Function CreateTranslationMathMatrix(ByVal v As IZMathVector) As ZMathMatrix Implements IZMathUtility.CreateTranslationMathMatrix
            Dim d As Double() = MathUtil.XYZ(v)
            Return New ZMathMatrix(MathUtil.Translation(d(0), d(1), d(2)))
        End Function
#End Region
    End Class

    Public Class ICInteractor
        Implements IZInteractor
        Public Property Running As Boolean

        Public Sub Start() Implements IZInteractor.Start
            Running = True
        End Sub

        Public Sub [Stop]() Implements IZInteractor.Stop
            Running = False
        End Sub
    End Class

    ''' <summary>The ICApi selection manager over the document's selection.</summary>
    Public Class ICSelectionMgr
        Implements IZSelectionMgr
        Private ReadOnly m_doc As ICDocument

        Friend Sub New(ByVal doc As ICDocument)
            m_doc = doc
        End Sub

        ''' <summary>A .NET array of the selected elements; empty, never Nothing.</summary>
        Public Function GetSelectedElements() As Object Implements IZSelectionMgr.GetSelectedElements
            Return m_doc.Selection.Cast(Of IZElement)().ToArray()
        End Function

        Public Function GetSelectedElementsZArray() As IZArray Implements IZSelectionMgr.GetSelectedElementsZArray
            Dim a As New ZArray()
            For Each n In m_doc.Selection : a.AddElement(n) : Next
            Return a
        End Function

        ''' <summary>Face ids picked on the element, or Nothing when none.</summary>
        Public Function GetSelectedFaces(ByVal elem As IZElement) As Object Implements IZSelectionMgr.GetSelectedFaces
            Dim n As ICNode = TryCast(elem, ICNode)
            Dim l As List(Of Integer) = Nothing
            If n Is Nothing OrElse Not m_doc.SelectedFaces.TryGetValue(n, l) OrElse l.Count = 0 Then Return Nothing
            Return l.Cast(Of Object)().ToArray()
        End Function

        Public Sub RemoveAllFromSelection() Implements IZSelectionMgr.RemoveAllFromSelection
            m_doc.Selection.Clear()
            m_doc.SelectedFaces.Clear()
        End Sub

        ''' <summary>
        ''' The bAppend argument is ignored: the element is always appended and nothing is ever
        ''' replaced. In IronCAD, False makes the element replace the current selection.
        ''' </summary>
        Public Sub AddElementToSelection(ByVal elem As IZElement, ByVal bAppend As Boolean) Implements IZSelectionMgr.AddElementToSelection
            Dim n As ICNode = TryCast(elem, ICNode)
            If n Is Nothing Then Return
            If Not m_doc.Selection.Contains(n) Then m_doc.Selection.Add(n)
        End Sub

        Public Sub RemoveElementFromSelection(ByVal elem As IZElement) Implements IZSelectionMgr.RemoveElementFromSelection
            Dim n As ICNode = TryCast(elem, ICNode)
            If n IsNot Nothing Then m_doc.Selection.Remove(n) : m_doc.SelectedFaces.Remove(n)
        End Sub

        Public Function CreateInteractor() As IZInteractor Implements IZSelectionMgr.CreateInteractor
            Return New ICInteractor()
        End Function

        Public Property SelectionFilterType As eZSelectionType Implements IZSelectionMgr.SelectionFilterType
    End Class

    ''' <summary>
    ''' The scene document: ICApi IZSceneDoc (+ property, utility) and the COM model's Page (shape, SelectedItems,
    ''' SelectItem, Update, Application). Its root shape has SystemID 0.
    ''' </summary>
    Partial Public Class ICDocument
        Implements IZSceneDoc, IZSceneDocProperty, IZSceneDocUtility

        Friend ReadOnly App As ICApplication
        Friend ReadOnly Root As ICNode
        Friend Selection As New List(Of ICNode)
        Friend SelectedFaces As New Dictionary(Of ICNode, List(Of Integer))
        Private m_iNextId As Integer
        Private m_iChildCursor As Integer = -1
        Private ReadOnly m_selMgr As ICSelectionMgr
        Private m_bTriball As Boolean

        Friend Sub New(ByVal app As ICApplication)
            Me.App = app
            m_selMgr = New ICSelectionMgr(Me)
            Root = New ICNode(Me, NodeKind.Root, EyeShapeTypes.triGroupShape, "Scene")
        End Sub

        Friend Function NextId() As Integer
            m_iNextId += 1
            Return m_iNextId
        End Function

        Friend Sub ForgetNode(ByVal n As ICNode)
            Selection.Remove(n)
            SelectedFaces.Remove(n)
        End Sub

        ''' <summary>Metres per page unit.</summary>
        Public ReadOnly Property UnitScale As Double
            Get
                Select Case LengthUnit
                    Case eZLengthUnit.Z_MILLERMETER : Return 0.001
                    Case eZLengthUnit.Z_CENTIMETER : Return 0.01
                    Case eZLengthUnit.Z_METER : Return 1
                    Case eZLengthUnit.Z_INCH : Return 0.0254
                    Case eZLengthUnit.Z_FOOT : Return 0.3048
                    Case eZLengthUnit.Z_YARD : Return 0.9144
                End Select
                Return 0.001
            End Get
        End Property

#Region "COM model page (late-bound)"
        Public ReadOnly Property Application As ICApplication
            Get
                Return App
            End Get
        End Property

        ''' <summary>The root tree shape (SystemID 0).</summary>
        Public ReadOnly Property shape As ICNode
            Get
                Return Root
            End Get
        End Property

        ''' <summary>Selected shapes (triShape) or tree shapes (triTreeShape): the same objects here. Item(1) on empty throws.</summary>
        Public ReadOnly Property SelectedItems(Optional ByVal itemType As Integer = 0) As ICShapeList
            Get
                Return New ICShapeList(Nothing, Selection.ToList())
            End Get
        End Property

        ''' <summary>Selects a tree shape, or the shape at a path of names joined with vbCr.</summary>
        Public Sub SelectItem(ByVal pathOrShape As Object, Optional ByVal action As Integer = 0)
            Dim n As ICNode = TryCast(pathOrShape, ICNode)
            If n Is Nothing AndAlso TypeOf pathOrShape Is String Then n = FindByPath(CStr(pathOrShape))
            If action = EyeSelectActionType.triSelectOnly Then Selection.Clear() : SelectedFaces.Clear()
            If n Is Nothing Then Return
            If action = EyeSelectActionType.triSelectRemove Then
                Selection.Remove(n)
            ElseIf Not Selection.Contains(n) Then
                Selection.Add(n)
            End If
        End Sub

        Friend Function FindByPath(ByVal strPath As String) As ICNode
            Dim cur As ICNode = Root
            For Each part In strPath.Split(New Char() {ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)
                Dim nxt As ICNode = cur.Children.FirstOrDefault(Function(c) c.Name = part)
                If nxt Is Nothing Then nxt = cur.Children.FirstOrDefault(Function(c) String.Equals(c.Name, part, StringComparison.OrdinalIgnoreCase))
                If nxt Is Nothing Then Return Nothing
                cur = nxt
            Next
            Return If(cur Is Root, Nothing, cur)
        End Function
#End Region

#Region "IZSceneDoc"
        Public ReadOnly Property SelectionMgr As IZSelectionMgr Implements IZSceneDoc.SelectionMgr
            Get
                Return m_selMgr
            End Get
        End Property

        ''' <summary>Page and document update: geometry is computed on demand, nothing to do.</summary>
        Public Sub Update() Implements IZSceneDoc.Update
        End Sub

        ''' <summary>
        ''' Nothing is drawn in this stub, so Redraw does nothing, unlike IronCAD, which repaints
        ''' the scene views.
        ''' </summary>
        Public Sub Redraw() Implements IZSceneDoc.Redraw
        End Sub

        Public Function GetFirstChild() As IZElement Implements IZSceneDoc.GetFirstChild
            m_iChildCursor = 0
            Return If(Root.Children.Count > 0, Root.Children(0), Nothing)
        End Function

        Public Function GetNextChild() As IZElement Implements IZSceneDoc.GetNextChild
            m_iChildCursor += 1
            If m_iChildCursor >= 0 AndAlso m_iChildCursor < Root.Children.Count Then Return Root.Children(m_iChildCursor)
            Return Nothing
        End Function

        Public Function CreatePart() As IZPart Implements IZSceneDoc.CreatePart
            Return Root.NewChild(EyeShapeTypes.triCompoundShape, "")
        End Function

        Public Function CreateProfileEx(ByVal bPlanar As Boolean) As IZProfile Implements IZSceneDoc.CreateProfileEx
            Return Root.CreateProfile()
        End Function

        Public Sub AddChild(ByVal elem As IZElement) Implements IZSceneDoc.AddChild
            Dim n As ICNode = TryCast(elem, ICNode)
            If n IsNot Nothing Then Root.AddChildNode(n)
        End Sub

        Public Function GetTopElement() As IZAssembly Implements IZSceneDoc.GetTopElement
            Return Root
        End Function

        Public ReadOnly Property IsTriballActive As Boolean Implements IZSceneDoc.IsTriballActive
            Get
                Return m_bTriball
            End Get
        End Property

        ''' <summary>
        ''' Only the on/off flag is kept here; the elems argument is ignored, whereas in IronCAD the
        ''' TriBall is attached to the given elements.
        ''' </summary>
        Public Sub ActivateTriball(ByVal bActivate As Boolean, ByVal elems As Object) Implements IZSceneDoc.ActivateTriball
            m_bTriball = bActivate
        End Sub

        ''' <summary>
        ''' This stub keeps no undo history, so the body is empty; in IronCAD, the changes made
        ''' between this call and EndUndoTransaction form one undo step.
        ''' </summary>
        Public Sub StartUndoTransaction() Implements IZSceneDoc.StartUndoTransaction
        End Sub

        Public Sub EndUndoTransaction() Implements IZSceneDoc.EndUndoTransaction
        End Sub
#End Region

#Region "IZSceneDocProperty, IZSceneDocUtility"
        Public Property LengthUnit As eZLengthUnit = eZLengthUnit.Z_MILLERMETER Implements IZSceneDocProperty.LengthUnit
        Public Property AngleUnit As eZAngleUnit = eZAngleUnit.Z_DEGREE Implements IZSceneDocProperty.AngleUnit
        Public Property MassUnit As eZMassUnit = eZMassUnit.Z_KILOGRAM Implements IZSceneDocProperty.MassUnit

        Public Function GetElementById(ByVal lId As Integer) As IZElement Implements IZSceneDocUtility.GetElementById
            Return FindById(lId)
        End Function

        Public Function FindById(ByVal lId As Integer) As ICNode
            If lId = 0 Then Return Root
            Return Root.Descendants().FirstOrDefault(Function(n) n.Id = lId)
        End Function

        ''' <summary>Hits along the whole line in both directions; never throws.</summary>
        Public Function RayTest(ByVal ctx As ZRayTestContext) As IZArray Implements IZSceneDocUtility.RayTest
            Try
                Return Geometry.RayTest(Me, ctx)
            Catch ex As Exception
                Return New ZArray()
            End Try
        End Function
#End Region

    End Class

End Namespace
