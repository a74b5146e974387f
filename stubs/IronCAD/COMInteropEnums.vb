' Stand-in for IronCAD's older COM model interop (IronCADCOMInterop): the Eye... enums the add-in uses.
' The objects of that model are reached late-bound; the stand-in's ICStandIn classes give them.
' Fixed values shared with the maker-library stand-ins: triHistory = 0, triPosition = 3, triAnchor = 4,
' triX..triMirror = 0..7. No member name repeats across the enums IPROSteelEndCap.CapRettCavoAndTubo imports.
Namespace IronCADCOMInterop

    Public Enum EyeShapeComponentTypes
        triHistory = 0
        triSizeBox = 1
        triProfile = 2
        triPosition = 3
        triAnchor = 4
        triPath = 5
        triSweep = 6
        triVariable = 7
        triUIBehavior = 8
        triAddOn = 9
        triParameters = 10
        triShapeFinish = 11
    End Enum

    Public Enum EyeShapeTypes
        triGroupShape = 1
        triCompoundShape = 2
        triExtrudeShape = 3
        triSpinShape = 4
        triSweepShapeType = 5
        triLoftShape = 6
    End Enum

    Public Enum EyeSizeboxComponentVariables
        triHideHeightHandles = 0
        triHideLengthHandles = 1
        triHideWidthHandles = 2
        triLength = 3
        triWidth = 4
        triHeight = 5
        triDisplayType = 6
        triLinkHandles = 7
    End Enum

    Public Enum EyeSizeboxDisplayTypes
        triHandles = 0
        triNoDisplay = 1
        triBox = 2
    End Enum

    Public Enum EyeSizeboxLinkHandles
        triLinkNone = 0
        triLinkLengthToWidth = 1
    End Enum

    Public Enum EyePositionAndAnchorComponentVariables
        triX = 0
        triY = 1
        triZ = 2
        triRotX = 3
        triRotY = 4
        triRotZ = 5
        triRotAngle = 6
        triMirror = 7
    End Enum

    Public Enum EyeSolidComponentVariables
        triActivatedEditHandles = 0
        triOperationType = 1
        triDraftPlaneTop = 2
        triDraftPlaneBottom = 3
        triDraftPlaneOrientTop = 4
        triDraftPlaneOrientBottom = 5
        triFaceExtremeForTopTaper = 6
        triFaceExtremeForBottomTaper = 7
        triBlendSide = 8
        triChamferSideLeft = 9
        triChamferSideRight = 10
    End Enum

    Public Enum EyeActivatedEditHandles
        triAllEditHandles = 0
        triNoEditHandles = 1
    End Enum

    Public Enum EyeShapeOperationTypes
        triAdd = 0
        triSubtract = 1
        triIntersect = 2
    End Enum

    Public Enum EyeVariableComponentVariables
        triName = 0
        triNumber = 1
    End Enum

    Public Enum EyeBehaviorComponentVariables
        triDoubleClickEvent = 0
        triPreUpdateEvent = 1
        triUpdateEvent = 2
        triMoveControl = 3
        triDropEvent = 4
        triPostUpdateEvent = 5
    End Enum

    Public Enum EyeEventActions
        triDefault = 0
        triExecuteAddOn = 1
        triIgnore = 2
    End Enum

    Public Enum EyeMoveBehaviorTypes
        triFreeMove = 0
        triNoMove = 1
    End Enum

    Public Enum EyeAddOnComponentVariables
        triClassID = 0
    End Enum

    Public Enum EyeParameterTypes
        triParameterTypeLength = 0
        triParameterTypeScalar = 1
        triParameterTypeAngle = 2
    End Enum

    Public Enum EyeSelectActionType
        triSelectOnly = 0
        triSelectAdd = 1
        triSelectRemove = 2
    End Enum

    Public Enum EyeSelectedItemsTypes
        triShape = 0
        triTreeShape = 1
    End Enum

    Public Enum EyeHitElementTypes
        triElementHitTypeNone = 0
        triElementHitTypeFace = 1
        triElementHitTypeEdge = 2
    End Enum

End Namespace
