' Stand-in for IronCAD's ICApi interop (interop.ICApiIronCAD): the IZ... interfaces and eZ... enums the add-in calls.
' The stand-in's scene classes (namespace ICStandIn) implement them; IZ lengths are metres, angles radians.
Namespace interop.ICApiIronCAD

#Region "Enums"
    ''' <summary>
    ''' Nothing here carries behaviour, so every result seen through an IZ interface comes from the
    ''' ICStandIn classes that implement it, and any member added to an interface must also be
    ''' implemented by each of those classes before the project compiles.
    ''' </summary>
    Public Enum eZElementType
        Z_ELEMENT_UNKNOWN = 0
        Z_ELEMENT_ASSEMBLY = 1
        Z_ELEMENT_PART = 2
        Z_ELEMENT_SHEETMETAL_PART = 3
        Z_ELEMENT_FACET_PART = 4
        Z_ELEMENT_FEATURE_EXTRUDE = 5
        Z_ELEMENT_PROFILE = 6
        Z_ELEMENT_PROFILE_PART = 7
        Z_ELEMENT_WIRE = 8
        Z_ELEMENT_WIRE_PART = 9
        Z_ELEMENT_FEATURE = 10
    End Enum
    Public Enum eZLengthUnit
        Z_MILLERMETER = 0
        Z_CENTIMETER = 1
        Z_METER = 2
        Z_INCH = 3
        Z_FOOT = 4
        Z_YARD = 5
    End Enum
    Public Enum eZAngleUnit
        Z_DEGREE = 0
        Z_RADIAN = 1
    End Enum
    Public Enum eZMassUnit
        Z_GRAM = 0
        Z_KILOGRAM = 1
        Z_OUNCE = 2
        Z_POUND = 3
    End Enum
    Public Enum eZConnectorType
        Z_CONNECTOR_AXES = 0
        Z_CONNECTOR_POINT = 1
    End Enum
    Public Enum eZDirtyFlag
        Z_DIRTY_GEOMETRY = 1
    End Enum
    Public Enum eZElementState
        Z_SUPPRESSED = 1
        Z_VISIBLE = 2
    End Enum
    Public Enum eZEntityType
        Z_ENTITY_UNKNOWN = 0
        Z_ENTITY_FACE = 1
        Z_ENTITY_EDGE = 2
        Z_ENTITY_VERTEX = 3
    End Enum
    Public Enum eZOperationType
        Z_UNITE = 0
        Z_SUBTRACT = 1
        Z_INTERSECT = 2
    End Enum
    Public Enum eZFeatureProfileRelType
        Z_FEATURE_PROFILE_ABSORB = 0
        Z_FEATURE_PROFILE_COPY = 1
    End Enum
    Public Enum eZKernelType
        Z_KERNEL_ACIS = 0
        Z_KERNEL_PARASOLID = 1
    End Enum
    Public Enum eZArcType
        Z_ARC_CIRCLE = 1
    End Enum
    Public Enum eZResizeBehaviorType
        Z_RESIZE_FROM_OPPOSITE_HANDLE = 0
        Z_RESIZE_ABOUT_ANCHOR = 1
    End Enum
    Public Enum eZResizeAspectLockType
        Z_RESIZE_LOCK_NONE = 0
    End Enum
    Public Enum eZParamType
        Z_PARAMETER_TYPE_LENGTH = 0
        Z_PARAMETER_TYPE_SCALAR = 1
        Z_PARAMETER_TYPE_ANGLE = 2
    End Enum
    Public Enum eZSurfaceType
        Z_SURFACE_PLANE = 0
        Z_SURFACE_CYLINDER = 1
        Z_SURFACE_OTHER = 2
    End Enum
    Public Enum eZSelectionType
        Z_SEL_ANY = 0
        Z_SEL_FACE = 1
    End Enum
    Public Enum ZRayTestRequestTypes
        ZRayTestRequestTypeEntitiesAndTriangles = 22
    End Enum
#End Region

#Region "Application and document"
    Public Interface IZBaseApp
        ReadOnly Property ActiveDoc As IZSceneDoc
        ReadOnly Property ApiVersion As String
        ReadOnly Property Frame As IZFrame
        Function GetProcessID() As Integer
        Default ReadOnly Property Item(ByVal strPath As String) As stdole.IPictureDisp
    End Interface
    Public Interface IZGeneralOptions
        Property DialogPrecision As Integer
    End Interface
    Public Interface IZBaseAppOptions
        ReadOnly Property General As IZGeneralOptions
    End Interface
    Public Interface IZBaseAppSetups
        Property SilentMode As Boolean
    End Interface
    Public Interface IZFrame
        ReadOnly Property HWND As Integer
        Sub GetWindowRect(ByRef l As Integer, ByRef t As Integer, ByRef r As Integer, ByRef b As Integer)
    End Interface
    Public Interface IZDoc
    End Interface
    Public Interface IZSceneDoc
        Inherits IZDoc
        ReadOnly Property SelectionMgr As IZSelectionMgr
        Sub Update()
        Sub Redraw()
        Function GetFirstChild() As IZElement
        Function GetNextChild() As IZElement
        Function CreatePart() As IZPart
        Function CreateProfileEx(ByVal bPlanar As Boolean) As IZProfile
        Sub AddChild(ByVal elem As IZElement)
        Function GetTopElement() As IZAssembly
        ReadOnly Property IsTriballActive As Boolean
        Sub ActivateTriball(ByVal bActivate As Boolean, ByVal elems As Object)
        Sub StartUndoTransaction()
        Sub EndUndoTransaction()
    End Interface
    Public Interface IZSceneDocProperty
        Property LengthUnit As eZLengthUnit
        Property AngleUnit As eZAngleUnit
        Property MassUnit As eZMassUnit
    End Interface
    Public Interface IZSceneDocUtility
        Function GetElementById(ByVal lId As Integer) As IZElement
        Function RayTest(ByVal ctx As ZRayTestContext) As IZArray
    End Interface
    Public Interface IZSelectionMgr
        Function GetSelectedElements() As Object
        Function GetSelectedElementsZArray() As IZArray
        Function GetSelectedFaces(ByVal elem As IZElement) As Object
        Sub RemoveAllFromSelection()
        Sub AddElementToSelection(ByVal elem As IZElement, ByVal bAppend As Boolean)
        Sub RemoveElementFromSelection(ByVal elem As IZElement)
        Function CreateInteractor() As IZInteractor
        Property SelectionFilterType As eZSelectionType
    End Interface
    Public Interface IZInteractor
        Sub Start()
        Sub [Stop]()
    End Interface
    Public Interface IZArray
        Sub Count(ByRef lCount As Long)
        Sub [Get](ByVal index As Integer, ByRef obj As Object)
    End Interface
#End Region

#Region "Elements"
    Public Interface IZElement
        ReadOnly Property Id As Integer
        ReadOnly Property Type As eZElementType
        Property Name As String
        ReadOnly Property SystemName As String
        Function GetParent() As IZElement
        Function GetChildren() As Object
        Function GetFirstChild() As IZElement
        Function GetNextChild() As IZElement
        Function GetStateStatus(ByVal state As eZElementState) As Boolean
        ReadOnly Property OwningDoc As IZSceneDoc
        ReadOnly Property Application As IZBaseApp
        Sub RemoveEx(ByVal bKeepChildren As Boolean)
        Sub Remove()
        Sub SetDirtyFlag(ByVal flag As eZDirtyFlag)
        ReadOnly Property AttributeMgr As IZAttributeMgr
        ReadOnly Property CustomPropMgr_ As IZCustomPropMgr
        Function CreateCustomPropMgr(ByVal bCreate As Boolean) As IZCustomPropMgr
        Function CustomProps(ByVal bCreate As Boolean) As IZCustomPropMgr
        Function CustomProperties(ByVal bCreate As Boolean) As IZCustomPropMgr
        Function GetBomCustomPropMgr(ByVal bCreate As Boolean) As IZCustomPropMgr
        Default ReadOnly Property Item(ByVal bCreate As Boolean) As IZCustomPropMgr
    End Interface
    Public Interface IZAssembly
        Inherits IZElement
        Function AddChildFromExternalFile(ByVal strPath As String, ByVal bLink As Boolean) As IZElement
        Function CreatePart() As IZPart
        Function CreateProfile() As IZProfile
        Sub Update()
    End Interface
    Public Interface IZSceneElement
        Inherits IZElement
        Function GetTransformToGlobal() As ZMathMatrix
        Function GetTransformToParent() As ZMathMatrix
        Function GetPositionTransform() As ZMathMatrix
        Function GetAnchorTransform() As ZMathMatrix
        Sub SetPositionTransform(ByVal m As IZMathMatrix)
        Sub SetTransformToParent(ByVal m As IZMathMatrix)
        Sub SetAnchorTransform(ByVal m As IZMathMatrix)
        Sub ApplyTransform(ByVal m As IZMathMatrix)
        ReadOnly Property ParameterMgr As IZParameterMgr
        Function CreateLinks(ByVal iCount As Integer, ByVal m As IZMathMatrix) As Object
        Function CreateCopies(ByVal iCount As Integer, ByVal m As IZMathMatrix) As Object
        Sub Unlink()
    End Interface
    Public Interface IZPart
        Inherits IZElement
        Property BOMPartNumber As String
        Property BOMDescription As String
        Property IncludedInBOM As Boolean
        Function GetBody(Optional ByVal bForce As Boolean = False) As IZBody
        Sub Update()
        Sub Regenerate()
        ReadOnly Property SurfaceFinish As ZSurfaceFinish
        Property KernelType As eZKernelType
        Function [Boolean](ByVal tool As IZPart, ByVal op As eZOperationType) As IZElement
        Sub CheckInterference(ByVal other As IZElement, ByRef bInterfere As Boolean, ByRef result As IZArray)
    End Interface
    Public Interface IZPartProperty
        Property MassDensity As Double
        Sub SetMaterialName(ByVal strName As String, ByVal bUpdate As Boolean)
    End Interface
    Public Interface IZPartFeatureMgr
        Function CreateExtrudeFeature(ByVal op As eZOperationType, ByVal bFlip As Boolean, ByVal dDist1 As Double, ByVal dDist2 As Double, ByVal dDraft As Double, ByVal profile As IZProfile, ByVal rel As eZFeatureProfileRelType) As IZElement
        Function CreateRectangularSurface(ByVal origin As Object, ByVal zAxis As Object, ByVal xAxis As Object, ByVal dWidth As Double, ByVal dLength As Double) As IZElement
        Function CreateSweepFeature(ByVal op As eZOperationType, ByVal bFlag As Boolean, ByVal profile As IZProfile, ByVal path As IZElement, ByVal rel1 As eZFeatureProfileRelType, ByVal rel2 As eZFeatureProfileRelType) As IZSweepFeature
    End Interface
    Public Interface IZSweepFeature
        Inherits IZElement
        Property AllowSweepAlongNonSmoothPath As Boolean
    End Interface
    Public Interface IZSizeBox
        Property Height As Double
        Property Length As Double
        Property Width As Double
        Property HeightResizeBehavior As eZResizeBehaviorType
        Property LengthResizeBehavior As eZResizeBehaviorType
        Property WidthResizeBehavior As eZResizeBehaviorType
        Property ResizeAspectLock As eZResizeAspectLockType
        Sub SetDisplayHandle(ByVal b1 As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean, ByVal b4 As Boolean)
    End Interface
    Public Interface IZSheetMetalPart
        ReadOnly Property Thickness As Double
    End Interface
    Public Interface IZSurfaceFinish
        Property Color As Integer
        Property Transparency As Double
    End Interface
    Public Interface IZCustomPropMgr
        ReadOnly Property Count As Integer
        Sub GetAt(ByVal index As Integer, ByRef strTitle As String, ByRef objValue As Object)
        Sub RemoveAt(ByVal index As Integer)
        Sub AddCustomProp(ByVal strTitle As String, ByVal objValue As Object, Optional ByVal bForce As Boolean = False)
        Function GetValueByName(ByVal strTitle As String) As Object
    End Interface
    Public Interface IZAttributeMgr
        Function GetAttributeSet(ByVal strName As String) As IZAttributeSet
        Function CreateAttributeSet(ByVal strName As String) As IZAttributeSet
        Sub RemoveAttributeSet(ByVal strName As String)
    End Interface
    Public Interface IZAttributeSet
        Sub Add(ByVal strName As String, ByVal objValue As Object, ByVal bFlag As Boolean)
        Default ReadOnly Property Item(ByVal strName As String) As IZAttribute
    End Interface
    Public Interface IZAttribute
        ReadOnly Property AttributeValue As Object
    End Interface
    Public Interface IZParameterMgr
        Function GetParameterByName(ByVal strName As String) As IZParameter
        ReadOnly Property Count As Integer
        Function GetParameter(ByVal index As Integer) As IZParameter
    End Interface
    Public Interface IZParameter
        Property Value As Object
        Property Expression As String
        ReadOnly Property Name As String
        ReadOnly Property Notes As String
        ReadOnly Property Type As eZParamType
    End Interface
    Public Interface IZConnectorMgr
        Function GetConnectorsCount() As Integer
        Function GetConnectorIdByIndex(ByVal index As Integer) As Integer
        Function GetConnectorNameByIndex(ByVal index As Integer) As String
        Sub RemoveConnectorByIndex(ByVal index As Integer)
        Function GetConnectorPositionByIndex(ByVal index As Integer) As ZMathPoint
        Function GetConnectorTransformByIndex(ByVal index As Integer) As ZMathMatrix
        Function CreateConnector(ByVal type As eZConnectorType, ByVal strName As String, ByVal m As IZMathMatrix) As Integer
        Sub SetConnectorTransform(ByVal id As Integer, ByVal m As IZMathMatrix)
        Function GetConnectorTransform(ByVal id As Integer) As ZMathMatrix
        Function GetConnectorName(ByVal id As Integer) As String
        Function GetConnectorPosition(ByVal id As Integer) As ZMathPoint
        Sub AttachToConnector(ByVal id As Integer, ByVal elem As IZElement)
        Sub RemoveConnector(ByVal id As Integer)
    End Interface
#End Region

#Region "Bodies, faces and curves"
    Public Interface IZBody
        Function GetBoundingBox() As Object
        Function GetFaceIds() As Object
        Function GetEdges() As IZArray
        Sub FindClosestToPoint(ByVal pt As IZMathPoint, ByRef dDist As Double, ByRef ptClosest As IZMathPoint, ByRef eType As eZEntityType, ByRef lFace As Integer, ByRef vNormal As IZMathVector)
    End Interface
    Public Interface IZBodyFace
        Default ReadOnly Property Item(ByVal faceId As Integer) As eZSurfaceType
        ReadOnly Property Surface(ByVal faceId As Integer) As eZSurfaceType
        Sub GetFaceMidInfo(ByVal faceId As Integer, ByRef pt As IZMathPoint, ByRef normal As IZMathVector)
        Function GetFace(ByVal faceId As Integer) As IZFace
        Function GetOuterEdgeIds(ByVal faceId As Integer) As Object
    End Interface
    Public Interface IZBodyEdge
        Sub GetEdgeFaceIds(ByVal edgeId As Integer, ByRef faceIds As Object)
        Sub GetEdgeStartInfo(ByVal edgeId As Integer, ByRef pt As IZMathPoint, ByRef tangent As IZMathVector)
        Sub GetEdgeEndInfo(ByVal edgeId As Integer, ByRef pt As IZMathPoint, ByRef tangent As IZMathVector)
    End Interface
    Public Interface IZFace
        Sub GetArea(ByVal dTol As Double, ByRef dArea As Double, ByRef dError As Double)
    End Interface
    Public Interface IZFacetPart
        Sub GetPolyMeshes(ByRef meshes As Object)
    End Interface
    Public Interface IZPolyMesh
        Sub GetBoundingBox(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
    End Interface
    Public Interface IZWire
        ReadOnly Property ValidForSweepPath As Boolean
        Function GetBody(Optional ByVal bForce As Boolean = False) As IZBody
        Function GetCurveIds() As Object
        Sub GetLineData(ByVal id As Integer, ByRef ptStart As Object, ByRef ptEnd As Object)
    End Interface
    Public Interface IZEdgeCurve
        Sub GetParameterRange(ByRef t0 As Double, ByRef t1 As Double)
        Sub GetLength(ByVal t0 As Double, ByVal t1 As Double, ByRef dLength As Double)
        Sub Evaluate(ByVal t As Double, ByRef pt As IZMathPoint, ByRef tangent As IZMathVector, ByRef v2 As IZMathVector)
    End Interface
    Public Interface IZProfile
        Sub CreateCircle(ByVal center As Object, ByVal dRadius As Double, ByVal arcType As eZArcType)
        Sub CreateLine(ByVal p1 As Object, ByVal p2 As Object, ByVal iFlag As Integer)
        Function GetCurvesCount() As Integer
        Function GetCurveIds() As Object
        Sub EvaluateCurve(ByVal id As Integer, ByVal t As Double, ByRef pt As Object, ByRef tangent As Object)
    End Interface
    Public Interface IZRayTestResult
        ReadOnly Property HitElement As IZElement
        ReadOnly Property HitPoint As ZMathPoint
        ReadOnly Property NormalDirection As ZMathVector
        ReadOnly Property Type As Integer
    End Interface
    Public Interface IZRayTestEntityResult
    End Interface
#End Region

#Region "Math"
    Public Interface IZMathUtility
        Function CreateMathMatrix(ByVal data As Object) As ZMathMatrix
        Function CreateMathPoint(ByVal data As Object) As ZMathPoint
        Function CreateMathVector(ByVal data As Object) As ZMathVector
        Function CreateRotationMathMatrixAboutAxis(ByVal dAngle As Double, ByVal pt As IZMathPoint, ByVal axis As IZMathVector) As ZMathMatrix
        Function CreateMathMatrixTransformPointVectorTo(ByVal p1 As IZMathPoint, ByVal v1 As IZMathVector, ByVal p2 As IZMathPoint, ByVal v2 As IZMathVector) As ZMathMatrix
        Function CreateMathMatrixTransformXYZToUVWSystem(ByVal p1 As IZMathPoint, ByVal z1 As IZMathVector, ByVal x1 As IZMathVector, ByVal p2 As IZMathPoint, ByVal z2 As IZMathVector, ByVal x2 As IZMathVector) As ZMathMatrix
        Function CreateTranslationMathMatrix(ByVal v As IZMathVector) As ZMathMatrix
    End Interface
    Public Interface IZMathMatrix
        Function Copy() As ZMathMatrix
        Sub Invert()
        Sub MultiplyBy(ByVal m As IZMathMatrix)
        Sub MirrorAboutXYPlane()
        Sub MirrorAboutZXPlane()
        Sub SetTranslation(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Sub GetTranslation(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Sub GetRotationAngleAxis(ByRef dAngle As Double, ByVal axis As IZMathVector)
        Function IsEqual(ByVal m As IZMathMatrix, ByVal dTol As Double) As Boolean
        Property Data As Object
    End Interface
    Public Interface IZMathPoint
        Property X As Double
        Property Y As Double
        Property Z As Double
        Sub TransformBy(ByVal m As IZMathMatrix)
        Function Copy() As ZMathPoint
    End Interface
    Public Interface IZMathVector
        Property X As Double
        Property Y As Double
        Property Z As Double
        Sub TransformBy(ByVal m As IZMathMatrix)
        Function Copy() As ZMathVector
        ReadOnly Property Length As Double
        Function Dot(ByVal v As IZMathVector) As Double
        Function Cross(ByVal v As IZMathVector) As ZMathVector
        Sub NormalizeSelf()
    End Interface
#End Region

End Namespace
