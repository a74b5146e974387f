' Builds an end cap or a rib part on a steel profile in an IronCAD scene, and reopens an existing
' one for editing; the class is exposed to COM under a fixed GUID and ProgId. Both drag-drop entry
' points and DblClick first find the IronCAD application through a late-bound object and run the
' licence check. The drop paths then read the hit steel's data and reject some steel types. They
' pick the profile end nearest the drop point, create the cap there in the steel's orientation,
' and open dlgSteelCap on this same instance. DblClick instead takes the cap from the current
' selection and opens the dialog in edit mode. The dialog works through the properties, so the
' fields filled here remain the shared state for its later calls, including UpdateConnectorState
' and DeleteSteelCapElement.
Imports interop.ICApiIronCAD
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Math
Imports IPROMain.IPROLic
Imports ICAOCommon.ICAOException
Imports ICAOCommon.DialogMgr

<Guid("BE4EF518-885A-43B1-AF17-FF8B8A68236D")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("Profilati.IPROSteelEndCap")>
Partial Public Class IPROSteelEndCap
    ''' <summary>
    ''' Same value as the Guid attribute on the class, written with braces.
    ''' </summary>
    Private Const CLASS_ID As String = "{BE4EF518-885A-43B1-AF17-FF8B8A68236D}"
    ''' <summary>
    ''' The scene and application found by the entry points; every later scene call goes through
    ''' these two fields.
    ''' </summary>
    Private m_cIZSceneDoc As IZSceneDoc
    Private m_cIZBaseApp As IZBaseApp
    ''' <summary>
    ''' The steel that was dropped on, held both as the late-bound part object and as an IZElement;
    ''' only the drop paths fill these.
    ''' </summary>
    Private m_objSteelTShape As Object
    Private m_cIZSteelElement As IZElement
    ''' <summary>
    ''' The cap being built or edited; m_cIZSteelCapElement is filled by CreatePart on a drop, or
    ''' from the selection in DblClick.
    ''' </summary>
    Private m_objSteelCapShape As Object
    Private m_cIZSteelCapElement As IZElement
    Private m_objPage As Object 'IZPage
    ''' <summary>
    ''' Profile data read from the hit steel; m_iSteelType is checked right after GetSteelData
    ''' returns.
    ''' </summary>
    Private m_iSteelType As Integer
    Private m_strNorma As String
    Private m_strNormDescr As String
    Private m_iIDNorma As Integer
    Private m_strDataFile As String
    Private m_strCodice As String
    Private m_strUserNormative As String
    Private m_strMatCode As String
    Private m_dblS As Double
    ''' <summary>
    ''' Length along Z from the steel's bounding box; left unchanged when the box cannot be
    ''' computed.
    ''' </summary>
    Private m_dblSteelLength As Double
    Private m_strFileMaterial As String
    Private m_iUnit As ICAOCommon.UnitUtils.ICUnit
    Private m_dblCapWidth As Double
    Private m_dblCapHeight As Double
    Private m_dblSteelWidth As Double
    Private m_dblSteelHeight As Double
    ''' <summary>
    ''' Which end the cap was put on: 0 for the bounding box's first point, 1 for its second point,
    ''' which is also the value on a tie.
    ''' </summary>
    Private m_iEndFound As Integer
    Private m_dblThickness As Double
    ''' <summary>
    ''' Set to 0 by the end-cap drop and to 1 by the rib drop; the dialog can change it through
    ''' PlacementType.
    ''' </summary>
    Private m_iPlacement As Integer
    Private m_iCapType As Integer
    Private m_dblChamferRound As Double
    Private m_strCapMaterial As String
    Private m_strCapFileMaterial As String
    ''' <summary>
    ''' Only positive values reach this field through the Density property.
    ''' </summary>
    Private m_dblDensity As Double
    Private m_strTexture As String
    Private m_dblOffset As Double
    Private m_bTriangShape As Boolean
    Private m_iShapePos As Integer
    Private m_strPartNumber As String
    Private m_strDescription As String
    Private m_bAddToBOM As Boolean
    Private m_bUsePNPrefix As Boolean
    Private m_strPNPrefix As String
    Private m_iAutoPartNumber As Integer
    Private m_iPartNameMode As Integer
    Private m_strUserNamePrefix As String
    Private m_bAddUserNamePrefix As Boolean
    Private m_bApplyHoles As Boolean
    Private m_bHole1_On As Boolean
    Private m_bHole2_On As Boolean
    Private m_bHole3_On As Boolean
    Private m_bHole4_On As Boolean
    Private m_dblHoleDiam As Double
    Private m_dblDistX As Double
    Private m_dblDistY As Double
    Private m_dblDistA As Double
    Private m_dblDistB As Double
    Private m_dblLenReinforcement As Double
    Private m_dblAltReinforcement As Double
    ''' <summary>
    ''' Set from a saved user setting on a drop, and forced on in DblClick when the cap already has
    ''' connectors.
    ''' </summary>
    Private m_bCreateConnectors As Boolean
    Private m_tDCustoms() As tCustomData
#Region "PROPERTY METHODS"
    ''' <summary>
    ''' Read-only for callers; none of the code here assigns the fields behind these two properties.
    ''' </summary>
    ReadOnly Property SteelSBoxHeight() As Double
        Get
            Return m_dblSteelHeight
        End Get
    End Property
    ReadOnly Property SteelSBoxWidth() As Double
        Get
            Return m_dblSteelWidth
        End Get
    End Property

    Property CapHeight() As Double
        Get
            Return m_dblCapHeight
        End Get
        Set(ByVal Value As Double)
            m_dblCapHeight = Value
        End Set
    End Property
    Property CapWidth() As Double
        Get
            Return m_dblCapWidth
        End Get
        Set(ByVal Value As Double)
            m_dblCapWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by the drop paths from the hook's page and by DblClick from the active page;
    ''' DeleteSteelCapElement needs it.
    ''' </summary>
    ReadOnly Property Page() As Object
        Get
            Return m_objPage
        End Get
    End Property

    ''' <summary>
    ''' Exposes the application found by the last entry point so that the dialog can use the same
    ''' instance.
    ''' </summary>
    ReadOnly Property IZBaseApp() As IZBaseApp
        Get
            Return m_cIZBaseApp
        End Get
    End Property

    ''' <summary>
    ''' Changing this only stores the flag; UpdateConnectorState is what adds or removes attach
    ''' points to match it.
    ''' </summary>
    Property CreateConnectors() As Boolean
        Get
            Return m_bCreateConnectors
        End Get
        Set(ByVal Value As Boolean)
            m_bCreateConnectors = Value
        End Set
    End Property

    ''' <summary>
    ''' A switch kept apart from the four per-hole flags below; no property here checks diameters or
    ''' distances for range.
    ''' </summary>
    Property ApplyHoles() As Boolean
        Get
            Return m_bApplyHoles
        End Get
        Set(ByVal Value As Boolean)
            m_bApplyHoles = Value
        End Set
    End Property
    Property Hole1_On() As Boolean
        Get
            Return m_bHole1_On
        End Get
        Set(ByVal Value As Boolean)
            m_bHole1_On = Value
        End Set
    End Property
    Property Hole2_On() As Boolean
        Get
            Return m_bHole2_On
        End Get
        Set(ByVal Value As Boolean)
            m_bHole2_On = Value
        End Set
    End Property
    Property Hole3_On() As Boolean
        Get
            Return m_bHole3_On
        End Get
        Set(ByVal Value As Boolean)
            m_bHole3_On = Value
        End Set
    End Property
    Property Hole4_On() As Boolean
        Get
            Return m_bHole4_On
        End Get
        Set(ByVal Value As Boolean)
            m_bHole4_On = Value
        End Set
    End Property
    Property HoleDiameter() As Double
        Get
            Return m_dblHoleDiam
        End Get
        Set(ByVal Value As Double)
            m_dblHoleDiam = Value
        End Set
    End Property
    Property DistHole_X() As Double
        Get
            Return m_dblDistX
        End Get
        Set(ByVal Value As Double)
            m_dblDistX = Value
        End Set
    End Property
    Property DistHole_Y() As Double
        Get
            Return m_dblDistY
        End Get
        Set(ByVal Value As Double)
            m_dblDistY = Value
        End Set
    End Property
    Property DistHole_A() As Double
        Get
            Return m_dblDistA
        End Get
        Set(ByVal Value As Double)
            m_dblDistA = Value
        End Set
    End Property
    Property DistHole_B() As Double
        Get
            Return m_dblDistB
        End Get
        Set(ByVal Value As Double)
            m_dblDistB = Value
        End Set
    End Property

    Property LenReinforcement() As Double
        Get
            Return m_dblLenReinforcement
        End Get
        Set(ByVal Value As Double)
            m_dblLenReinforcement = Value
        End Set
    End Property
    Property AltReinforcement() As Double
        Get
            Return m_dblAltReinforcement
        End Get
        Set(ByVal Value As Double)
            m_dblAltReinforcement = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only profile data from the hit steel, valid only after a drop path has run
    ''' GetSteelData.
    ''' </summary>
    ReadOnly Property IDNorma() As Integer
        Get
            Return m_iIDNorma
        End Get
    End Property
    ReadOnly Property UserNormative() As String
        Get
            Return m_strUserNormative
        End Get
    End Property
    ReadOnly Property SteelType() As Integer
        Get
            Return m_iSteelType
        End Get
    End Property

    Property CapThickness() As Double
        Get
            Return m_dblThickness
        End Get
        Set(ByVal Value As Double)
            m_dblThickness = Value
        End Set
    End Property
    Property Offset() As Double
        Get
            Return m_dblOffset
        End Get
        Set(ByVal Value As Double)
            m_dblOffset = Value
        End Set
    End Property
    Property PlacementType() As Integer
        Get
            Return m_iPlacement
        End Get
        Set(ByVal Value As Integer)
            m_iPlacement = Value
        End Set
    End Property
    Property CapType() As Integer
        Get
            Return m_iCapType
        End Get
        Set(ByVal Value As Integer)
            m_iCapType = Value
        End Set
    End Property
    Property CapChamferRound() As Double
        Get
            Return m_dblChamferRound
        End Get
        Set(ByVal Value As Double)
            m_dblChamferRound = Value
        End Set
    End Property
    Property CapTriangularShape() As Boolean
        Get
            Return m_bTriangShape
        End Get
        Set(ByVal Value As Boolean)
            m_bTriangShape = Value
        End Set
    End Property
    Property CapShapeSide() As Integer
        Get
            Return m_iShapePos
        End Get
        Set(ByVal Value As Integer)
            m_iShapePos = Value
        End Set
    End Property

    Property CapFileMaterial() As String
        Get
            Return m_strCapFileMaterial
        End Get
        Set(ByVal Value As String)
            m_strCapFileMaterial = Value
        End Set
    End Property
    Property CapMaterial() As String
        Get
            Return m_strCapMaterial
        End Get
        Set(ByVal Value As String)
            m_strCapMaterial = Value
        End Set
    End Property

    Property PartNumber() As String
        Get
            Return m_strPartNumber
        End Get
        Set(ByVal Value As String)
            m_strPartNumber = Value
        End Set
    End Property
    Property Description() As String
        Get
            Return m_strDescription
        End Get
        Set(ByVal Value As String)
            m_strDescription = Value
        End Set
    End Property
    Property AddToBOM() As Boolean
        Get
            Return m_bAddToBOM
        End Get
        Set(ByVal Value As Boolean)
            m_bAddToBOM = Value
        End Set
    End Property
    Property AddPrefixTOPartNumber() As Boolean
        Get
            Return m_bUsePNPrefix
        End Get
        Set(ByVal Value As Boolean)
            m_bUsePNPrefix = Value
        End Set
    End Property
    Property PrefixPartNumber() As String
        Get
            Return m_strPNPrefix
        End Get
        Set(ByVal Value As String)
            m_strPNPrefix = Value
        End Set
    End Property
    Property AddPrefixTOUserName() As Boolean
        Get
            Return m_bAddUserNamePrefix
        End Get
        Set(ByVal Value As Boolean)
            m_bAddUserNamePrefix = Value
        End Set
    End Property
    Property PrefixUserName() As String
        Get
            Return m_strUserNamePrefix
        End Get
        Set(ByVal Value As String)
            m_strUserNamePrefix = Value
        End Set
    End Property
    Property PartNumberAuto() As Integer
        Get
            Return m_iAutoPartNumber
        End Get
        Set(ByVal Value As Integer)
            m_iAutoPartNumber = Value
        End Set
    End Property
    Property PartNameMode() As Integer
        Get
            Return m_iPartNameMode
        End Get
        Set(ByVal Value As Integer)
            m_iPartNameMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns and stores the array reference itself, so changes the caller makes to its elements
    ''' change this object's data too.
    ''' </summary>
    Property CustomData() As tCustomData()
        Get
            Return m_tDCustoms
        End Get
        Set(ByVal Value As tCustomData())
            m_tDCustoms = Value
        End Set
    End Property
    Property Density() As Double
        Get
            Return m_dblDensity
        End Get
        Set(ByVal Value As Double)
            ' Zero and negative values are ignored and the previous density is kept: setting -1
            ' after 7.85 still leaves 7.85.
            If Value > 0 Then
                m_dblDensity = Value
            End If
        End Set
    End Property
    Property Texture() As String
        Get
            Return m_strTexture
        End Get
        Set(ByVal Value As String)
            m_strTexture = Value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until CreatePart or the DblClick selection fills it, and Nothing again after
    ''' DeleteSteelCapElement.
    ''' </summary>
    ReadOnly Property SteelEndCapElement() As IZElement
        Get
            Return m_cIZSteelCapElement
        End Get
    End Property
#End Region 'PROPERTY METHODS
#Region "METODI DRAGDROP"
    ''' <summary>
    ''' Entry point for dropping an end cap; the cap is built only when the licence check below
    ''' passes.
    ''' </summary>
    Public Sub OnDragDropCreateSteelEndCap(ByVal pDragDropHook As Object)
        'INIZIO LICENSE CHECKING

        Dim ipLic As New IPROMain.IPROLic
        Dim lValidUntil As Long
        Dim lToday As Long
        Dim bIsTimeCodeValid As Boolean

        Dim oApp As Object
        ' The application is late-bound, so each member lookup is tried on its own and a missing
        ' member only leaves m_cIZBaseApp as it was.
        oApp = pDragDropHook.application
        Try
            m_cIZBaseApp = oApp.ZIronCADApp
        Catch ex As System.Exception
        End Try
        Try
            ' The second name is tried only when the first gave no application.
            If m_cIZBaseApp Is Nothing Then m_cIZBaseApp = oApp.ZInovateApp
        Catch ex As System.Exception
        End Try
        ' The add-in build accepts only the two licence types listed. Other builds read the
        ' licence file in the application folder and compare the result against the fixed
        ' difference below.
        If ipLic.IsIronCADAddinVersion() Then
            ipLic.SilentMode = False
            Select Case ipLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.IPROLIC_IRONCADADDIN_FROMIRONPRO_STEELS, IPROMain.IPROLic.LicenseAddinType.IPROLIC_IRONCADADDIN_FROMIRONPRO_DRILLPUNCHBEND
                    bIsTimeCodeValid = True
                Case Else
                    bIsTimeCodeValid = False
            End Select
        Else
            ipLic.SilentMode = False
            lValidUntil = ipLic.verifyLicense(GetAppFolder & "\" & "IronPROXT.lic", "", lToday)
            If lValidUntil - lToday <> 15061985 Then
                bIsTimeCodeValid = False
            Else
                bIsTimeCodeValid = True
            End If
        End If
        'FINE LICENSE CHECKING

        If bIsTimeCodeValid Then
            ' Passes on the application found above, so PlaceSteelEndCap does not look it up
            ' again.
            PlaceSteelEndCap(pDragDropHook, m_cIZBaseApp)
        End If
    End Sub
    ''' <summary>
    ''' What the cap drop does once the licence check has passed, with the application it found:
    ''' the cap is made at the steel's nearer end and dlgSteelCap opens on it.
    ''' </summary>
    Friend Sub PlaceSteelEndCap(ByVal pDragDropHook As Object, ByVal cIZBaseApp As IZBaseApp)
        m_cIZBaseApp = cIZBaseApp
        'Main Obj
        Dim dblZElem As Double 'Coord. Partenza
        Dim dblZRef As Double ' Coordinate Picking
        Dim dblZRet As Double 'Coord. Arrivo

        ' The page is kept for later page updates; the scene document is the one active when the
        ' drop happens.
        m_objPage = pDragDropHook.page
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc
        'Test if dropped on a part
        If pDragDropHook.HitElement IsNot Nothing Then
            ' A drop on empty space, or on a part that is not an IPROSteel, ends without any
            ' change.
            m_objSteelTShape = pDragDropHook.HitElement.Part(True)
            'test if dropped on an IPROSteel
            If (IsAnIronPROSteel(m_objSteelTShape.instanceshape)) Then
                ' get the steel profile
                m_cIZSteelElement = XFormTShapeToIZElement(m_cIZSceneDoc, pDragDropHook.HitElement.Part(True))
                ' get information about steel profile
                If GetSteelData(m_objSteelTShape.instanceshape) = False Then
                    Exit Sub
                End If
                ' For steel types 10, 11, 12, 13 and 16 the drop does nothing: no cap is built and
                ' no dialog opens.
                If m_iSteelType = 10 Or
                        m_iSteelType = 11 Or
                        m_iSteelType = 12 Or
                        m_iSteelType = 13 Or
                        m_iSteelType = 16 Then
                    Exit Sub
                End If
                ' get the drop point on the steel profile
                m_iPlacement = 0
                ' The setting is read with a default of 1, so connectors are on when the key is
                ' missing; any value whose Val is non-zero turns them on.
                m_bCreateConnectors = Val(GetSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", 1)) <> 0
                ' Z of the pick point, in the same page units as the bounding box Z values it is
                ' compared with.
                dblZRef = pDragDropHook.HitElement.PickPointZ
                ' get the default cap material
                m_strCapMaterial = m_strMatCode
                ' The cap starts with the steel's own material and material file; the dialog can
                ' replace both.
                m_strCapFileMaterial = m_strFileMaterial
                ' get the profile attachment points
                Dim oBoundingBox As New IPROElementBoundingBox(m_cIZSteelElement)
                ' If the box cannot be computed, both end Z values stay 0. Then both distances are
                ' equal, so the second end is chosen, at Z 0.
                If oBoundingBox.CalculateBoundingBox(False) Then
                    dblZElem = oBoundingBox.BoundPoint1.Z
                    dblZRet = oBoundingBox.BoundPoint2.Z
                    m_dblSteelLength = oBoundingBox.DistZ
                End If
                ' The nearer end wins, and a tie goes to the second point. For example, with the
                ' box from Z 0 to 500 and a pick at 120, the distances are 120 and 380, so the cap
                ' goes at Z 0 with m_iEndFound 0. A pick at 250 gives 250 and 250, so it goes at Z
                ' 500 with m_iEndFound 1.
                Dim dblStartZ As Double = dblZRet
                m_iEndFound = 1
                Dim DistBoundPStart As Double = Abs(dblZElem - dblZRef)
                Dim DistBoundPEnd As Double = Abs(dblZRet - dblZRef)
                If DistBoundPStart < DistBoundPEnd Then
                    dblStartZ = dblZElem
                    m_iEndFound = 0
                End If
                ' get the rotation of the m_cIZSteelElement
                Dim pDX, pDY, pDZ As Double
                ' The steel's transform to its parent gives both the orientation copied to the cap
                ' and the frame the end point is mapped into.
                Dim pZTransformOfChildSC As IZSceneElement = m_cIZSteelElement
                Dim oMatrix As IZMathMatrix = pZTransformOfChildSC.GetTransformToParent()
                oMatrix.GetTranslation(pDX, pDY, pDZ)
                ' get the start point of the runner
                Dim dblZStart As New ZMathPoint
                Dim pUnits As New IPROUnits(m_cIZSteelElement)
                ' The box Z is in page units; it is turned into system length units before being
                ' used as a point coordinate.
                Dim dZLenght As Double = pUnits.ConvertUnits(Nothing, dblStartZ, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                dblZStart.Z = dZLenght
                ' Only Z was set on the point, so after the transform it is the chosen end on the
                ' steel's own axis, written in parent coordinates.
                dblZStart.TransformBy(oMatrix)
                ' CreatePart must run before the next line, which reads m_cIZSteelCapElement.
                CreatePart()
                Dim SeEndCap As IZSceneElement = m_cIZSteelCapElement
                ' The steel's whole transform is applied first so the cap takes its rotation. Only
                ' the translation is then replaced with the end point.
                SeEndCap.SetPositionTransform(oMatrix)
                Dim oCapMatrix As IZMathMatrix = SeEndCap.GetPositionTransform
                oCapMatrix.SetTranslation(dblZStart.X, dblZStart.Y, dblZStart.Z)
                SeEndCap.SetPositionTransform(oCapMatrix)
                ' lancia dlgSteelCap
                Dim ptempHwnd As Integer
                ' The dialog is owned by the IronCAD main window and shown modeless, so this
                ' method returns while the dialog keeps using this instance.
                ptempHwnd = pDragDropHook.application.hwnd
                Dim oWnd As New Win32HWNDWrapper(New IntPtr(ptempHwnd))
                Dim dlgTmp As New dlgSteelCap
                dlgTmp.IPROSteelEndCap = Me
                dlgTmp.Show(oWnd)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Entry point for dropping a rib; it uses the same licence check as the end-cap drop and then
    ''' hands over to PlaceSteelRib.
    ''' </summary>
    Public Sub OnDragDropCreateSteelRib(ByVal pDragDropHook As Object)
        'INIZIO LICENSE CHECKING

        Dim ipLic As New IPROMain.IPROLic
        Dim lValidUntil As Long
        Dim lToday As Long
        Dim bIsTimeCodeValid As Boolean

        Dim oApp As Object
        oApp = pDragDropHook.application
        Try
            m_cIZBaseApp = oApp.ZIronCADApp
        Catch ex As System.Exception
        End Try
        Try
            If m_cIZBaseApp Is Nothing Then m_cIZBaseApp = oApp.ZInovateApp
        Catch ex As System.Exception
        End Try
        If ipLic.IsIronCADAddinVersion() Then
            ipLic.SilentMode = False
            Select Case ipLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.IPROLIC_IRONCADADDIN_FROMIRONPRO_STEELS, IPROMain.IPROLic.LicenseAddinType.IPROLIC_IRONCADADDIN_FROMIRONPRO_DRILLPUNCHBEND
                    bIsTimeCodeValid = True
                Case Else
                    bIsTimeCodeValid = False
            End Select
        Else
            ipLic.SilentMode = False
            lValidUntil = ipLic.verifyLicense(GetAppFolder & "\" & "IronPROXT.lic", "", lToday)
            If lValidUntil - lToday <> 15061985 Then
                bIsTimeCodeValid = False
            Else
                bIsTimeCodeValid = True
            End If
        End If
        'FINE LICENSE CHECKING

        If bIsTimeCodeValid Then
            PlaceSteelRib(pDragDropHook, m_cIZBaseApp)
        End If
    End Sub
    ''' <summary>
    ''' What the rib drop does once the licence check has passed, as PlaceSteelEndCap with placement 1.
    ''' </summary>
    Friend Sub PlaceSteelRib(ByVal pDragDropHook As Object, ByVal cIZBaseApp As IZBaseApp)
        m_cIZBaseApp = cIZBaseApp
        'Main Obj
        Dim dblZElem As Double 'Coord. Partenza
        Dim dblZRef As Double ' Coordinate Picking
        Dim dblZRet As Double 'Coord. Arrivo

        m_objPage = pDragDropHook.page
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc
        'Test if dropped on a part
        If pDragDropHook.HitElement IsNot Nothing Then
            m_objSteelTShape = pDragDropHook.HitElement.Part(True)
            'test if dropped on an IPROSteel
            If (IsAnIronPROSteel(m_objSteelTShape.instanceshape)) Then
                ' get the steel profile
                m_cIZSteelElement = XFormTShapeToIZElement(m_cIZSceneDoc, pDragDropHook.HitElement.Part(True))
                ' get information about steel profile
                If GetSteelData(m_objSteelTShape.instanceshape) = False Then
                    Exit Sub
                End If
                ' Same steel types are rejected as on the cap drop, before anything is created.
                If m_iSteelType = 10 Or
                        m_iSteelType = 11 Or
                        m_iSteelType = 12 Or
                        m_iSteelType = 13 Or
                        m_iSteelType = 16 Then
                    Exit Sub
                End If
                ' get the drop point on the steel profile
                m_iPlacement = 1
                ' The connector setting is read here in the same way as for the cap.
                m_bCreateConnectors = Val(GetSetting("IronPROXT-Steels", "Steels", "CreateJTAttach", 1)) <> 0
                dblZRef = pDragDropHook.HitElement.PickPointZ
                ' get the default cap material

                m_strCapMaterial = m_strMatCode
                m_strCapFileMaterial = m_strFileMaterial
                ' get the profile attachment points
                Dim oBoundingBox As New IPROElementBoundingBox(m_cIZSteelElement)
                If oBoundingBox.CalculateBoundingBox(False) Then
                    dblZElem = oBoundingBox.BoundPoint1.Z
                    dblZRet = oBoundingBox.BoundPoint2.Z
                    m_dblSteelLength = oBoundingBox.DistZ
                End If
                ' The end choice works as for the cap, nearer end first and second end on a tie,
                ' so a rib is placed at a profile end as well.
                Dim dblStartZ As Double = dblZRet
                m_iEndFound = 1
                Dim DistBoundPStart As Double = Abs(dblZElem - dblZRef)
                Dim DistBoundPEnd As Double = Abs(dblZRet - dblZRef)
                If DistBoundPStart < DistBoundPEnd Then
                    dblStartZ = dblZElem
                    m_iEndFound = 0
                End If
                ' get the rotation of the m_cIZSteelElement
                Dim pDX, pDY, pDZ As Double
                Dim pZTransformOfChildSC As IZSceneElement = m_cIZSteelElement
                Dim oMatrix As IZMathMatrix = pZTransformOfChildSC.GetTransformToParent()
                oMatrix.GetTranslation(pDX, pDY, pDZ)
                ' get the start point of the runner
                Dim dblZStart As New ZMathPoint
                Dim pUnits As New IPROUnits(m_cIZSteelElement)
                Dim dZLenght As Double = pUnits.ConvertUnits(Nothing, dblStartZ, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                dblZStart.Z = dZLenght
                dblZStart.TransformBy(oMatrix)
                ' Built, oriented and positioned exactly as the cap drop does, after m_iPlacement
                ' was set to 1.
                CreatePart()
                Dim SeEndCap As IZSceneElement = m_cIZSteelCapElement
                SeEndCap.SetPositionTransform(oMatrix)
                Dim oCapMatrix As IZMathMatrix = SeEndCap.GetPositionTransform
                oCapMatrix.SetTranslation(dblZStart.X, dblZStart.Y, dblZStart.Z)
                SeEndCap.SetPositionTransform(oCapMatrix)
                ' lancia dlgSteelCap
                Dim ptempHwnd As Integer
                ptempHwnd = pDragDropHook.application.hwnd
                Dim oWnd As New Win32HWNDWrapper(New IntPtr(ptempHwnd))
                Dim dlgTmp As New dlgSteelCap
                dlgTmp.IPROSteelEndCap = Me
                dlgTmp.Show(oWnd)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Entry point for editing an existing cap. It finds the application and runs the same licence
    ''' check as the drop entry points, then works on the currently selected element.
    ''' </summary>
    Public Sub DblClick(ByVal objPart As Object, ByVal x As Long, ByVal Y As Long)
        'INIZIO LICENSE CHECKING

        Dim ipLic As New IPROMain.IPROLic
        Dim lValidUntil As Long
        Dim lToday As Long
        Dim bIsTimeCodeValid As Boolean

        Dim oApp As Object
        oApp = objPart.application
        Try
            m_cIZBaseApp = oApp.ZIronCADApp
        Catch ex As System.Exception
        End Try
        Try
            If m_cIZBaseApp Is Nothing Then m_cIZBaseApp = oApp.ZInovateApp
        Catch ex As System.Exception
        End Try
        If ipLic.IsIronCADAddinVersion() Then
            ipLic.SilentMode = False
            Select Case ipLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.IPROLIC_IRONCADADDIN_FROMIRONPRO_STEELS, IPROMain.IPROLic.LicenseAddinType.IPROLIC_IRONCADADDIN_FROMIRONPRO_DRILLPUNCHBEND
                    bIsTimeCodeValid = True
                Case Else
                    bIsTimeCodeValid = False
            End Select
        Else
            ipLic.SilentMode = False
            lValidUntil = ipLic.verifyLicense(GetAppFolder & "\" & "IronPROXT.lic", "", lToday)
            If lValidUntil - lToday <> 15061985 Then
                bIsTimeCodeValid = False
            Else
                bIsTimeCodeValid = True
            End If
        End If
        'FINE LICENSE CHECKING

        m_objSteelCapShape = objPart
        ' The page comes from the application's active page, because no drop hook exists on this
        ' path.
        m_objPage = m_objSteelCapShape.application.activepage
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc
        ' taking the steel cap to modify from the active selection 
        Try
            ' The first selected element is taken as the cap. Errors while reading the selection
            ' are swallowed, and with no selection the field keeps what it held, which is Nothing
            ' for a new instance.
            Dim SelMgr As IZSelectionMgr = m_cIZSceneDoc.SelectionMgr
            Dim selEls As Object = SelMgr.GetSelectedElements
            If selEls IsNot Nothing Then
                If selEls.length > 0 Then
                    m_cIZSteelCapElement = selEls(0)
                End If
            End If
        Catch ex As System.Exception
        End Try
        ' The Do block runs its body once; Exit Do and Exit Sub are the only ways out.
        Do
            If m_cIZSteelCapElement IsNot Nothing Then
                ' A False from GetData or GetBOMInformation ends the edit before the dialog opens.
                If Not GetData() Then Exit Sub
                ' take the possible connectors
                Dim oConnMgr As IZConnectorMgr = m_cIZSteelCapElement
                ' Existing connectors turn the connector option on. With none, the flag is left as
                ' it was rather than cleared.
                Dim lConnCount As Integer = oConnMgr.GetConnectorsCount()
                If lConnCount > 0 Then
                    m_bCreateConnectors = True
                End If
                If Not GetBOMInformation() Then Exit Sub
                Dim ptempHwnd As Integer
                ptempHwnd = m_objSteelCapShape.application.hwnd
                Dim oWnd As New Win32HWNDWrapper(New IntPtr(ptempHwnd))
                Dim dlgTmp As New dlgSteelCap
                dlgTmp.IPROSteelEndCap = Me
                ' OnEdit is set before Show so that the dialog starts in edit mode on the existing
                ' cap.
                dlgTmp.OnEdit = True
                dlgTmp.Show(oWnd)
            End If
            Exit Do
        Loop
    End Sub
    ''' <summary>
    ''' IronCAD calls PreUpdate and Update on the cap's add-on (SetShapeBehavior routes them here).
    ''' The cap keeps its geometry until the dialog rebuilds it, so there is nothing to do.
    ''' </summary>
    Public Sub PreUpdate(ByVal objShape As Object)
    End Sub
    ''' <summary>
    ''' Left empty like PreUpdate.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
    End Sub
#End Region 'METODI DRAGDROP
    ''' <summary>
    ''' Brings the cap's attach points in line with m_bCreateConnectors: it creates them when the
    ''' flag is on and removes them when it is off.
    ''' </summary>
    Public Sub UpdateConnectorState()
        If m_bCreateConnectors Then
            CreateAttachPoint()
            ' Only the drop paths set m_cIZSteelElement; when it is still Nothing, the attach
            ' point is made but is not connected to a steel.
            If m_cIZSteelElement IsNot Nothing Then
                ConnectToSteelAttachPnt()
            End If
        Else
            RemoveAttachPoint()
        End If
    End Sub
    ''' <summary>
    ''' Removes the cap from the scene and forgets it, then refreshes the page; m_objPage must
    ''' already be set by a drop or DblClick.
    ''' </summary>
    Public Sub DeleteSteelCapElement()
        If m_cIZSteelCapElement IsNot Nothing Then
            Try
                Try
                    ' A failure to remove is swallowed, so the field below is cleared even if the
                    ' element is still in the scene.
                    m_cIZSteelCapElement.RemoveEx(False)
                Catch ex As System.Exception
                End Try
                ' From here on SteelEndCapElement returns Nothing, and a second call skips the
                ' removal.
                m_cIZSteelCapElement = Nothing
            Catch ex As System.Exception
            End Try
        End If
        ' Runs even when there was no cap, so the page is refreshed in every case.
        m_objPage.update()
    End Sub
End Class
