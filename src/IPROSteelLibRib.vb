' Places a library rib part on an IronPRO steel in an IronCAD scene, and edits it, keeping its
' stored data and bill-of-materials fields. A drag-and-drop on a steel, or a double click on a
' rib, first checks the licence. It then reads the steel's or the rib's variable data into this
' object's fields and opens dlgSteelLibRib, handing it this object. PlaceLibElement loads the rib
' model beside the steel, puts it at the steel end nearest the drop and binds its parameters to
' the steel by expressions. UpdateParams, UpdatePlacement and SetBOMData write the field values
' into the part, and SetData stores them in the rib's variable component, which GetData reads on
' the next edit.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.File
Imports System.Math
Imports Microsoft.VisualBasic
Imports system.Runtime.InteropServices
Imports System.String
Imports IPRODialogMgr
Imports IPROMain
Imports Infragistics.Shared
Imports Infragistics.Win.Misc
Imports System.Drawing.Printing
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
''' <summary>
''' COM-registered class. CLASS_ID carries the same GUID in braces, and InsertLibElement passes it
''' to SetShapeBehavior for each rib it loads.
''' </summary>
<Guid("BB370B06-F51F-456C-90A3-552080253E86"), ClassInterface(ClassInterfaceType.None), ProgId("Profilati.IPROSteelLibRib")> Public Class IPROSteelLibRib
    Private Const CLASS_ID As String = "{BB370B06-F51F-456C-90A3-552080253E86}"

    ''' <summary>
    ''' Active scene document, taken from m_cIZBaseApp on each drop or edit. UpdateParams,
    ''' SetSteelParamsExpression and ConnectToSteelAttachPnt update it after changing the rib.
    ''' </summary>
    Private m_cIZSceneDoc As IZSceneDoc
    ''' <summary>
    ''' Set by the licence step from the late-bound application's ZIronCADApp, falling back to
    ''' ZInovateApp. The dialog manager, the math utility and the application options are all
    ''' reached through casts of this object.
    ''' </summary>
    Private m_cIZBaseApp As IZBaseApp
    ''' <summary>
    ''' The steel as a late-bound shape object, whose instanceshape GetSteelData reads.
    ''' m_cIZSteelElement holds the same steel through the IZElement API, used for its bounding box,
    ''' connectors, parent and system name.
    ''' </summary>
    Private m_objSteelTShape As Object
    Private m_cIZSteelElement As IZElement
    ''' <summary>
    ''' The rib as a late-bound shape, used for its name, links, variable component and update.
    ''' m_cIZSteelLibElement holds the same rib as an IZElement, used for parameters, transforms and
    ''' BOM fields.
    ''' </summary>
    Private m_objSteelLibShape As Object
    Private m_cIZSteelLibElement As IZElement
    Private m_objPage As Object
    ''' <summary>
    ''' System name of the steel. Every parameter expression written to the rib starts with Parent\
    ''' and this name, and GetSteelElement matches the rib's siblings against it.
    ''' </summary>
    Private m_strSysSteelName As String
    ''' <summary>
    ''' Steel type from number slot 1. It decides which steels refuse a rib on drop, which position
    ''' and length expressions IShape steels get, and which entry GetPartNumberAndDescription reads.
    ''' </summary>
    Private m_iSteelType As Integer
    Private m_strNorma As String
    Private m_strNormDescr As String
    Private m_iIDNorma As Integer
    Private m_strDataFile As String
    Private m_strCodice As String
    Private m_strUserNormative As String
    ''' <summary>
    ''' Material code of the steel, from name slot 16 of the steel. It fills the &lt;M&gt; tokens
    ''' and the Material custom property, while m_strRibMaterial is the material actually set on the
    ''' rib part.
    ''' </summary>
    Private m_strMatCode As String
    Private m_dblS As Double
    Private m_dblSteelLength As Double
    Private m_strFileMaterial As String
    ''' <summary>
    ''' Unit from number slot 50; an undefined value is taken as millimetre when read.
    ''' </summary>
    Private m_iUnit As ICAOCommon.UnitUtils.ICUnit

    ''' <summary>
    ''' Rib model name: the file name without folder and without the .ics extension.
    ''' </summary>
    Private m_strLibModel As String
    ''' <summary>
    ''' Model placed by the last PlaceLibElement, or read by GetData on edit. A different
    ''' m_strLibModel on the next PlaceLibElement call replaces the part.
    ''' </summary>
    Private m_strPreviousLibModel As String
    ''' <summary>
    ''' Placement the rib is currently turned for. UpdatePlacement turns the rib only when
    ''' m_iPlacement differs from it.
    ''' </summary>
    Private m_iPrevPlacement As Integer
    ''' <summary>
    ''' Steel end the rib sits on: 0 for the lower-Z bounding-box end, 1 for the upper. It is the
    ''' end index passed to SetConnector.AttachElements and is stored in number slot 10.
    ''' </summary>
    Private m_iEndFound As Integer
    Private m_dblThickness As Double
    Private m_iPlacement As Integer
    ''' <summary>
    ''' Rib type, as the UpdateParams comment reads it: 0 chamfer, 1 round, 2 filet, 3 open chamfer.
    ''' It sets the suppression flags and decides whether BlendChamfer takes a value or the steel's
    ''' R.
    ''' </summary>
    Private m_iRibType As Integer
    Private m_dblChamferRound As Double
    Private m_strRibMaterial As String
    Private m_strRibFileMaterial As String
    ''' <summary>
    ''' Density given by the dialog. The Density setter keeps only values above zero, and SetBOMData
    ''' writes the value times 1000 as MassDensity.
    ''' </summary>
    Private m_dblDensity As Double
    Private m_strTexture As String
    Private m_dblOffsetW1 As Double
    Private m_dblOffsetW2 As Double
    Private m_dblOffsetL1 As Double
    Private m_dblOffsetL2 As Double
    Private m_strPartNumber As String
    Private m_strDescription As String
    Private m_bAddToBOM As Boolean
    Private m_bUsePNPrefix As Boolean
    Private m_strPNPrefix As String
    ''' <summary>
    ''' Decides what SetBOMData reads from the library file. 0 reads both part number and
    ''' description, 2 only the part number, 3 only the description, and 1 neither.
    ''' </summary>
    Private m_iAutoPartNumber As Integer
    ''' <summary>
    ''' Decides how SetBOMData names the part. 1 uses the description, 2 leaves the part name as it
    ''' is, and any other value uses the name from the file or the part number.
    ''' </summary>
    Private m_iPartNameMode As Integer
    Private m_strUserNamePrefix As String
    Private m_bAddUserNamePrefix As Boolean
    ''' <summary>
    ''' Custom BOM properties held for the dialog, filled by GetBOMInformation on edit. In
    ''' SetBOMData, an entry whose title is not a standard one and whose value is not empty
    ''' overwrites the part's property.
    ''' </summary>
    Private m_tDCustoms() As tCustomData

    Public ReadOnly Property Page() As Object
        Get
            Page = m_objPage
        End Get
    End Property

    Public ReadOnly Property IZBaseApp() As IZBaseApp
        Get
            IZBaseApp = m_cIZBaseApp
        End Get
    End Property

    Public ReadOnly Property IDNorma() As Integer
        Get
            IDNorma = m_iIDNorma
        End Get
    End Property

    Public ReadOnly Property UserNormative() As String
        Get
            UserNormative = m_strUserNormative
        End Get
    End Property

    Public ReadOnly Property SteelType() As Integer
        Get
            SteelType = m_iSteelType
        End Get
    End Property

    Public Property RibThickness() As Double
        Get
            RibThickness = m_dblThickness
        End Get
        Set(ByVal Value As Double)
            m_dblThickness = Value
        End Set
    End Property

    Public Property OffsetW1() As Double
        Get
            OffsetW1 = m_dblOffsetW1
        End Get
        Set(ByVal Value As Double)
            m_dblOffsetW1 = Value
        End Set
    End Property

    Public Property OffsetW2() As Double
        Get
            OffsetW2 = m_dblOffsetW2
        End Get
        Set(ByVal Value As Double)
            m_dblOffsetW2 = Value
        End Set
    End Property

    Public Property OffsetL1() As Double
        Get
            OffsetL1 = m_dblOffsetL1
        End Get
        Set(ByVal Value As Double)
            m_dblOffsetL1 = Value
        End Set
    End Property

    Public Property OffsetL2() As Double
        Get
            OffsetL2 = m_dblOffsetL2
        End Get
        Set(ByVal Value As Double)
            m_dblOffsetL2 = Value
        End Set
    End Property

    Public Property PlacementType() As Integer
        Get
            PlacementType = m_iPlacement
        End Get
        Set(ByVal Value As Integer)
            m_iPlacement = Value
        End Set
    End Property

    Public Property LibModelName() As String
        Get
            LibModelName = m_strLibModel
        End Get
        Set(ByVal Value As String)
            m_strLibModel = Value
        End Set
    End Property

    Public Property RibType() As Integer
        Get
            RibType = m_iRibType
        End Get
        Set(ByVal Value As Integer)
            m_iRibType = Value
        End Set
    End Property

    Public Property CapChamferRound() As Double
        Get
            CapChamferRound = m_dblChamferRound
        End Get
        Set(ByVal Value As Double)
            m_dblChamferRound = Value
        End Set
    End Property

    Public Property RibFileMaterial() As String
        Get
            RibFileMaterial = m_strRibFileMaterial
        End Get
        Set(ByVal Value As String)
            m_strRibFileMaterial = Value
        End Set
    End Property

    Public Property RibMaterial() As String
        Get
            RibMaterial = m_strRibMaterial
        End Get
        Set(ByVal Value As String)
            m_strRibMaterial = Value
        End Set
    End Property

    Public Property PartNumber() As String
        Get
            PartNumber = m_strPartNumber
        End Get
        Set(ByVal Value As String)
            m_strPartNumber = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = m_strDescription
        End Get
        Set(ByVal Value As String)
            m_strDescription = Value
        End Set
    End Property

    Public Property AddToBOM() As Boolean
        Get
            AddToBOM = m_bAddToBOM
        End Get
        Set(ByVal Value As Boolean)
            m_bAddToBOM = Value
        End Set
    End Property

    Public Property AddPrefixTOPartNumber() As Boolean
        Get
            AddPrefixTOPartNumber = m_bUsePNPrefix
        End Get
        Set(ByVal Value As Boolean)
            m_bUsePNPrefix = Value
        End Set
    End Property

    Public Property PrefixPartNumber() As String
        Get
            PrefixPartNumber = m_strPNPrefix
        End Get
        Set(ByVal Value As String)
            m_strPNPrefix = Value
        End Set
    End Property

    Public Property AddPrefixTOUserName() As Boolean
        Get
            AddPrefixTOUserName = m_bAddUserNamePrefix
        End Get
        Set(ByVal Value As Boolean)
            m_bAddUserNamePrefix = Value
        End Set
    End Property

    Public Property PrefixUserName() As String
        Get
            PrefixUserName = m_strUserNamePrefix
        End Get
        Set(ByVal Value As String)
            m_strUserNamePrefix = Value
        End Set
    End Property

    Public Property PartNumberAuto() As Integer
        Get
            PartNumberAuto = m_iAutoPartNumber
        End Get
        Set(ByVal Value As Integer)
            m_iAutoPartNumber = Value
        End Set
    End Property

    Public Property PartNameMode() As Integer
        Get
            PartNameMode = m_iPartNameMode
        End Get
        Set(ByVal Value As Integer)
            m_iPartNameMode = Value
        End Set
    End Property

    Public Property CustomData() As tCustomData()
        Get
            CustomData = m_tDCustoms
        End Get
        Set(ByVal Value As tCustomData())
            m_tDCustoms = Value
        End Set
    End Property

    Public Property Density() As Double
        Get
            Density = m_dblDensity
        End Get
        Set(ByVal Value As Double)
            ' Zero or negative values are ignored, so the previous density stays. If no positive
            ' density was ever set, SetBOMData keeps the part's own density.
            If Value > 0 Then
                m_dblDensity = Value
            End If
        End Set
    End Property

    Public Property Texture() As String
        Get
            Texture = m_strTexture
        End Get
        Set(ByVal Value As String)
            m_strTexture = Value
        End Set
    End Property

    Public ReadOnly Property SteelLibElement() As IZElement
        Get
            SteelLibElement = m_cIZSteelLibElement
        End Get
    End Property

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:         OnDragDropCreateSteelRib
    ' Inputs:       dragDropHook  - IronCAD IZDragAndDropHook object
    ' Outputs:      None
    ' Description:  creates a steel rib
    ' Notes:        Drag & Drop from the Tool Chest
    Public Sub OnDragDropCreateSteelRib(ByVal pDragDropHook As Object)
        Dim iProLic As New IPROMain.IPROLic
        Dim verifyLic As Long = 0
        Dim lickey As Long = 0
        Dim bLicOk As Boolean = False
        Dim objApp As Object

        ' get base app, set and release objects
        objApp = pDragDropHook.application
        ' ZIronCADApp is tried first, and ZInovateApp only if the field is still Nothing. Each
        ' failing late-bound call is swallowed, so m_cIZBaseApp may stay Nothing or keep a value
        ' from an earlier call on this instance.
        Try
            m_cIZBaseApp = objApp.ZIronCADApp
        Catch ex As Exception
        End Try
        Try
            If m_cIZBaseApp Is Nothing Then
                m_cIZBaseApp = objApp.ZInovateApp
            End If
        Catch ex As Exception
        End Try

        '''''''''''''''''''''''''''''''''''''''''with IPRO dongle license
        If iProLic.IsIronCADAddinVersion Then
            ' Add-in builds accept only the XT or EX add-in licence types returned for this
            ' application; any other result leaves bLicOk False.
            iProLic.SilentMode = False
            Select Case iProLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.LICENSE_IRONPROXT, IPROMain.IPROLic.LicenseAddinType.LICENSE_IRONPROEX
                    bLicOk = True
            End Select
        Else
            ' Other builds check the licence file in the application folder. The check passes only
            ' when the returned value minus the key equals the fixed constant below.
            iProLic.SilentMode = False
            verifyLic = iProLic.verifyLicense(GetAppFolder & "\IronPROXT.lic", "", lickey)
            If Not (verifyLic - lickey = 15061985) Then
                bLicOk = False
            Else
                bLicOk = True
            End If
        End If
        '''''''''''''''''''''''''''''''''''''''''
        If bLicOk Then
            ' When the licence check fails, the drop ends here and nothing is placed.
            PlaceDroppedRib(pDragDropHook, m_cIZBaseApp)
        End If
    End Sub

    ''' <summary>
    ''' What the drop does once the licence check has passed, with the application it found: the
    ''' rib takes the data of the steel under the drop and its nearer end, and dlgSteelLibRib opens.
    ''' </summary>
    Friend Sub PlaceDroppedRib(ByVal pDragDropHook As Object, ByVal cIZBaseApp As IZBaseApp)
        m_cIZBaseApp = cIZBaseApp
        ' Only one dlgSteelLibRib is kept per application. An open one is restored and focused
        ' instead of opening a second one, and when any other IPRO dialog is open the drop ends
        ' silently.
        Dim ipDialogMgr As New IPRODialogMgr.IPRODialogMgr
        'check if this dialog is already open
        Dim ipDlg As dlgSteelLibRib = ipDialogMgr.GetIPRODialog(m_cIZBaseApp, "dlgSteelLibRib")
        If ipDlg Is Nothing Then
            If Not ipDialogMgr.AreAllDialogsClosed(m_cIZBaseApp) Then
                Exit Sub
            End If
        Else
            ipDlg.WindowState = Windows.Forms.FormWindowState.Normal
            ipDlg.Activate()
            ipDlg.Focus()
            Exit Sub
        End If
        ' Page and scene come from the hook and the application. The steel is the part under the
        ' pointer, and a drop on empty space or on anything that is not an IronPRO steel ends
        ' without a message.
        m_objPage = pDragDropHook.page
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc
        If pDragDropHook.HitElement Is Nothing Then Exit Sub
        m_objSteelTShape = pDragDropHook.HitElement.part(True)
        If Not isAnIronPROSteel(m_objSteelTShape.instanceshape) Then Exit Sub
        ' The same hit part is turned into an IZElement, for its bounding box, connectors, parent
        ' and system name.
        m_cIZSteelElement = XFormTShapeToIZElement(m_cIZSceneDoc, pDragDropHook.HitElement.part(True))
        ' GetSteelData fills type, norm, code, materials and unit from the steel's variable
        ' component. A steel without that component, or with another tag, stops here.
        If Not GetSteelData(m_objSteelTShape.instanceshape) Then Exit Sub
        ' These steel types take no rib: the user gets the No_SteelRib warning and no dialog
        ' opens.
        If (m_iSteelType = IPROSteels.SteelTypes.Trave_L) Or (m_iSteelType = IPROSteels.SteelTypes.Trave_HE_B) Or _
            (m_iSteelType = IPROSteels.SteelTypes.Trave_HE_M) Or (m_iSteelType = IPROSteels.SteelTypes.Trave_IPE) Or _
            (m_iSteelType = IPROSteels.SteelTypes.UPN) Or (m_iSteelType = IPROSteels.SteelTypes.RaggioS) _
            Or (m_iSteelType = IPROSteels.SteelTypes.RubberFlat) Then
            MsgBox(My.Resources.No_SteelRib, MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' A steel whose parameter component is missing, or holds fewer than two parameters, gets
        ' it rebuilt by IPROSteels.UpdateParams. This happens before the rib's expressions, which
        ' name the steel's Params, are set.
        If m_objSteelTShape.instanceshape.Components(EyeShapeComponentTypes.triParameters).Count = 0 Then
            Dim cSteel As New IPROSteels(m_cIZSteelElement, m_objSteelTShape.instanceshape)
            cSteel.UpdateParams()
        Else
            If m_objSteelTShape.instanceshape.Components(EyeShapeComponentTypes.triParameters).Item(1).NumberOfParameters < 2 Then
                Dim cSteel As New IPROSteels(m_cIZSteelElement, m_objSteelTShape.instanceshape)
                cSteel.UpdateParams()
            End If
        End If
        ' Kept for the expressions written by SetSteelParamsExpression, UpdateParams and
        ' SetIShapePos, and stored by SetData.
        m_strSysSteelName = m_cIZSteelElement.SystemName
        ' Z of the pick point, compared below with the Z bounds of the steel's bounding box.
        Dim modelZ As Double = pDragDropHook.hitelement.PickPointZ
        ' The rib starts with the steel's material code and material file. The dialog can change
        ' them through RibMaterial and RibFileMaterial.
        m_strRibMaterial = m_strMatCode
        m_strRibFileMaterial = m_strFileMaterial
        Dim cIPROBoundingBox As New IPROElementBoundingBox(m_cIZSteelElement)
        Dim boundPoint1Z, boundPoint2Z As Double
        ' If the bounding box fails, both bounds stay 0 and m_dblSteelLength keeps its old value.
        ' The two distances then tie and end 1 is chosen.
        If cIPROBoundingBox.CalculateBoundingBox(False) Then
            boundPoint1Z = cIPROBoundingBox.BoundPoint1.z
            boundPoint2Z = cIPROBoundingBox.BoundPoint2.z
            m_dblSteelLength = cIPROBoundingBox.DistZ
        End If
        Dim anchorZ As Double
        anchorZ = boundPoint2Z
        ' The nearer end wins, and a tie goes to end 1. For example, bounds 0 and 2000 with a pick
        ' at Z 300 give distA 300 and distB 1700, so the rib goes on end 0 at bound 1.
        m_iEndFound = 1
        Dim distA As Double = System.Math.Abs(boundPoint1Z - modelZ)
        Dim distB As Double = System.Math.Abs(boundPoint2Z - modelZ)
        If distA < distB Then
            anchorZ = boundPoint1Z
            m_iEndFound = 0
        End If
        ' The dialog is shown modeless, owned by the application's main window through its handle.
        Dim hwnd As Integer = pDragDropHook.application.hwnd
        Dim hwndWrapper As New Win32HWNDWrapper(CType(hwnd, IntPtr))
        ' instantiate and show the dialog
        Dim ipDlgSteelLibRib As New dlgSteelLibRib
        ' Stored before Show so that a second drop or double click finds it through GetIPRODialog.
        ipDialogMgr.StoreIPRODialog(m_cIZBaseApp, ipDlgSteelLibRib, "dlgSteelLibRib")
        ' The dialog gets this object, and with it every field read above.
        ipDlgSteelLibRib.IPROSteelLibRib = Me
        ipDlgSteelLibRib.Show(hwndWrapper)
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:         DblClick
    ' Inputs:       objPart  	- shape
    '               X, Y   		- location of double click
    ' Outputs:      None
    ' Description:  displays the steel lib. rib dialog to edit properties
    Public Sub DblClick(ByVal objPart As Object, ByVal X As Long, ByVal Y As Long)

        Dim iProLic As New IPROMain.IPROLic
        Dim verifyLic As Long = 0
        Dim lickey As Long = 0
        Dim bLicOk As Boolean = False
        Dim objApp As Object

        ' get base app, set and release objects
        objApp = objPart.application
        ' Same application lookup as on the drop: ZIronCADApp first, ZInovateApp as fallback, and
        ' failures are swallowed.
        Try
            m_cIZBaseApp = objApp.ZIronCADApp
        Catch ex As Exception
        End Try
        Try
            If m_cIZBaseApp Is Nothing Then
                m_cIZBaseApp = objApp.ZInovateApp
            End If

        Catch ex As Exception
        End Try

        '''''''''''''''''''''''''''''''''''''''''with IPRO dongle license

        If iProLic.IsIronCADAddinVersion Then
            ' Add-in builds pass only with the XT or EX add-in licence.
            iProLic.SilentMode = False
            Select Case iProLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.LICENSE_IRONPROXT, IPROMain.IPROLic.LicenseAddinType.LICENSE_IRONPROEX
                    bLicOk = True
            End Select
        Else
            ' Other builds pass only when the file check returns the value that, minus the key,
            ' equals the fixed constant.
            iProLic.SilentMode = False
            verifyLic = iProLic.verifyLicense(GetAppFolder & "\IronPROXT.lic", "", lickey)
            If Not (verifyLic - lickey = 15061985) Then
                'esce senza messaggio
                bLicOk = False
            Else
                bLicOk = True
            End If
        End If
        '''''''''''''''''''''''''''''''''''''''''
        If bLicOk Then
            ' The edit goes on only when the licence check passed.
            EditRib(objPart, m_cIZBaseApp)
        End If
    End Sub

    ''' <summary>
    ''' What the double click does once the licence check has passed, with the application it
    ''' found: the selected rib's stored data and BOM are read and dlgSteelLibRib opens on them.
    ''' </summary>
    Friend Sub EditRib(ByVal objPart As Object, ByVal cIZBaseApp As IZBaseApp)
        m_cIZBaseApp = cIZBaseApp
        ' Same single-dialog rule as on the drop. An open dlgSteelLibRib is brought forward, and
        ' another open IPRO dialog ends the edit silently.
        Dim ipDialogMgr As New IPRODialogMgr.IPRODialogMgr
        'check if this dialog is already open
        Dim ipDlg As dlgSteelLibRib = ipDialogMgr.GetIPRODialog(m_cIZBaseApp, "dlgSteelLibRib")
        If ipDlg Is Nothing Then
            If Not ipDialogMgr.AreAllDialogsClosed(m_cIZBaseApp) Then
                Exit Sub
            End If
        Else
            ipDlg.WindowState = Windows.Forms.FormWindowState.Normal
            ipDlg.Activate()
            ipDlg.Focus()
            Exit Sub
        End If
        ' The double-clicked shape is the rib, and its page is the application's active page. Its
        ' IZElement is the first selected element, so with nothing selected the edit ends.
        m_objSteelLibShape = objPart
        m_objPage = m_objSteelLibShape.application.activepage
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc
        Try
            With m_cIZSceneDoc.SelectionMgr
                Dim selObj As Object = .GetSelectedElements()
                If Not selObj Is Nothing Then
                    If selObj.length > 0 Then
                        m_cIZSteelLibElement = selObj(0)
                    End If
                End If
            End With
        Catch ex As Exception
        End Try
        If m_cIZSteelLibElement Is Nothing Then
            Exit Sub
        End If
        ' GetData fails unless the rib's variable component carries the SteelLibRib tag. It also
        ' sets the previous model and placement, so a dialog closed unchanged neither replaces nor
        ' turns the rib.
        If Not GetData() Then Exit Sub
        ' When no sibling has the stored system name, the steel fields keep their values and the
        ' steel data below is not read.
        GetSteelElement()
        ' The material tokens and the "Material" property are the steel's, as on the drop.
        If m_objSteelTShape IsNot Nothing Then GetSteelData(m_objSteelTShape.instanceshape)
        ' Reads part number, description, BOM flag and custom properties from the rib. An assembly
        ' rib passes without reading them.
        If Not GetBOMInformation() Then Exit Sub
        ' instantiate and show the dialog
        Dim hwnd As Integer = m_objSteelLibShape.application.hwnd
        Dim hwndWrapper As New Win32HWNDWrapper(CType(hwnd, IntPtr))
        Dim ipDlgSteelLibRib As New dlgSteelLibRib
        ipDialogMgr.StoreIPRODialog(m_cIZBaseApp, ipDlgSteelLibRib, "dlgSteelLibRib")
        ipDlgSteelLibRib.IPROSteelLibRib = Me
        ' Set before Show so the dialog opens on an existing rib instead of a new drop.
        ipDlgSteelLibRib.OnEdit = True
        ipDlgSteelLibRib.Show(hwndWrapper)
    End Sub

    ''' <summary>
    ''' IronCAD calls PreUpdate and Update on the rib's add-on (SetShapeBehavior routes them here).
    ''' The rib follows the steel through its parameter expressions, so there is nothing to do.
    ''' </summary>
    Public Sub PreUpdate(ByVal objShape As Object)
    End Sub

    Public Sub Update(ByVal objShape As Object)
    End Sub

    ''' <summary>
    ''' Removes the rib from the scene and forgets it. A removal error is swallowed and the
    ''' reference is cleared anyway, so a later PlaceLibElement inserts a new rib. m_objPage must be
    ''' set, as both the drop and the edit do.
    ''' </summary>
    Public Sub DeleteLibElement()
        If Not m_cIZSteelLibElement Is Nothing Then
            Try
                Try
                    m_cIZSteelLibElement.RemoveEx(False)
                Catch ex As Exception
                End Try
                m_cIZSteelLibElement = Nothing
            Catch ex As Exception
            End Try
        End If
        m_objPage.update()
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:         PlaceLibElement
    ' Inputs:       none
    ' Outputs:      None
    ' Description:  places the steel lib. rib
    Public Function PlaceLibElement() As Boolean
        ' A first call has no previous model and removes nothing. A later call with a changed
        ' model calls ResetInteractor on the page and deletes the old rib, so the new model is
        ' loaded below.
        Try
            If m_strPreviousLibModel <> "" Then
                If m_strPreviousLibModel <> m_strLibModel Then
                    ResetInteractor(m_objPage)
                    If Not m_cIZSteelLibElement Is Nothing Then
                        m_cIZSteelLibElement.RemoveEx(False)
                        m_cIZSteelLibElement = Nothing
                    End If
                End If
            End If
            m_strPreviousLibModel = m_strLibModel
            If m_cIZSteelLibElement Is Nothing Then
                ' A rib just inserted is not turned yet, so UpdatePlacement turns it for
                ' placement 1.
                m_iPrevPlacement = 0
                InsertLibElement()
            End If
            ' Positioning, attaching and binding run in this order on every call, even when the
            ' rib already existed. With no rib, because the file is missing or the load failed, or
            ' after any exception, the function returns False.
            If Not m_cIZSteelLibElement Is Nothing Then
                SetLibPosition()
                ConnectToSteelAttachPnt()
                SetSteelParamsExpression()
                PlaceLibElement = True
                Exit Function
            End If
        Catch ex As Exception

        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:         UpdatePlacement()
    ' Inputs:       none
    ' Outputs:      None
    Public Sub UpdatePlacement()
        ' Runs only when the placement changed. From 0 to 1 the rib is turned once; back to 0 it
        ' is turned again, and the two half turns restore the first pose. Setting the same value
        ' twice does nothing.
        Try
            If m_iPrevPlacement <> m_iPlacement Then
                'rotazione lib rib di 180° sull'asse x locale
                Dim cSceneElement As IZSceneElement = m_cIZSteelLibElement
                ' The anchor translation is saved here and put back at the end, so the turn and
                ' the re-attach leave the rib's anchor where it was.
                Dim matrixInPage As IZMathMatrix = cSceneElement.GetAnchorTransform
                Dim dblTransX, dblTransY, dblTransZ As Double
                matrixInPage.GetTranslation(dblTransX, dblTransY, dblTransZ)

                ' The rib's first connector is the one AttachElements uses with index 0, and its
                ' frame gives the turn axis.
                Dim cConnectorMgr As IZConnectorMgr = m_cIZSteelLibElement
                Dim cLibRibTShapeConnID As Integer = cConnectorMgr.GetConnectorIdByIndex(0)
                Dim cLibRibTShapeConnTrnsf As IZMathMatrix = cConnectorMgr.GetConnectorTransform(cLibRibTShapeConnID)
                Dim cMathUtility As IZMathUtility = m_cIZBaseApp
                ' dblDir only seeds the vector and the point; both get their coordinates set after
                ' creation.
                Dim dblDir(2) As Double
                Dim cDir As IZMathVector = cMathUtility.CreateMathVector(dblDir)
                cDir.X = 0.0#
                cDir.Y = 0.0#
                cDir.Z = 1.0#
                ' The connector's local Z and its origin, both brought into the connector's frame,
                ' define the axis of the half turn of PI radians.
                cDir.TransformBy(cLibRibTShapeConnTrnsf)
                Dim cPoint As IZMathPoint = cMathUtility.CreateMathPoint(dblDir)
                cPoint.X = 0.0#
                cPoint.Y = 0.0#
                cPoint.Z = 0.0#
                cPoint.TransformBy(cLibRibTShapeConnTrnsf)
                Dim cTransf As IZMathMatrix = cMathUtility.CreateRotationMathMatrixAboutAxis(PI, cPoint, cDir)
                ' The connector transform is composed with the rotation and stored. The rib is
                ' then attached again to the same steel end with the turned connector.
                cLibRibTShapeConnTrnsf.MultiplyBy(cTransf)
                cConnectorMgr.SetConnectorTransform(cLibRibTShapeConnID, cLibRibTShapeConnTrnsf)
                SetConnector.AttachElements(m_cIZSteelElement, _
                                                m_cIZSteelLibElement, m_iEndFound, 0)
                ' Recorded before the translation is restored, so a failure after this point does
                ' not cause a second turn on the next call.
                m_iPrevPlacement = m_iPlacement
                'set model posizion
                matrixInPage = cSceneElement.GetAnchorTransform
                matrixInPage.SetTranslation(dblTransX, dblTransY, dblTransZ)
                cSceneElement.SetAnchorTransform(matrixInPage)
            End If
        Catch ex As Exception

        End Try
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:         UpdateParams
    ' Inputs:       none
    ' Outputs:      None
    ' Description:  aggiorna gli attributi del T-Shape
    Public Sub UpdateParams()
        ' Writes the dialog values into the rib's parameters. It needs m_cIZSteelLibElement,
        ' m_objSteelLibShape and m_cIZSceneDoc, which exist after PlaceLibElement or EditRib. Each
        ' parameter is set in its own Try, so a missing or failing one does not stop the rest.
        Dim cIPRoUnits As New IPROUnits(m_cIZSteelLibElement)

        Dim cSceneElem As IZSceneElement = m_cIZSteelLibElement
        Dim cParamMgr As IZParameterMgr = cSceneElem.ParameterMgr
        Dim cParam As IZParameter
        Dim cParamBlend, cParamChamfer As IZParameter

        Try
            Dim anchorZ As Double
            ' Lengths are held in page units and written in system length units. For example, with
            ' page unit millimetre and system unit metre, a thickness of 10 is written as 0.01.
            cParam = cParamMgr.GetParameterByName("Th")
            If Not cParam Is Nothing Then
                'thickness
                anchorZ = cIPRoUnits.ConvertUnits(Nothing, m_dblThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cParam.Value = anchorZ
            End If
        Catch ex As Exception

        End Try
        Try
            ' ThW gets no value of its own; it follows the steel's Params\a through an expression.
            cParam = cParamMgr.GetParameterByName("ThW")
            If Not cParam Is Nothing Then
                cParam.Expression = "Parent\" & m_strSysSteelName & "\Params\a"
            End If
        Catch ex As Exception
        End Try

        Try
            Dim anchorZ As Double
            cParam = cParamMgr.GetParameterByName("OffsetW1")
            If Not cParam Is Nothing Then
                'offset W1
                anchorZ = cIPRoUnits.ConvertUnits(Nothing, m_dblOffsetW1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cParam.Value = anchorZ
            End If
        Catch ex As Exception
        End Try

        Try
            Dim anchorZ As Double
            cParam = cParamMgr.GetParameterByName("OffsetW2")
            If Not cParam Is Nothing Then
                'offset W2
                anchorZ = cIPRoUnits.ConvertUnits(Nothing, m_dblOffsetW2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cParam.Value = anchorZ
            End If
        Catch ex As Exception

        End Try

        Try
            Dim anchorZ As Double
            cParam = cParamMgr.GetParameterByName("OffsetL1")
            If Not cParam Is Nothing Then
                'offset L1
                anchorZ = cIPRoUnits.ConvertUnits(Nothing, m_dblOffsetL1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cParam.Value = anchorZ
            End If
        Catch ex As Exception
        End Try

        Try
            Dim anchorZ As Double
            cParam = cParamMgr.GetParameterByName("OffsetL2")
            If Not cParam Is Nothing Then
                'offset L2
                anchorZ = cIPRoUnits.ConvertUnits(Nothing, m_dblOffsetL2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cParam.Value = anchorZ
            End If
        Catch ex As Exception
        End Try

        Try
            Dim anchorZ As Double
            cParam = cParamMgr.GetParameterByName("BlendChamfer")
            If Not cParam Is Nothing Then
                'chamfer/round
                If m_iRibType <> 3 Then
                    ' 0: chamfer, 1: round, 2: filet, 3=open chamfer
                    anchorZ = cIPRoUnits.ConvertUnits(Nothing, m_dblChamferRound, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cParam.Value = anchorZ
                Else
                    ' An open chamfer takes its size from the steel's Params\R instead of from
                    ' CapChamferRound.
                    cParam.Expression = "(Parent\" & m_strSysSteelName & "\Params\R)"
                End If
            End If
        Catch ex As Exception
        End Try
        cParamBlend = Nothing
        cParamChamfer = Nothing
        ' Both suppression parameters must exist; a model lacking either keeps its flags as they
        ' were.
        Try
            cParamBlend = cParamMgr.GetParameterByName("SuppressionBlend")
        Catch ex As Exception
        End Try
        Try
            cParamChamfer = cParamMgr.GetParameterByName("SuppressionChamfer")
        Catch ex As Exception
        End Try
        If cParamBlend IsNot Nothing And cParamChamfer IsNot Nothing Then
            ' Flags per rib type, as blend and chamfer: chamfer 1 and 1, round 1 and 0, filet and
            ' open chamfer 0 and 1. Any other type value leaves both flags unchanged.
            Select Case m_iRibType
                Case 0 ' 0: chamfer
                    cParamBlend.Value = 1.0#
                    cParamChamfer.Value = 1.0#
                Case 1 'round
                    cParamBlend.Value = 1.0#
                    cParamChamfer.Value = 0.0#
                Case 2 'filet
                    cParamBlend.Value = 0.0#
                    cParamChamfer.Value = 1.0#
                Case 3 '3=open chamfer
                    cParamBlend.Value = 0.0#
                    cParamChamfer.Value = 1.0#
            End Select
        End If
        ' Once the parameters are set, the IShape position is set and the shape, the scene and the
        ' view are refreshed.
        SetIShapePos()
        m_objSteelLibShape.update()
        m_cIZSceneDoc.Update()
        m_cIZSceneDoc.Redraw()
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:         SetIShapePos
    ' Inputs:       none
    ' Outputs:      None
    ' Description:  set position shape if IShape
    Private Sub SetIShapePos()
        Try
            ' Only compound ribs whose history component holds at least one shape are touched, and
            ' only the first inner shape's X position is set.
            If m_objSteelLibShape.type = EyeShapeTypes.triCompoundShape Then
                With m_objSteelLibShape.Components(EyeShapeComponentTypes.triHistory).Item(1)
                    If .Shapes.Count > 0 Then
                        With .Shapes.Item(1)
                            ' For IShape steels, X follows the steel as -LRib/2 + A/2, so LRib 200
                            ' and A 100 give -50. Other steels get an empty expression. The
                            ' variable is unlocked to take the expression and locked again after.
                            If m_iSteelType = IPROSteels.SteelTypes.IShape Or m_iSteelType = IPROSteels.SteelTypes.IShapeRnd Then
                                With .Components(EyeShapeComponentTypes.triPosition).Item(1)
                                    .Variable(EyePositionAndAnchorComponentVariables.triX).Lock = False
                                    .Variable(EyePositionAndAnchorComponentVariables.triX).Expression = "(-Parent\Parent\" & m_strSysSteelName & "\Params\LRib / 2) + (Parent\Parent\" & m_strSysSteelName & "\Params\A /2) "
                                    .Variable(EyePositionAndAnchorComponentVariables.triX).Lock = True
                                End With

                            Else
                                With .Components(EyeShapeComponentTypes.triPosition).Item(1)
                                    .Variable(EyePositionAndAnchorComponentVariables.triX).Lock = False
                                    .Variable(EyePositionAndAnchorComponentVariables.triX).Expression = ""
                                    .Variable(EyePositionAndAnchorComponentVariables.triX).Lock = True
                                End With
                            End If
                        End With
                    End If
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:         SetBOMData
    ' Inputs:       none
    ' Outputs:      None
    ' Description:  set text fields on a I-Shape part or a Steel lib Part
    '               and some custom propertie
    Public Function SetBOMData() As Boolean
        ' An assembly rib skips part number, name, material and BOM fields; only the variable data
        ' is stored.
        If m_cIZSteelLibElement.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
            SetData()
            Return True
        End If
        Dim strNormeFolder As String = ""
        Dim strMaterialFolder As String = ""
        ' Uses the data folder of the norm ID, or, when it has none, the user norm folder under
        ' Norme\User. If that folder is missing, nothing is written and False is returned. A found
        ' library folder gets a trailing backslash.
        strNormeFolder = GetLibraryDataFolder(m_iIDNorma)
        If strNormeFolder = "" Then
            Dim strNormative As String = GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
            If Not Directory.Exists(strNormative) Then
                Return False
            End If
            strNormeFolder = strNormative
        Else
            If Not strNormeFolder.EndsWith("\") Then strNormeFolder = strNormeFolder & "\"
        End If
        Dim strNamePart As String = ""
        Dim strPartNumber As String = ""
        Dim strDescription As String = ""
        ' Mode 1 reads nothing from the library, so the part number and description set through
        ' the properties are kept.
        If m_iAutoPartNumber = 1 Then
        Else
            'dxf file. Read with part number and description
            If GetPartNumberAndDescription(strNormeFolder, "SteelEndCap", m_iSteelType, strPartNumber, strDescription) Then
                strPartNumber = strPartNumber.Trim.Replace(ChrW(9), "")
                Dim strMaterialCode As String = ""
                Dim strMaterialDescription As String = ""
                Dim bUseNamePart As Boolean = False
                ' A pattern PN@NAME splits into a part number before the @ and a part name after
                ' it. For example, with codice 100x10 and material S235, R-<C>@Rib <C> <M> leaves
                ' R-<C> for the part number step and gives the name Rib 100x10 S235.
                If strPartNumber.Contains("@") Then
                    Dim arrayDescr As String()
                    Dim sep As Char() = {"@"c}
                    arrayDescr = strPartNumber.Split(sep, StringSplitOptions.None)
                    strPartNumber = arrayDescr(0).Trim
                    bUseNamePart = True
                    strNamePart = arrayDescr(1).Trim
                    ' Tokens: <C> codice, <M> material code, <N> norm, <ND> norm description, <S>
                    ' thickness. <S> goes through ToString, so 12.5 can read 12,5 under a comma
                    ' culture. <N> never matches inside <ND>, nor <M> inside <Mc>, so the order of
                    ' the replaces does not matter.
                    strNamePart = strNamePart.Replace("<C>", m_strCodice)
                    strNamePart = strNamePart.Replace("<M>", m_strMatCode)
                    strNamePart = strNamePart.Replace("<N>", m_strNorma)
                    strNamePart = strNamePart.Replace("<ND>", m_strNormDescr)
                    strNamePart = strNamePart.Replace("<S>", m_dblThickness.ToString)
                End If

                If m_iAutoPartNumber = 0 Or m_iAutoPartNumber = 2 Then
                    'part number
                    m_strPartNumber = strPartNumber
                    m_strPartNumber = m_strPartNumber.Replace("<C>", m_strCodice)
                    m_strPartNumber = m_strPartNumber.Replace("<M>", m_strMatCode)
                    m_strPartNumber = m_strPartNumber.Replace("<N>", m_strNorma)
                    m_strPartNumber = m_strPartNumber.Replace("<ND>", m_strNormDescr)
                    m_strPartNumber = m_strPartNumber.Replace("<S>", m_dblThickness.ToString)
                    ' Material code and description from the material file are looked up only when
                    ' <Mc> or <Md> occurs.
                    If m_strPartNumber.Contains("<Mc>") Or m_strPartNumber.Contains("<Md>") Then
                        Call GetMaterialInfo(strNormeFolder & strMaterialFolder & m_strFileMaterial, m_strMatCode, strMaterialCode, strMaterialDescription)
                        m_strPartNumber = m_strPartNumber.Replace("<Mc>", strMaterialCode)
                        m_strPartNumber = m_strPartNumber.Replace("<Md>", strMaterialDescription)
                    End If
                    ' Without an @ name, the part is named after the part number before the PN
                    ' prefix is added, which is the name mode 2 keeps.
                    If Not bUseNamePart Then
                        strNamePart = m_strPartNumber
                    End If
                    If m_bUsePNPrefix Then
                        m_strPartNumber = m_strPNPrefix & m_strPartNumber
                    End If
                End If
                If m_iAutoPartNumber = 0 Or m_iAutoPartNumber = 3 Then
                    strDescription = strDescription.Trim.Replace(ChrW(9), "")
                    'description
                    If Not bUseNamePart Then
                        ' In mode 0 this repeats the naming after the prefix was added, so the
                        ' name carries the PN prefix. In mode 3 the name is the part number as set
                        ' through the property.
                        strNamePart = m_strPartNumber
                    End If
                    m_strDescription = strDescription
                    m_strDescription = m_strDescription.Replace("<C>", m_strCodice)
                    m_strDescription = m_strDescription.Replace("<M>", m_strMatCode)
                    m_strDescription = m_strDescription.Replace("<N>", m_strNorma)
                    m_strDescription = m_strDescription.Replace("<ND>", m_strNormDescr)
                    m_strDescription = m_strDescription.Replace("<S>", m_dblThickness.ToString)
                    If m_strDescription.Contains("<Mc>") Or m_strDescription.Contains("<Md>") Then
                        ' The material lookup is reused when the part number step already made it.
                        If strMaterialCode = "" And strMaterialDescription = "" Then
                            GetMaterialInfo(strNormeFolder & strMaterialFolder & m_strFileMaterial, m_strMatCode, strMaterialCode, strMaterialDescription)
                        End If
                        m_strDescription = m_strDescription.Replace("<Mc>", strMaterialCode)
                        m_strDescription = m_strDescription.Replace("<Md>", strMaterialDescription)
                    End If
                End If
            End If
        End If
        ' An empty name is never applied. The part name is written to the part and to all its
        ' links.
        If m_iPartNameMode = 1 Then
            strNamePart = m_strDescription
        End If
        If strNamePart <> "" Then
            If m_iPartNameMode <> 2 Then
                If m_bAddUserNamePrefix Then
                    ' The user prefix is added only when missing, so repeated saves do not stack
                    ' it: prefix A- on A-Rib stays A-Rib.
                    If Not strNamePart.StartsWith(m_strUserNamePrefix) Then
                        strNamePart = m_strUserNamePrefix & strNamePart
                    End If
                End If
                m_objSteelLibShape.name = strNamePart
                Dim oCollection As Object = m_objSteelLibShape.Links()
                If Not oCollection Is Nothing Then
                    Dim j As Integer
                    For j = 1 To oCollection.Count
                        oCollection.Item(j).Name = strNamePart
                    Next ' j
                End If
            End If
        End If
        '
        'BOM information
        Dim cIZPart As IZPart = m_cIZSteelLibElement
        Try
            ' The density read before SetMaterialName is written back when no density was given,
            ' so the part keeps the density it had. A given density of 7.85 is written as 7850.
            Dim oIZPartProperty As IZPartProperty = m_cIZSteelLibElement
            'added 05-02-2008. Se si cambia norma o codice materiale modificare anche la densita.
            'infatti anche se MassDensity e' ReadOnly, se si cambie di norma (e quindi il materiale)
            'la densita e' azzerata benche MassDensity sia ReadOnly???
            Dim densityAsByuProperty As Double = oIZPartProperty.MassDensity
            'end added 05-02-2008
            If Val(m_cIZBaseApp.ApiVersion) >= 10 Then
                ' The material name is set only when the API version is 10 or above; Val reads the
                ' leading number of the version string.
                oIZPartProperty.SetMaterialName(m_strRibMaterial, False)
            End If
            If m_dblDensity > 0 Then
                oIZPartProperty.MassDensity = m_dblDensity * 1000
            Else
                oIZPartProperty.MassDensity = densityAsByuProperty
            End If
            Try
                ' The surface finish comes from the rib material in its material file. An empty
                ' finish or a failed lookup leaves the finish unchanged.
                Dim strMatFolder As String = GetMaterialFolder()
                If Not strMatFolder.EndsWith("\") Then strMatFolder = strMatFolder & "\"
                Dim strFileMaterial As String = strMatFolder & m_strRibFileMaterial
                Dim strFiniture As String = GetMaterialFiniture(strFileMaterial, m_strRibMaterial)
                If strFiniture <> "" Then
                    SetSurfaceFinish(m_cIZSteelLibElement, strFiniture)
                End If
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try

        ' BOM fields are written from the current field values, whether they came from the library
        ' or from the properties.
        cIZPart.BOMDescription = m_strDescription
        cIZPart.BOMPartNumber = m_strPartNumber
        cIZPart.IncludedInBOM = m_bAddToBOM

        ' With no custom data yet, an empty array of 51 entries is used; its blank titles are
        ' skipped below.
        If m_tDCustoms Is Nothing Then m_tDCustoms = New tCustomData(50) {}
        Try
            ' The standard properties are replaced on every save. Thickness is rounded to the
            ' dialog precision and written with a point, so 8.456 at precision 2 gives 8.46.
            Dim izApp As IZBaseAppOptions = m_cIZBaseApp
            Dim iPrecision As Integer = izApp.General.DialogPrecision
            AddCustomData(My.Resources.CUSTOM_MATERIAL, m_strMatCode)
            AddCustomData(My.Resources.CUSTOM_MEASURE, m_strCodice)
            AddCustomData(My.Resources.CUSTOM_NORME, m_strNorma)
            AddCustomData(My.Resources.CUSTOM_THICKNESS, Math.Round(m_dblThickness, iPrecision).ToString.Replace(",", "."))
        Catch ex As Exception
        End Try
        Dim tDCustoms(0) As tCustomData
        Try
            'prende i custom data da file dxf/dwg. Valido se part number e descrizione da file
            If GetCustomDefined(strNormeFolder, "SteelEndCap", m_iSteelType, tDCustoms, 0) Then
                Dim iMax As Integer = tDCustoms.Length - 1
                For i As Integer = 0 To iMax
                    If tDCustoms(i).strValue <> "" Then
                        tDCustoms(i).strValue = tDCustoms(i).strValue.Replace("<C>", m_strCodice)
                        tDCustoms(i).strValue = tDCustoms(i).strValue.Replace("<M>", m_strMatCode)
                        tDCustoms(i).strValue = tDCustoms(i).strValue.Replace("<N>", m_strNorma)
                        tDCustoms(i).strValue = tDCustoms(i).strValue.Replace("<ND>", m_strNormDescr)
                        tDCustoms(i).strValue = tDCustoms(i).strValue.Replace("<S>", m_dblThickness.ToString)
                        Dim strMC As String = ""
                        Dim strMD As String = ""
                        If tDCustoms(i).strValue.Contains("<Mc>") Or tDCustoms(i).strValue.Contains("<Md>") Then
                            Call GetMaterialInfo(strNormeFolder & strMaterialFolder & m_strFileMaterial, m_strMatCode, strMC, strMD)
                            tDCustoms(i).strValue = tDCustoms(i).strValue.Replace("<Mc>", strMC)
                            tDCustoms(i).strValue = tDCustoms(i).strValue.Replace("<Md>", strMD)
                        End If
                        ' File-defined properties are added with bReplace False, so a property the
                        ' part already has keeps its value.
                        AddCustomData(tDCustoms(i).strTitle, tDCustoms(i).strValue, False)
                    End If
                Next 'i
            End If
        Catch ex As Exception
        End Try
        ' Last come the held custom entries other than the standard titles and the length title.
        ' They are written with replace, so dialog values override file values; entries with an
        ' empty title or value are skipped.
        Try
            If Not m_tDCustoms Is Nothing Then
                If m_tDCustoms.Length > 0 Then
                    Dim iMax As Integer = m_tDCustoms.Length - 1
                    For i As Integer = 0 To iMax
                        If m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_MATERIAL And _
                                        m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_MEASURE And _
                                        m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_THICKNESS And _
                                        m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_NORME And _
                                        m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_LENGTH Then
                            If m_tDCustoms(i).strTitle <> "" And _
                                    m_tDCustoms(i).strValue <> "" Then
                                AddCustomData(m_tDCustoms(i).strTitle, m_tDCustoms(i).strValue)
                            End If
                        End If
                    Next 'i 
                End If
            End If
        Catch ex As Exception
        End Try
        ' The variable data is stored last, after the name and BOM fields.
        SetData()
        Return True
    End Function

    ''' <summary>
    ''' Binds the rib's W and L to the steel through expressions, so the rib follows the steel when
    ''' it changes. W is the steel's Sizebox width minus twice its e, so 200 and 10 give 180. L is
    ''' LRib for IShape steels and LRib + A/2 otherwise, so 150 and 100 give 200. A missing
    ''' parameter throws inside its Try and is skipped.
    ''' </summary>
    Private Sub SetSteelParamsExpression()
        Dim cSceneElem As IZSceneElement = m_cIZSteelLibElement
        Dim cParamMgr As IZParameterMgr = cSceneElem.ParameterMgr
        Dim cParam As IZParameter

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Set the WebWidth, the ribs thickness parameter 
        ' of the element to the height of the tube minus the bezels
        Try
            cParam = cParamMgr.GetParameterByName("W")
            cParam.Expression = "Parent\" & m_strSysSteelName & "\Shape1\Sizebox\Width - (Parent\" & m_strSysSteelName & "\Params\e * 2) "
        Catch ex As Exception
        End Try
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Try
            cParam = cParamMgr.GetParameterByName("L")
            If m_iSteelType = IPROSteels.SteelTypes.IShape Or m_iSteelType = IPROSteels.SteelTypes.IShapeRnd Then
                cParam.Expression = "Parent\" & m_strSysSteelName & "\Params\LRib"
            Else
                cParam.Expression = "Parent\" & m_strSysSteelName & "\Params\LRib + (Parent\" & m_strSysSteelName & "\Params\A / 2)"
            End If
        Catch ex As Exception
        End Try

        ' The rib's geometry is marked dirty before the scene update, so the new expressions are
        ' evaluated.
        m_cIZSteelLibElement.SetDirtyFlag(eZDirtyFlag.Z_DIRTY_GEOMETRY)
        m_cIZSceneDoc.Update()
    End Sub

    ''' <summary>
    ''' Attaches the rib's connector 0 to the steel at end m_iEndFound. A steel with fewer than two
    ''' connectors first gets its attach points created by IPROSteels and is updated. Any failure is
    ''' swallowed.
    ''' </summary>
    Private Sub ConnectToSteelAttachPnt()
        Try
            Dim cIZConnectorMgr As IZConnectorMgr = m_cIZSteelElement
            If cIZConnectorMgr.GetConnectorsCount < 2 Then
                Dim cSteel As New IPROSteels(m_cIZSteelElement, m_objSteelTShape.instanceshape)
                cSteel.CreateConnectors = True
                cSteel.CreateAttachPoints()
                m_cIZSteelElement.SetDirtyFlag(eZDirtyFlag.Z_DIRTY_GEOMETRY)
                m_cIZSceneDoc.Update()
            End If
            SetConnector.AttachElements(m_cIZSteelElement, _
                                         m_cIZSteelLibElement, m_iEndFound, 0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the model file named m_strLibModel with .ics, from the rib library folder, as a child
    ''' of the steel's parent. The rib is then a sibling of the steel, as GetSteelElement expects.
    ''' Returns True on success. Silent mode is on during the load and restored on every path: by
    ''' the Finally, or after the If when the file is missing.
    ''' </summary>
    Private Function InsertLibElement() As Boolean
        Dim izExtTools As IZBaseAppSetups
        izExtTools = m_cIZBaseApp
        Dim bPrevSilent As Boolean = izExtTools.SilentMode
        izExtTools.SilentMode = True
        Dim strSteelRibFolder As String = GetSteelRibLibFolder()
        Dim strSteelRibFile As String = strSteelRibFolder & m_strLibModel & ".ics"
        If File.Exists(strSteelRibFile) Then
            Try
                Dim parent As IZAssembly = m_cIZSteelElement.GetParent()
                m_cIZSteelLibElement = parent.AddChildFromExternalFile(strSteelRibFile, False)
                Dim objShape As Object = XformIZElementToTShape(m_objPage, m_cIZSteelLibElement)
                ' The instance shape is what m_objSteelLibShape holds for the late-bound calls.
                m_objSteelLibShape = objShape.instanceshape
                ' set the behavior of the new tshape
                SetShapeBehavior(m_objSteelLibShape, CLASS_ID)
                Return True
            Catch ex As Exception
                Exit Function
            Finally
                izExtTools.SilentMode = bPrevSilent
            End Try
        End If
        izExtTools.SilentMode = bPrevSilent
    End Function

    ''' <summary>
    ''' Places the rib on the chosen steel end. The end's Z from the steel's bounding box is
    ''' converted to system length units and taken as the point (0, 0, Z) in the steel's frame. The
    ''' steel's transform to parent brings that point into the parent's frame. The rib gets the
    ''' steel's orientation with that point as translation. At end 0 it is then turned half a turn
    ''' about the steel's -X axis through the point, so its Z runs the opposite way. A failed
    ''' bounding box leaves Z at 0.
    ''' </summary>
    Private Sub SetLibPosition()
        Dim boundPoint1Z, boundPoint2Z As Double
        Dim cIPROBoundingBox As New IPROElementBoundingBox(m_cIZSteelElement)
        If cIPROBoundingBox.CalculateBoundingBox(False) Then
            boundPoint1Z = cIPROBoundingBox.BoundPoint1.z
            boundPoint2Z = cIPROBoundingBox.BoundPoint2.z
            m_dblSteelLength = cIPROBoundingBox.DistZ
        End If
        Dim anchorZ As Double
        anchorZ = boundPoint2Z
        If m_iEndFound = 0 Then
            anchorZ = boundPoint1Z
        End If

        Dim dx1, dy1, dz1 As Double
        Dim cSceneElement As IZSceneElement = m_cIZSteelElement
        Dim railMatrix As IZMathMatrix = cSceneElement.GetTransformToParent
        railMatrix.GetTranslation(dx1, dy1, dz1)

        Dim cp As New ZMathPoint
        ' rail
        Dim cIPROUnits As New IPROUnits(m_cIZSteelElement)
        Dim unitAnchorZ As Double = cIPROUnits.ConvertUnits(Nothing, anchorZ, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        cp.Z = unitAnchorZ
        cp.TransformBy(railMatrix)
        Dim cLibSceneElement As IZSceneElement = m_cIZSteelLibElement
        With cLibSceneElement
            .SetPositionTransform(railMatrix)
            Dim matrix As IZMathMatrix = .GetPositionTransform
            matrix.SetTranslation(cp.X, cp.Y, cp.Z)
            .SetPositionTransform(matrix)
            If m_iEndFound = 0 Then
                Dim axis As New ZMathVector
                axis.X = -1.0# : axis.Y = 0.0# : axis.Z = 0.0#
                axis.TransformBy(matrix)
                Dim oMathUtil As IZMathUtility = m_cIZBaseApp
                Dim oRotationMatrix As IZMathMatrix = _
                                             oMathUtil.CreateRotationMathMatrixAboutAxis(PI, cp, axis)
                .ApplyTransform(oRotationMatrix)
            End If
        End With
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Name:          GetSteelData
    'Inputs:        shape
    'Outputs:       none
    'Description:   legge i dati del steel t-shape da inserire nel dialog
    Private Function GetSteelData(ByVal objShape As Object) As Boolean
        ' Accepts a shape whose first variable component is tagged Steel in name slot 1, or whose
        ' tag starts with Profil while number slot 0 is 0. Anything else, including a shape with
        ' no variable component, returns False and leaves the fields unchanged. Slots read:
        ' numbers 1 type, 2 S, 5 norm ID, 50 unit; names 13 to 19 norm, codice, data file,
        ' material, material file, norm description, user norm. SetData stores the rib's data in
        ' the same slots.
        If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then
            Dim objVar As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            If objVar.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Or _
                    (objVar.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") _
                    And objVar.Variable(EyeVariableComponentVariables.triNumber, 0).Value = 0) Then
                m_iSteelType = objVar.Variable(EyeVariableComponentVariables.triNumber, 1).Value
                m_iIDNorma = objVar.Variable(EyeVariableComponentVariables.triNumber, 5).Value
                m_dblS = objVar.Variable(EyeVariableComponentVariables.triNumber, 2).Value
                m_strNorma = objVar.Variable(EyeVariableComponentVariables.triName, 13).Value
                m_strCodice = objVar.Variable(EyeVariableComponentVariables.triName, 14).Value
                m_strDataFile = objVar.Variable(EyeVariableComponentVariables.triName, 15).Value
                m_strMatCode = objVar.Variable(EyeVariableComponentVariables.triName, 16).Value
                m_strFileMaterial = objVar.Variable(EyeVariableComponentVariables.triName, 17).Value
                m_strNormDescr = objVar.Variable(EyeVariableComponentVariables.triName, 18).Value
                m_strUserNormative = objVar.Variable(EyeVariableComponentVariables.triName, 19).Value
                m_iUnit = objVar.Variable(EyeVariableComponentVariables.triNumber, 50).Value
                If m_iUnit = ICAOCommon.UnitUtils.ICUnit.UNIT_UNDEFINED Then m_iUnit = ICAOCommon.UnitUtils.ICUnit.UNIT_MILLIMETER
            Else
                Return False
            End If
        Else
            'exit not an IronPRO Steel
            Return False
        End If
        Return True
    End Function

    'get Custom Data from a TShape
    Public Function GetCustomData() As tCustomData()
        ' Returns the rib's BOM custom properties in an array one entry longer than their count,
        ' filled from the last index down; the last entry stays empty. Any failure returns
        ' Nothing.
        Try
            With m_cIZSteelLibElement
                Dim oCustomPropMgr As IZCustomPropMgr = .GetBomCustomPropMgr(True)
                Dim tDCustoms(oCustomPropMgr.Count) As tCustomData
                For i As Integer = oCustomPropMgr.Count - 1 To 0 Step -1
                    Dim sTitle As String = ""
                    Dim oValue As Object = Nothing
                    oCustomPropMgr.GetAt(i, sTitle, oValue)
                    tDCustoms(i).strTitle = sTitle
                    tDCustoms(i).strValue = CStr(oValue)
                Next
                Return tDCustoms
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reads BOM description, part number, BOM flag and custom properties from the rib into the
    ''' fields. Assembly ribs return True without reading, and an error returns False. The array has
    ''' 26 entries, or the count plus 6 when the part has more than 25, so 30 properties give 36.
    ''' Spare entries keep empty titles, which SetBOMData skips, and a Nothing value is read as an
    ''' empty string.
    ''' </summary>
    Private Function GetBOMInformation() As Boolean
        If m_cIZSteelLibElement.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
            Return True
        End If
        Try
            Dim cIZElement As IZPart = m_cIZSteelLibElement
            m_strDescription = cIZElement.BOMDescription
            m_strPartNumber = cIZElement.BOMPartNumber
            m_bAddToBOM = cIZElement.IncludedInBOM
            With m_cIZSteelLibElement
                Dim oCustomPropMgr As IZCustomPropMgr = .GetBomCustomPropMgr(True)
                m_tDCustoms = New tCustomData(25) {}
                If oCustomPropMgr.Count > 25 Then
                    ReDim m_tDCustoms(oCustomPropMgr.Count + 5)
                End If
                For i As Integer = 0 To oCustomPropMgr.Count - 1
                    Dim sTitle As String = ""
                    Dim oValue As Object = Nothing
                    oCustomPropMgr.GetAt(i, sTitle, oValue)
                    m_tDCustoms(i).strTitle = sTitle
                    m_tDCustoms(i).strValue = If(oValue Is Nothing, "", oValue.ToString)
                Next
            End With
            Return True
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Sets one BOM custom property. The search runs from the last index down and stops at the
    ''' first title match. With bReplace, the match is removed and added again with the new value;
    ''' without it, the existing value stays. A title not found is added. Errors are swallowed.
    ''' </summary>
    Private Sub AddCustomData(ByVal strTitle As String, ByVal oValue As Object, Optional ByVal bReplace As Boolean = True)
        Try
            With m_cIZSteelLibElement
                Dim oCustomPropMgr As IZCustomPropMgr = .GetBomCustomPropMgr(True)
                Dim iIndex As Integer = -1
                For i As Integer = oCustomPropMgr.Count - 1 To 0 Step -1
                    Dim sTitle As String = ""
                    Dim oV As Object = Nothing
                    oCustomPropMgr.GetAt(i, sTitle, oV)
                    If sTitle = strTitle Then
                        iIndex = i
                        Exit For
                    End If
                Next
                If iIndex >= 0 Then
                    If bReplace Then
                        oCustomPropMgr.RemoveAt(iIndex)
                        oCustomPropMgr.AddCustomProp(strTitle, oValue, True) 'bforce
                    End If
                Else
                    oCustomPropMgr.AddCustomProp(strTitle, oValue, True) 'bforce
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the fields in the rib's first variable component, creating it if missing. Name slots
    ''' 0 and 1 hold the IronPRO and SteelLibRib tags that GetData checks. Booleans are stored
    ''' through CInt, so True is -1 and False is 0; GetData reads any nonzero value back as True.
    ''' </summary>
    Private Sub SetData()
        Dim oHistory As Object
        If m_objSteelLibShape.Components(EyeShapeComponentTypes.triVariable).Count = 0 Then
            oHistory = m_objSteelLibShape.Components(EyeShapeComponentTypes.triVariable).Add()
        Else
            oHistory = m_objSteelLibShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
        End If
        oHistory.Variable(EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        oHistory.Variable(EyeVariableComponentVariables.triName, 1).Value = "SteelLibRib"

        oHistory.Variable(EyeVariableComponentVariables.triNumber, 0).Value = 0
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 1).Value = m_iSteelType
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 2).Value = m_dblS
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 3).Value = m_iPartNameMode
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 4).Value = m_iAutoPartNumber
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 5).Value = m_iIDNorma
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 6).Value = m_dblThickness
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 7).Value = m_iRibType
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 8).Value = m_iPlacement
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 9).Value = m_dblChamferRound
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 10).Value = m_iEndFound
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 11).Value = m_dblOffsetW1
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 12).Value = m_dblOffsetW2
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 13).Value = m_dblOffsetL1
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 14).Value = m_dblOffsetL2
        oHistory.Variable(EyeVariableComponentVariables.triName, 10).Value = m_strLibModel
        oHistory.Variable(EyeVariableComponentVariables.triName, 11).Value = m_strSysSteelName
        oHistory.Variable(EyeVariableComponentVariables.triName, 13).Value = m_strNorma
        oHistory.Variable(EyeVariableComponentVariables.triName, 14).Value = m_strCodice
        oHistory.Variable(EyeVariableComponentVariables.triName, 15).Value = m_strDataFile
        oHistory.Variable(EyeVariableComponentVariables.triName, 16).Value = m_strRibMaterial
        oHistory.Variable(EyeVariableComponentVariables.triName, 17).Value = m_strRibFileMaterial
        oHistory.Variable(EyeVariableComponentVariables.triName, 18).Value = m_strNormDescr
        oHistory.Variable(EyeVariableComponentVariables.triName, 19).Value = m_strUserNormative
        'added 29-01-2013
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 47).Value = CInt(m_bUsePNPrefix)
        oHistory.Variable(EyeVariableComponentVariables.triName, 47).Value = m_strPNPrefix

        oHistory.Variable(EyeVariableComponentVariables.triNumber, 48).Value = CInt(m_bAddUserNamePrefix)
        oHistory.Variable(EyeVariableComponentVariables.triName, 48).Value = m_strUserNamePrefix
        '29-11-2013
        oHistory.Variable(EyeVariableComponentVariables.triNumber, 50).Value = m_iUnit
    End Sub

    ''' <summary>
    ''' Reads back what SetData stored, but only from a component tagged SteelLibRib in name slot 1.
    ''' Otherwise it returns False and EditRib stops.
    ''' </summary>
    Private Function GetData() As Boolean
        If m_objSteelLibShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then
            Dim objShape As Object = m_objSteelLibShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            If objShape.Variable(EyeVariableComponentVariables.triName, 1).Value = "SteelLibRib" Then
                m_iSteelType = objShape.Variable(EyeVariableComponentVariables.triNumber, 1).Value
                m_iIDNorma = objShape.Variable(EyeVariableComponentVariables.triNumber, 5).Value
                m_dblS = objShape.Variable(EyeVariableComponentVariables.triNumber, 2).Value
                m_iPartNameMode = objShape.Variable(EyeVariableComponentVariables.triNumber, 3).value
                m_iAutoPartNumber = objShape.Variable(EyeVariableComponentVariables.triNumber, 4).Value
                m_dblThickness = objShape.Variable(EyeVariableComponentVariables.triNumber, 6).Value
                m_iRibType = objShape.Variable(EyeVariableComponentVariables.triNumber, 7).Value
                m_iPlacement = objShape.Variable(EyeVariableComponentVariables.triNumber, 8).Value
                m_dblChamferRound = objShape.Variable(EyeVariableComponentVariables.triNumber, 9).Value
                m_iEndFound = objShape.Variable(EyeVariableComponentVariables.triNumber, 10).Value
                m_dblOffsetW1 = objShape.Variable(EyeVariableComponentVariables.triNumber, 11).Value
                m_dblOffsetW2 = objShape.Variable(EyeVariableComponentVariables.triNumber, 12).Value
                m_dblOffsetL1 = objShape.Variable(EyeVariableComponentVariables.triNumber, 13).Value
                m_dblOffsetL2 = objShape.Variable(EyeVariableComponentVariables.triNumber, 14).Value
                m_strLibModel = objShape.Variable(EyeVariableComponentVariables.triName, 10).Value
                ' The model in place and the steel it is bound to, as PlaceLibElement and the
                ' parameter expressions of the drop left them.
                m_strPreviousLibModel = m_strLibModel
                m_strSysSteelName = objShape.Variable(EyeVariableComponentVariables.triName, 11).Value
                m_strNorma = objShape.Variable(EyeVariableComponentVariables.triName, 13).Value
                m_strCodice = objShape.Variable(EyeVariableComponentVariables.triName, 14).Value
                m_strDataFile = objShape.Variable(EyeVariableComponentVariables.triName, 15).Value
                m_strRibMaterial = objShape.Variable(EyeVariableComponentVariables.triName, 16).Value
                m_strRibFileMaterial = objShape.Variable(EyeVariableComponentVariables.triName, 17).Value
                m_strNormDescr = objShape.Variable(EyeVariableComponentVariables.triName, 18).Value
                m_strUserNormative = objShape.Variable(EyeVariableComponentVariables.triName, 19).Value
                'added 29-01-2013
                m_bUsePNPrefix = objShape.Variable(EyeVariableComponentVariables.triNumber, 47).Value
                m_strPNPrefix = objShape.Variable(EyeVariableComponentVariables.triName, 47).Value

                m_bAddUserNamePrefix = objShape.Variable(EyeVariableComponentVariables.triNumber, 48).Value
                m_strUserNamePrefix = objShape.Variable(EyeVariableComponentVariables.triName, 48).Value
                '29-11-2013
                m_iUnit = objShape.Variable(EyeVariableComponentVariables.triNumber, 50).Value
                If m_iUnit = ICAOCommon.UnitUtils.ICUnit.UNIT_UNDEFINED Then m_iUnit = ICAOCommon.UnitUtils.ICUnit.UNIT_MILLIMETER
                ' The previous placement is set to the stored one, so UpdatePlacement turns the
                ' rib only when the dialog changes the placement.
                m_iPrevPlacement = m_iPlacement
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the steel the rib is bound to (by its system name, among the rib's siblings), so that an
    ''' edit binds, turns and attaches the rib as the drop did.
    ''' </summary>
    Private Sub GetSteelElement()
        ' At the top of the scene the parent may be Nothing or the call may throw: the steel is then not known.
        Dim cIZParent As IZElement = Nothing
        Try
            cIZParent = m_cIZSteelLibElement.GetParent
        Catch ex As Exception
        End Try
        If cIZParent Is Nothing Then Exit Sub
        ' Siblings are walked with GetFirstChild and GetNextChild on the parent, and the first one
        ' with the stored system name is taken. When none matches, both steel fields keep their
        ' values.
        Dim cIZChild As IZElement = cIZParent.GetFirstChild
        Do While Not cIZChild Is Nothing
            If cIZChild.SystemName = m_strSysSteelName Then
                m_cIZSteelElement = cIZChild
                m_objSteelTShape = XformIZElementToTShape(m_objPage, cIZChild)
                Exit Do
            End If
            cIZChild = cIZParent.GetNextChild
        Loop
    End Sub

    ''' <summary>
    ''' Fills m_tDCustoms from the given element's custom properties at indices 1 to Count, in an
    ''' array of Count+1 entries, so index 0 stays empty.
    ''' </summary>
    Private Function GetCustomData(ByVal cIZElem As IZElement) As Boolean
        Dim cIZCustomPropMgr As IZCustomPropMgr = cIZElem.GetBomCustomPropMgr(True)
        ReDim m_tDCustoms(cIZCustomPropMgr.Count)
        For i As Integer = 1 To cIZCustomPropMgr.Count
            Dim sTitle As String = ""
            Dim sValue As String = ""
            cIZCustomPropMgr.GetAt(i, sTitle, sValue)
            m_tDCustoms(i).strTitle = sTitle
            m_tDCustoms(i).strValue = sValue
        Next
    End Function

End Class
