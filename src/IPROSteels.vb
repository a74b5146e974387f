' Represents one steel profile part in an IronCAD scene and carries its library, BOM, cut and
' connector settings between the scene and the dlgSteels dialog. A drop runs DropHook and
' PlaceDroppedSteel, which build a Placement and open the dialog in insert mode. Create adds a
' compound shape at a Placement, and CreateInPart builds its geometry from the library data file
' and ties the shape to this class through CLASS_ID. DblClick reloads an existing part and opens
' the same dialog in edit mode. PreUpdate re-reads the data and, when the length has changed,
' pushes it into the size box, the BOM and the connectors. All of these paths work through the
' shared m_objShapePart and m_cIZElement, which the entry points reassign from the shape they are
' given.
Option Strict Off
Option Explicit On
Imports ICAOCommon
Imports ICAOCommon.UnitUtils

Imports System.Math

Imports interop.ICApiIronCAD

Imports Infragistics.Win
Imports System.Windows.Forms

Imports IPROMain
Imports IPROMain.IPROLic
Imports IPROGetICOpenDialogs

<System.Runtime.InteropServices.Guid("30CA9B16-C04C-11D4-8586-00E08110F9CF")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ProgId("Profilati.IPROSteels")>
Partial Public Class IPROSteels

    'INTERNAL PART DATA
    Dim m_iSteelType As SteelTypes 'Tipology
    ''' <summary>
    ''' Unique component id. Create generates one only while it is still 0, so a value already set
    ''' through CompUniqueID is kept.
    ''' </summary>
    Dim m_lngCompID As Long
    Dim m_dblL As Double 'LENGTH
    Dim m_dblS As Double 'THEKNESS
    ''' <summary>
    ''' Number of decimals used to round m_dblL in CreateInPart and PreUpdate. A negative value
    ''' leaves the length unrounded.
    ''' </summary>
    Dim m_iNumOfDecimals As Integer 'NUMBER OF DECIMAL IN LEN FORMATTING
    'Profile Cut
    Dim m_dStartTaperAngle As Double
    Dim m_iStartTaperOrientation As Integer
    Dim m_dEndTaperAngle As Double
    Dim m_iEndTaperOrientation As Integer

    'Commom to all Part data
    'LIBRARY data
    Dim m_iIDNorma As Integer
    Dim m_strUserNormative As String
    Dim m_strNorma As String
    Dim m_strNormDescr As String
    Dim m_strCodice As String
    Dim m_strMatCode As String
    Dim m_strDataFile As String
    Dim m_strFileMaterial As String
    Dim m_strDesCode As String
    ''' <summary>
    ''' Filled by CreateInPart with the trimmed last field of the component's library record.
    ''' </summary>
    Dim m_strPNData As String
    'BOM Info
    Dim m_strPartNumber As String
    Dim m_strDescription As String
    Dim m_bAddToBOM As Boolean
    Dim m_bUsePNPrefix As Boolean
    Dim m_strPNPrefix As String
    Dim m_iAutoPartNumber As Integer
    Dim m_iPartNameMode As Integer
    Dim m_strUserNamePrefix As String
    Dim m_bAddUserNamePrefix As Boolean
    Dim m_tDCustoms() As tCustomData
    ''' <summary>
    ''' The fields of the library record that begin with "#", with every "#" removed. The array is
    ''' rebuilt from empty on each CreateInPart.
    ''' </summary>
    Dim m_strCustomDataComp() As String

    ''' <summary>
    ''' Only a positive value is ever stored through Density. Create writes it to the part's mass
    ''' density multiplied by 1000.
    ''' </summary>
    Dim m_dblDensity As Double

    Dim m_strTexture As String

    'EFFECTIVE PART DATA
    Dim m_bCreateConnectors As Boolean
    Dim m_bCreateStartCut As Boolean
    Dim m_bCreateEndCut As Boolean
    ''' <summary>
    ''' Cut tolerance. When GetCutTollerance gives 0, the constructors fall back to the value stored
    ''' in the registry, which defaults to 3.
    ''' </summary>
    Dim m_dblCutToll As Double
    Dim m_dblDistStartCut As Double
    Dim m_dblDistEndCut As Double

    ''' <summary>
    ''' The scene shape this object works on. m_cIZElement is the element view of the same shape,
    ''' and the two must be kept in step.
    ''' </summary>
    Dim m_objShapePart As Object 'SHAPE OF PART
    Dim m_cIZElement As IZElement
    Dim m_dblPerimeter As Double

    Dim m_iUnit As UnitUtils.ICUnit

    'Ironcad CLASS ID
    Const CLASS_ID = "{30CA9B16-C04C-11D4-8586-00E08110F9CF}"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads an existing part from its shape. GetData runs before the shape is stored, and
    ''' getTaperReshapeInfo runs after, because it reads m_objShapePart. The element is derived from
    ''' the shape only if it is still Nothing after these reads.
    ''' </summary>
    Public Sub New(ByVal objShapePart As Object)
        GetData(objShapePart)
        m_objShapePart = objShapePart
        getTaperReshapeInfo(m_objShapePart)
        GetBOMInformation()
        If (m_cIZElement Is Nothing) Then
            m_cIZElement = XformShapeToIZElement(m_objShapePart)
        End If
        'DEFAULT CREATE CONNECTORS
        Dim cIPart As IZConnectorMgr
        cIPart = m_cIZElement
        ' Connectors are only ever switched on here, when the element has two or more. With fewer,
        ' the flag keeps its prior value, which is False on a new object.
        If cIPart.GetConnectorsCount >= 2 Then m_bCreateConnectors = True
        m_bCreateEndCut = False
        ' Index 1 is tested for the end cut and index 0 for the start cut. Each flag is True only
        ' when GetEndCut finds that cut.
        If GetEndCut(1) IsNot Nothing Then m_bCreateEndCut = True
        m_bCreateStartCut = False
        If GetEndCut(0) IsNot Nothing Then m_bCreateStartCut = True
        m_dblCutToll = GetCutTollerance()
        ' Val reads the registry string up to the first character it can't parse. So "3" gives 3,
        ' and a value that can't be parsed at all gives 0.
        If m_dblCutToll = 0 Then m_dblCutToll = Val(GetSetting(appName:="IronPROXT-Steels", Section:="Steels", key:="CutTollerance", Default:="3"))


    End Sub

    ''' <summary>
    ''' Takes the element from the caller and stores it before any data is read, so no derivation
    ''' from the shape happens here. The connector, cut and tolerance defaults then follow the same
    ''' rules as the single-argument constructor.
    ''' </summary>
    Public Sub New(ByVal cIZElement As IZElement, ByVal objShapePart As Object)
        m_cIZElement = cIZElement
        GetData(objShapePart)
        m_objShapePart = objShapePart
        getTaperReshapeInfo(m_objShapePart)
        GetBOMInformation()

        'DEFAULT CREATE CONNECTORS
        Dim cIPart As IZConnectorMgr
        cIPart = m_cIZElement
        If cIPart.GetConnectorsCount >= 2 Then m_bCreateConnectors = True
        m_bCreateEndCut = False
        If GetEndCut(1) IsNot Nothing Then m_bCreateEndCut = True
        m_bCreateStartCut = False
        If GetEndCut(0) IsNot Nothing Then m_bCreateStartCut = True
        m_dblCutToll = GetCutTollerance()
        If m_dblCutToll = 0 Then m_dblCutToll = Val(GetSetting(appName:="IronPROXT-Steels", Section:="Steels", key:="CutTollerance", Default:="3"))

    End Sub

    Public Property Texture() As String
        Get
            Return m_strTexture
        End Get
        Set(ByVal strTexture As String)
            m_strTexture = strTexture
        End Set
    End Property

    Public Property UnitOfMeasure() As ICUnit
        Get
            Return m_iUnit
        End Get
        Set(ByVal iUnit As ICUnit)
            m_iUnit = iUnit
        End Set
    End Property

    Public Property CutTollerance() As Double
        Get
            Return m_dblCutToll
        End Get
        Set(ByVal dblTollerance As Double)
            m_dblCutToll = dblTollerance
        End Set
    End Property

    Public Property CreateStartCut() As Boolean
        Get
            Return m_bCreateStartCut
        End Get
        Set(ByVal bCreate As Boolean)
            m_bCreateStartCut = bCreate
        End Set
    End Property

    Public Property CreateEndCut() As Boolean
        Get
            Return m_bCreateEndCut
        End Get
        Set(ByVal bCreate As Boolean)
            m_bCreateEndCut = bCreate
        End Set
    End Property

    Public Property CreateConnectors() As Boolean
        Get
            Return m_bCreateConnectors
        End Get
        Set(ByVal bCreate As Boolean)
            m_bCreateConnectors = bCreate
        End Set
    End Property

    ''' <summary>
    ''' Each J property builds a new JPoint from the current shape on every read. Nothing is cached,
    ''' so the matrices reflect the shape as it is at the time of the call.
    ''' </summary>
    ReadOnly Property JAttachPoint() As JPoint
        Get
            Dim jSteel As New JPoint(m_objShapePart)
            Return jSteel
        End Get
    End Property

    ReadOnly Property JStartMatrix() As ICMatrix4d
        Get
            Dim jSteel As New JPoint(m_objShapePart)
            Return jSteel.StartMatrix
        End Get
    End Property

    ReadOnly Property JStartLocMatrix() As ICMatrix4d
        Get
            Dim jSteel As New JPoint(m_objShapePart)
            Return jSteel.LocalStartMatrix
        End Get
    End Property

    ReadOnly Property JEndMatrix() As ICMatrix4d
        Get
            Dim jSteel As New JPoint(m_objShapePart)
            Return jSteel.EndMatrix
        End Get
    End Property

    ReadOnly Property JEndLocMatrix() As ICMatrix4d
        Get
            Dim jSteel As New JPoint(m_objShapePart)
            Return jSteel.LocalEndMatrix
        End Get
    End Property

    Public Property PartNameMode() As Integer
        Get
            Return m_iPartNameMode
        End Get
        Set(ByVal Value As Integer)
            m_iPartNameMode = Value
        End Set
    End Property

    Public Property StartTaperAngle() As Double
        Get
            Return m_dStartTaperAngle
        End Get
        Set(ByVal Value As Double)
            m_dStartTaperAngle = Value
        End Set
    End Property

    Public Property EndTaperAngle() As Double
        Get
            Return m_dEndTaperAngle
        End Get
        Set(ByVal Value As Double)
            m_dEndTaperAngle = Value
        End Set
    End Property

    Public Property StartTaperOrientation() As Integer
        Get
            Return m_iStartTaperOrientation
        End Get
        Set(ByVal Value As Integer)
            m_iStartTaperOrientation = Value
        End Set
    End Property

    Public Property EndTaperOrientation() As Integer
        Get
            Return m_iEndTaperOrientation
        End Get
        Set(ByVal Value As Integer)
            m_iEndTaperOrientation = Value
        End Set
    End Property

    Public ReadOnly Property ShapePart() As Object
        Get
            Return m_objShapePart
        End Get
    End Property

    Public ReadOnly Property IZElementPart() As Object
        Get
            Return m_cIZElement
        End Get
    End Property

    Public Property CompUniqueID() As Long
        Get
            Return m_lngCompID
        End Get
        Set(ByVal Value As Long)
            m_lngCompID = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the SteelTypes field as an Integer. With Option Strict Off, the conversion is
    ''' implicit in both directions.
    ''' </summary>
    Public Property IDTypeComponent() As Integer
        Get
            Return m_iSteelType
        End Get
        Set(ByVal Value As Integer)
            m_iSteelType = Value
        End Set
    End Property

    Public Property Length() As Double
        Get
            Return m_dblL
        End Get
        Set(ByVal Value As Double)
            m_dblL = Value
        End Set
    End Property

    Public Property Thickness() As Double
        Get
            Return m_dblS
        End Get
        Set(ByVal Value As Double)
            m_dblS = Value
        End Set
    End Property

    Public Property IDNormativa() As Integer
        Get
            Return m_iIDNorma
        End Get
        Set(ByVal Value As Integer)
            m_iIDNorma = Value
        End Set
    End Property

    Public Property UserNormative() As String
        Get
            Return m_strUserNormative
        End Get
        Set(ByVal strUserNormative As String)
            m_strUserNormative = strUserNormative
        End Set
    End Property

    Public Property Normative() As String
        Get
            Return m_strNorma
        End Get
        Set(ByVal strNorma As String)
            m_strNorma = strNorma
        End Set
    End Property

    Public Property NormativeDescription() As String
        Get
            Return m_strNormDescr
        End Get
        Set(ByVal strNormDescr As String)
            m_strNormDescr = strNormDescr
        End Set
    End Property

    Public Property Code() As String
        Get
            Return m_strCodice
        End Get
        Set(ByVal strCodice As String)
            m_strCodice = strCodice
        End Set
    End Property

    Public Property Material() As String
        Get
            Return m_strMatCode
        End Get
        Set(ByVal strMatCode As String)
            m_strMatCode = strMatCode
        End Set
    End Property

    Public Property FileData() As String
        Get
            Return m_strDataFile
        End Get
        Set(ByVal strDataFile As String)
            m_strDataFile = strDataFile
        End Set
    End Property

    Public Property FileMaterial() As String
        Get
            Return m_strFileMaterial
        End Get
        Set(ByVal strFileMaterial As String)
            m_strFileMaterial = strFileMaterial
        End Set
    End Property

    Public Property PartNumber() As String
        Get
            Return m_strPartNumber
        End Get
        Set(ByVal strPartNumber As String)
            m_strPartNumber = strPartNumber
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_strDescription
        End Get
        Set(ByVal strDescription As String)
            m_strDescription = strDescription
        End Set
    End Property

    Public Property AddToBOM() As Boolean
        Get
            Return m_bAddToBOM
        End Get
        Set(ByVal bAddToBOM As Boolean)
            m_bAddToBOM = bAddToBOM
        End Set
    End Property

    Public Property AddPrefixTOPartNumber() As Boolean
        Get
            Return m_bUsePNPrefix
        End Get
        Set(ByVal bUsePNPrefix As Boolean)
            m_bUsePNPrefix = bUsePNPrefix
        End Set
    End Property

    Public Property PrefixPartNumber() As String
        Get
            Return m_strPNPrefix
        End Get
        Set(ByVal strPNPrefix As String)
            m_strPNPrefix = strPNPrefix
        End Set
    End Property

    Public Property AddPrefixTOUserName() As Boolean
        Get
            Return m_bAddUserNamePrefix
        End Get
        Set(ByVal bUseNamePrefix As Boolean)
            m_bAddUserNamePrefix = bUseNamePrefix
        End Set
    End Property

    Public Property PrefixUserName() As String
        Get
            Return m_strUserNamePrefix
        End Get
        Set(ByVal strUserNamePrefix As String)
            m_strUserNamePrefix = strUserNamePrefix
        End Set
    End Property


    Public Property PartNumberAuto() As Integer
        Get
            Return m_iAutoPartNumber
        End Get
        Set(ByVal iAutoPN As Integer)
            m_iAutoPartNumber = iAutoPN
        End Set
    End Property

    Public Property CustomData() As tCustomData()
        Get
            Return m_tDCustoms
        End Get
        Set(ByVal tDCustoms As tCustomData())
            m_tDCustoms = tDCustoms
        End Set
    End Property

    Public Property NumOfDecimalInLen() As Integer
        Get
            Return m_iNumOfDecimals
        End Get
        Set(ByVal iNumOfDecimals As Integer)
            m_iNumOfDecimals = iNumOfDecimals
        End Set
    End Property

    Public Property Density() As Double
        Get
            Return m_dblDensity
        End Get
        Set(ByVal dblDensity As Double)
            ' Zero and negative values are ignored, and the previous density stays.
            If dblDensity > 0 Then
                m_dblDensity = dblDensity
            End If
        End Set
    End Property

    ''' <summary>
    ''' Refreshes a shape. A shape with an empty name is updated at once and is not stored.
    ''' Otherwise it becomes the current shape and is updated with its update event disabled. The
    ''' Finally block re-enables the event even if Update throws, and the outer Catch swallows any
    ''' exception.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
        Try
            If objShape.name = "" Then
                objShape.Update()
                Exit Sub
            End If
            m_objShapePart = objShape
            DisableUpdateEvent(objShape)
            Try
                objShape.Update()
            Finally
                EnableUpdateEvent(objShape)
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Derives the element from the given shape and stops if there is none. It then checks the
    ''' licence without prompting. Only with a valid licence does it reload the data and BOM and
    ''' propagate a changed length.
    ''' </summary>
    Public Sub PreUpdate(ByVal objShape As Object)
        m_cIZElement = XformShapeToIZElement(objShape)
        If m_cIZElement Is Nothing Then Exit Sub

        Dim lic As New IPROLic
        Dim lValue As Long
        Dim sx As Long
        Dim _IsValidLicense As Boolean
        Dim objApp As Object
        Dim ipro_IronCADApp As IZBaseApp

        lValue = 0
        sx = 0
        _IsValidLicense = False
        ' The host application is read first as ZIronCADApp and, if that fails or gives Nothing,
        ' as ZInovateApp. Errors from either property are ignored.
        objApp = objShape.application
        Try
            ipro_IronCADApp = objApp.ZIronCADApp
        Catch ex As Exception

        End Try
        Try
            If ipro_IronCADApp Is Nothing Then
                ipro_IronCADApp = objApp.ZInovateApp
            End If
        Catch ex As Exception

        End Try

        ' In the add-in build, both IRONCADADDIN and ICADDINVALID count as valid. Any other result
        ' leaves the licence invalid.
        If lic.IsIronCADAddinVersion Then
            lic.SilentMode = True
            Select Case lic.VerifyIronCADAddInLicense(ipro_IronCADApp)
                Case IPROLic.LicenseAddinType.IRONCADADDIN
                    _IsValidLicense = True

                Case IPROLic.LicenseAddinType.ICADDINVALID
                    _IsValidLicense = True
            End Select
        Else
            lic.SilentMode = True
            ' Outside the add-in build, the licence file in the application folder is checked. The
            ' licence is valid only when the returned value minus sx equals the fixed constant.
            lValue = lic.verifyLicense(GetAppFolder() & "\IronPROXT.lic", "", sx)
            If lValue - sx = 15061985 Then
                _IsValidLicense = True
            Else
                _IsValidLicense = False
            End If
        End If

        If _IsValidLicense Then
            m_objShapePart = objShape
            If GetData(objShape) Then

                If GetBOMInformation() Then
                    SetAttributes()
                    Dim cIZSceneDoc As IZSceneDoc
                    Dim objPage, objShapeSteel As Object
                    Dim dblLen As Double
                    cIZSceneDoc = m_cIZElement.OwningDoc

                    Try
                    Catch ex As Exception

                    End Try

                    ' The size box component of the steel shape holds the height variable that
                    ' drives the length.
                    objShapeSteel = GetIShapeSteel()
                    objPage = objShapeSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
                    ' The length previously recorded in the custom data is the reference for
                    ' deciding whether the length has changed.
                    dblLen = getPreviousLenInCustomData()
                    ' Math.Round rounds half to even by default. With 1 decimal, 1234.56 becomes
                    ' 1234.6 and 2.25 becomes 2.2.
                    If m_iNumOfDecimals >= 0 Then
                        m_dblL = Math.Round(m_dblL, m_iNumOfDecimals)
                    End If

                    ' Both thresholds are 0.1 mm converted to scene units. In a millimetre scene,
                    ' a previous length of 1000 against a new one of 1000.05 differs by only 0.05,
                    ' so nothing is written. A new length of 1000.2 passes, because it also
                    ' exceeds 0.1.
                    If Math.Abs(dblLen - m_dblL) > ConvertMMtoScene(m_objShapePart.page, 0.1) And m_dblL > ConvertMMtoScene(m_objShapePart.page, 0.1) Then

                        ' The height is written only when no expression drives it. A length bound
                        ' to an expression is left to that expression.
                        If objPage.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Expression = "" Then
                            objPage.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value = m_dblL
                        End If

                        ' The BOM and the connectors are refreshed before the shape itself is
                        ' updated.
                        setBOMInformations(m_objShapePart)

                        UpdateConnectors()

                        m_objShapePart.update()
                        ' The length is saved with any comma replaced by a dot. A locale that
                        ' formats it as 1234,5 therefore stores 1234.5.
                        SaveSetting(appName:="IronPROXT-Steels", Section:="Steels", key:="Length", setting:=m_dblL.ToString.Replace(",", "."))

                    End If
                    Try

                    Catch ex As Exception
                    End Try
                End If

            End If


        End If

    End Sub

        ''' <summary>
        ''' Opens dlgSteels in edit mode on a double-clicked part. It returns at once while any
        ''' add-in dialog of the host process is open. Otherwise the licence is checked with prompts
        ''' allowed. The dialog opens even when the licence is invalid and is told so through
        ''' LicenseExpired.
        ''' </summary>
        Public Sub DblClick(ByVal objPart As Object, ByVal x As Long, ByVal Y As Long)
        Dim lic As New IPROLic
        Dim lValue As Long
        Dim sx As Long
        Dim _IsValidLicense As Boolean
        Dim objApp As Object
        Dim ipro_IronCADApp As IZBaseApp
        Dim handle As Integer
        Dim checkCOM As GetICOpenWindows


        lValue = 0
        sx = 0
        _IsValidLicense = False

        objApp = objPart.application

        Try
            ipro_IronCADApp = objApp.ZIronCADApp
        Catch ex As Exception

        End Try
        Try
            If ipro_IronCADApp Is Nothing Then
                ipro_IronCADApp = objApp.ZInovateApp
            End If
        Catch ex As Exception

        End Try
        ' The host's process id selects whose open dialogs AreAllDialogsClosed inspects.
        handle = ipro_IronCADApp.GetProcessID
        checkCOM = New IPROGetICOpenDialogs.GetICOpenWindows
        If checkCOM.AreAllDialogsClosed(handle) = False Then Exit Sub
        ' the verify of addin whene run inside ironcad now work with request as insert of steel is done
        'inside IronXT standalone that need key data
        If lic.IsIronCADAddinVersion Then
            lic.SilentMode = False
            Select Case lic.VerifyIronCADAddInLicense(ipro_IronCADApp)
                Case IPROLic.LicenseAddinType.IRONCADADDIN
                    _IsValidLicense = True ' not modify in ironcad

                Case IPROLic.LicenseAddinType.ICADDINVALID
                    _IsValidLicense = True
            End Select

        Else
            lic.SilentMode = False
            lValue = lic.verifyLicense(GetAppFolder() & "\IronPROXT.lic", "", sx)
            If lValue - sx = 15061985 Then
                _IsValidLicense = True
            Else
                _IsValidLicense = False
            End If
        End If

        ' The clicked part becomes the current shape before GetData and GetBOMInformation read
        ' from this object.
        m_objShapePart = objPart

        If GetData(objPart) Then
            If GetBOMInformation() Then

                If m_cIZElement Is Nothing Then
                    m_cIZElement = XformShapeToIZElement(m_objShapePart)
                End If
                'DEFAULT CREATE CONNECTORS
                Dim cIPart As IZConnectorMgr
                cIPart = m_cIZElement
                ' As in the constructors, connectors are only switched on and both cut flags are
                ' recomputed. The tolerance is read, but unlike the constructors, a zero value is
                ' kept with no registry fallback.
                If cIPart.GetConnectorsCount >= 2 Then m_bCreateConnectors = True
                m_bCreateEndCut = False
                If GetEndCut(1) IsNot Nothing Then m_bCreateEndCut = True
                m_bCreateStartCut = False
                If GetEndCut(0) IsNot Nothing Then m_bCreateStartCut = True
                m_dblCutToll = GetCutTollerance()

                Dim win As Win32HWNDWrapper
                Dim dlg As New dlgSteels
                objApp = objPart.application
                ' The host window handle is narrowed with CInt, wrapped, and passed to Show as the
                ' dialog's owner.
                win = New Win32HWNDWrapper(CType(CInt(objApp.hwnd), IntPtr))

                dlg.LicenseExpired = Not _IsValidLicense
                dlg.OnEdit = True
                ' The dialog edits this object and the clicked part directly, rather than copies
                ' of them.
                dlg.ComponentToEdit = Me
                dlg.PartToEdit = objPart
                dlg.ICPage = objPart.page
                dlg.Show(win)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles the drop of the steel catalogue item. The licence is computed as in DblClick and the
    ''' dialog opens in insert mode either way, told the result as LicenseExpired.
    ''' </summary>
    Public Sub DropHook(ByVal objShape As Object, ByVal pDragDropHook As Object)
        Dim lic As New IPROLic
        Dim lValue As Long
        Dim sx As Long
        Dim _IsValidLicense As Boolean
        Dim objApp As Object
        Dim ipro_IronCADApp As IZBaseApp = Nothing

        lValue = 0
        sx = 0
        _IsValidLicense = False

        ' The application is taken from the drag-drop hook, not from the dropped shape.
        objApp = pDragDropHook.application
        Try
            ipro_IronCADApp = objApp.ZIronCADApp
        Catch ex As Exception

        End Try
        Try
            If ipro_IronCADApp Is Nothing Then
                ipro_IronCADApp = objApp.ZInovateApp
            End If
        Catch ex As Exception

        End Try
        ' While another dialog of the add-in is open the drop is refused and the dropped shape goes.
        Dim checkCOM As New IPROGetICOpenDialogs.GetICOpenWindows
        If checkCOM.AreAllDialogsClosed(ipro_IronCADApp.GetProcessID) = False Then
            Dim cSceneTool As New ICAOCommon.SceneUtils
            cSceneTool.DeleteShape(objShape)
            Exit Sub
        End If

        If lic.IsIronCADAddinVersion Then
            lic.SilentMode = False
            Select Case lic.VerifyIronCADAddInLicense(ipro_IronCADApp)
                Case IPROLic.LicenseAddinType.IRONCADADDIN
                    _IsValidLicense = True
                Case IPROLic.LicenseAddinType.ICADDINVALID
                    _IsValidLicense = True
            End Select
        Else
            lic.SilentMode = False
            lValue = lic.verifyLicense(GetAppFolder() & "\IronPROXT.lic", "", sx)
            If lValue - sx = 15061985 Then
                _IsValidLicense = True
            Else
                _IsValidLicense = False
            End If
        End If

        ' Placement runs whatever the licence result is; only the flag passed on to the dialog
        ' differs.
        PlaceDroppedSteel(objShape, pDragDropHook, Not _IsValidLicense)
    End Sub

    ''' <summary>
    ''' The rest of the drop: the dropped shape gives the parent and the place of the new steel and
    ''' is removed; the steel under the pick point, when it is one, is what the new one attaches to
    ''' (its start or end when the pick is within a third of the length from it); a wire gives the
    ''' edge the steel lies on. Then dlgSteels opens in insert mode, and its first update creates the
    ''' part with Create.
    ''' </summary>
    Public Sub PlaceDroppedSteel(ByVal objShape As Object, ByVal pDragDropHook As Object, ByVal bLicenseExpired As Boolean)
        Dim cPlacement As New Placement
        Dim cSceneTool As New ICAOCommon.SceneUtils
        Dim dX As Double, dY As Double, dZ As Double, dAngle As Double
        Dim objPage As Object = pDragDropHook.page

        ' When the dropped shape has no parent, the new steel goes under the page's shape.
        cPlacement.Parent = cSceneTool.GetShapeParent(objShape)
        If cPlacement.Parent Is Nothing Then cPlacement.Parent = objPage.shape
        ' Position and rotation come from the dropped shape, so they must be read before
        ' DeleteShape removes it.
        GetShapePosition(objShape, dX, dY, dZ)
        cPlacement.VecPosition.SetPosition(dX, dY, dZ)
        GetShapeRotation(objShape, dX, dY, dZ, dAngle)
        cPlacement.VecRotation.SetPosition(dX, dY, dZ)
        cPlacement.AngleRotation = dAngle
        cSceneTool.DeleteShape(objShape)

        If Not pDragDropHook.HitElement Is Nothing Then
            ' The hit part is judged through its instance shape. A steel of this class becomes the
            ' attachment target, and a wire or profile becomes the path the steel follows.
            Dim objTShape As Object = pDragDropHook.HitElement.Part(True)
            Dim cIZHit As IZElement = XformShapeToIZElement(objTShape.instanceshape)
            If isIPROSteel(objTShape.instanceshape) Then
                cPlacement.TShapeOverDrop = objTShape
                cPlacement.IZElementOverDrop = cIZHit
                ' As the caps find the nearer end: the pick Z against the steel's own box.
                Dim cBox As New IPROElementBoundingBox(cIZHit)
                If cBox.CalculateBoundingBox(False) Then
                    Dim dPickZ As Double = pDragDropHook.HitElement.PickPointZ
                    ' The start is tested first. For a box from Z 0 to 900, a third is 300. A pick
                    ' at 200 attaches to the start, a pick at 750 attaches to the end, and a pick
                    ' at 450 attaches to neither, so no attach flags are set.
                    If Abs(dPickZ - cBox.BoundPoint1.Z) < cBox.DistZ / 3 Then
                        cPlacement.AttachedToStart = True
                        cPlacement.LandingAttachPointIndex = 1
                        cPlacement.OverDropAttachPointIndex = 0
                    ElseIf Abs(dPickZ - cBox.BoundPoint2.Z) < cBox.DistZ / 3 Then
                        cPlacement.AttachedToEnd = True
                        cPlacement.LandingAttachPointIndex = 0
                        cPlacement.OverDropAttachPointIndex = 1
                    End If
                End If
            ElseIf cIZHit.Type = eZElementType.Z_ELEMENT_WIRE Or cIZHit.Type = eZElementType.Z_ELEMENT_WIRE_PART Or cIZHit.Type = eZElementType.Z_ELEMENT_PROFILE Or cIZHit.Type = eZElementType.Z_ELEMENT_PROFILE_PART Then
                Dim cIZWire As IZWire = cIZHit
                cPlacement.WireElement = cIZHit
                ' The edge hit, by its id among the wire's curves; the first edge otherwise.
                Dim objIds As Object = cIZWire.GetCurveIds()
                ' Only an edge hit selects by id. If several ids matched, the last one would set
                ' the index.
                If pDragDropHook.HitElementType = IronCADCOMInterop.EyeHitElementTypes.triElementHitTypeEdge Then
                    For i As Integer = 0 To objIds.Length - 1
                        If objIds(i) = pDragDropHook.HitElement.PersID Then cPlacement.WireIndex = i
                    Next
                End If
                ' The steel starts at the start of that edge and runs along it (wire parent space).
                Dim cEdges As IZArray = cIZWire.GetBody(True).GetEdges
                Dim cCurve As IZEdgeCurve = Nothing
                Dim dStart As Double, dEnd As Double, dLen As Double
                Dim cIZPnt As IZMathPoint = Nothing, cIZDir As IZMathVector = Nothing, cIZY As IZMathVector = Nothing
                cEdges.Get(cPlacement.WireIndex, cCurve)
                ' The length is measured over the edge's whole parameter range, and the point and
                ' direction are taken at its start parameter.
                cCurve.GetParameterRange(dStart, dEnd)
                cCurve.GetLength(dStart, dEnd, dLen)
                cCurve.Evaluate(dStart, cIZPnt, cIZDir, cIZY)
                ' The point and the direction are moved from wire space into the wire's parent
                ' space, the same space the placement uses.
                Dim cIZWireToParent As IZMathMatrix = CType(cIZHit, IZSceneElement).GetTransformToParent
                cIZPnt.TransformBy(cIZWireToParent)
                cIZDir.TransformBy(cIZWireToParent)
                ' Normalizing gives a unit direction, which the component tests and Acos below
                ' rely on.
                cIZDir.NormalizeSelf()
                Dim cUnits As New UnitUtils
                ' The edge length and the start point are converted from system length units to
                ' page units, the units the placement holds.
                cPlacement.WireLength = cUnits.ConvertUnits(objPage, dLen, ICUnit.UNIT_SYSTEM_LENGTH_UNITS, ICUnit.UNIT_PAGEUNITS)
                cPlacement.VecPosition.SetPosition(cUnits.ConvertUnits(objPage, cIZPnt.X, ICUnit.UNIT_SYSTEM_LENGTH_UNITS, ICUnit.UNIT_PAGEUNITS), _
                                                   cUnits.ConvertUnits(objPage, cIZPnt.Y, ICUnit.UNIT_SYSTEM_LENGTH_UNITS, ICUnit.UNIT_PAGEUNITS), _
                                                   cUnits.ConvertUnits(objPage, cIZPnt.Z, ICUnit.UNIT_SYSTEM_LENGTH_UNITS, ICUnit.UNIT_PAGEUNITS))
                ' The rotation takes the profile axis Z onto the edge: about Z x dir, by the angle between them.
                If Abs(cIZDir.X) + Abs(cIZDir.Y) < 0.000001 Then
                    ' For a direction of (0,0,1), the rotation is 0 degrees about X. For (0,0,-1),
                    ' it is 180 degrees about X, which reverses Z. The cross product would be zero
                    ' in both cases, so a fixed axis is used instead.
                    cPlacement.VecRotation.SetPosition(1, 0, 0)
                    cPlacement.AngleRotation = If(cIZDir.Z < 0, 180, 0)
                Else
                    cPlacement.VecRotation.SetPosition(-cIZDir.Y, cIZDir.X, 0)
                    ' For a direction of (1,0,0), the axis is (0,1,0) and the angle is Acos(0),
                    ' which is 90 degrees. Clamping keeps Acos inside its domain when rounding
                    ' pushes Z slightly beyond 1 or -1.
                    cPlacement.AngleRotation = Acos(Max(-1, Min(1, cIZDir.Z))) * 180 / PI
                End If
            End If
        End If

        Dim win As New Win32HWNDWrapper(CType(CInt(pDragDropHook.application.hwnd), IntPtr))
        Dim dlg As New dlgSteels
        ' In insert mode, the dialog receives the placement and the page but no part.
        dlg.LicenseExpired = bLicenseExpired
        dlg.OnEdit = False
        dlg.Placement = cPlacement
        dlg.ICPage = objPage
        dlg.Show(win)
    End Sub

    ''' <summary>
    ''' Attaches the steel objSlaveShape to objMasterShape at the placement's attach points; the
    ''' SetConnector module does the work.
    ''' </summary>
    Public Function setConnectorPosition(ByVal objMasterShape As Object, ByVal objSlaveShape As Object, ByVal cPlacement As Placement) As Boolean
        ' Delegates entirely to the SetConnector module and returns its result.
        Return SetConnector.setConnectorPosition(objMasterShape, objSlaveShape, cPlacement)
    End Function

    Public Function Create(ByVal cPlacement As Placement) As Object
        If m_lngCompID = 0 Then m_lngCompID = GenerateUniqueID()
        Dim cSceneTool As New ICAOCommon.SceneUtils
        Dim objPart As Object
        ' The new compound shape is added to the Shapes collection of the parent's shape history.
        objPart = cSceneTool.GetShapeHistory(cPlacement.Parent)
        m_objShapePart = objPart.Shapes(IronCADCOMInterop.EyeShapeTypes.triCompoundShape).Add
        ' Position and rotation are applied before the element is derived and the geometry is
        ' built.
        SetShapePosition(m_objShapePart, cPlacement.VecPosition.X, cPlacement.VecPosition.Y, cPlacement.VecPosition.Z)
        SetShapeRotation(m_objShapePart, cPlacement.VecRotation.X, cPlacement.VecRotation.Y, cPlacement.VecRotation.Z, cPlacement.AngleRotation)
        m_cIZElement = XformShapeToIZElement(m_objShapePart)
        Try
            Dim cIZPartProperty As IZPartProperty
            cIZPartProperty = m_cIZElement
            ' Density is written only when it is positive. A failure to set it is ignored, and the
            ' build goes on.
            If m_dblDensity > 0 Then cIZPartProperty.MassDensity = m_dblDensity * 1000
        Catch ex As Exception
        End Try
        CreateInPart(m_objShapePart)
        cSceneTool = Nothing
        Return m_objShapePart

    End Function

    ''' <summary>
    ''' Builds the steel geometry into the given shape from library data. It returns True after a
    ''' complete build. It returns False when the user normative folder is missing (after showing a
    ''' message) or when GetComponentData fails, because the function's default value is then
    ''' returned.
    ''' </summary>
    Public Function CreateInPart(ByRef objShape As Object) As Boolean
        Dim vElement() As String = Nothing
        Dim vCostruction As String() = Nothing
        Dim strLibraryDataFolder As String
        Dim strLibraryCompFolder As String
        Dim dblThicknessScene As Double
        'THIS LINE CLEAR THE SHAPE FROM PREVIOUS BEHAVIOUR
        ResetShapeBehavior(objShape)
        m_objShapePart = objShape

        If m_iNumOfDecimals >= 0 Then
            m_dblL = Math.Round(m_dblL, m_iNumOfDecimals)
        End If
        strLibraryDataFolder = ""
        strLibraryCompFolder = ""
        ' When no library folder is known for the normative id, the folder is taken as the user
        ' normative's subfolder under Norme\User, which must exist.
        strLibraryDataFolder = GetLibraryDataFolder(m_iIDNorma)
        If strLibraryDataFolder = "" Then
            Dim sFolderUserNormative As String
            sFolderUserNormative = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
            If IO.Directory.Exists(sFolderUserNormative) Then
                strLibraryDataFolder = sFolderUserNormative
            Else
                MessageBox.Show("Folder " & sFolderUserNormative & " not found !", "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Error)
                CreateInPart = False
                Exit Function
            End If
        End If
        strLibraryCompFolder = GetLibraryCompFolder(0)
        ' The record file path is the data folder, the component folder and the data file, joined
        ' in that order. The code and the unit select the record, whose fields fill vElement.
        If GetComponentData(strLibraryDataFolder & strLibraryCompFolder & m_strDataFile, m_strCodice, m_iUnit, vElement) Then
            m_strPNData = vElement(vElement.Length - 1).Trim
            Dim i As Integer = 0
            ' Resizing to -1 gives an empty array, so fields from a previous build don't survive.
            ReDim Preserve m_strCustomDataComp(-1)
            For j As Integer = 0 To vElement.Length - 1
                ' A field such as "  #Grade S275 " becomes "Grade S275". Replace removes every
                ' "#", not only the leading one.
                If vElement(j).Trim.StartsWith("#") Then
                    ReDim Preserve m_strCustomDataComp(i)
                    m_strCustomDataComp(i) = vElement(j).Trim.Replace("#", "")
                    i += 1
                End If
            Next

            SetCustomDataFileData(m_objShapePart, m_strCustomDataComp)

            'Convert vElement to scene unit and create array of double
            ConverArrayToSceneUnit(objShape.page, vElement, vCostruction, m_iUnit)
            ' The thickness is converted with the same unit as the record fields, so the profile
            ' and its thickness share the scene scale.
            dblThicknessScene = ConvertToSceneUnit(objShape.page, m_dblS, m_iUnit)
            CreateComponent(vCostruction, dblThicknessScene, m_iUnit)
            ' The geometry comes first, then the taper info, attach points and end cuts.
            ' SetShapeBehavior with CLASS_ID then ties the shape to this class, and the BOM is
            ' written just before the shape and page updates.
            setTaperReshapeInfo(m_objShapePart)
            CreateAttachPoints()
            CreateEndCuts()
            SetShapeBehavior(m_objShapePart, CLASS_ID)
            setBOMInformations(m_objShapePart)
            m_objShapePart.update()
            m_objShapePart.Page.Update()
            Dim strRGBFile As String
            Dim lColor As Integer
            ' The colour file sits beside the data file, with the same name and an .rgb extension;
            ' profiles.txt pairs with profiles.rgb.
            strRGBFile = System.IO.Path.ChangeExtension(strLibraryDataFolder & strLibraryCompFolder & m_strDataFile, ".rgb")
            lColor = GetComponentColor(strRGBFile, m_strCodice)
            ' A colour is applied only when the lookup returns a positive value. Otherwise the
            ' default finish stays.
            If lColor > 0 Then
                SetSteelFinish(m_objShapePart, lColor)
            End If
            CreateInPart = True
        Else

        End If

    End Function


End Class
