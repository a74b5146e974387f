' Places and edits an end cap, a part loaded from a cap library, on a steel profile in an IronCAD
' scene, and keeps the cap's parameters, position, name and BOM data tied to that steel. A drop
' onto a steel and a double click on an existing cap both pass a licence check and then fill this
' instance's fields: from the steel's variables on a drop, and from the cap's own stored variables
' on an edit. The instance is then handed to dlgSteelLibCap. PlaceCapElement must run before
' UpdateParams and SetBOMData, because those two work on the cap element and shape that it
' creates. SetData writes the settings into the cap's variable component, and GetData reads them
' back on the next edit.
Imports IRO = Interop.ICApiIronCAD
Imports IRI = IronCADCOMInterop

Imports ICAOCommon
Imports IPROMain

''' <summary>
''' COM identity of the add-in. CLASS_ID below repeats this same GUID, and InsertCapLibElement
''' registers it as the new cap shape's behaviour, which is how IronCAD routes the cap's PreUpdate
''' and Update calls to this class.
''' </summary>
<System.Runtime.InteropServices.Guid("BB3B3DDC-0992-4AF8-ACCF-C9F048EB5B21"), _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
 System.Runtime.InteropServices.ProgId("Profilati.IPROSteelLibCap")> _
Public Class IPROSteelLibCap

    ''' <summary>
    ''' Must stay equal to the Guid attribute above, because SetShapeBehavior binds each inserted
    ''' cap to this class through it.
    ''' </summary>
    Private Const CLASS_ID As String = "{BB3B3DDC-0992-4AF8-ACCF-C9F048EB5B21}"

    ''' <summary>
    ''' Filled from the application's ActiveDoc each time a drop or edit starts. Update, Redraw and
    ''' the math calls all go through it.
    ''' </summary>
    Private m_cIZSceneDoc As IRO.IZSceneDoc
    Private m_cIZBaseApp As IRO.IZBaseApp
    ''' <summary>
    ''' Tree shape of the steel: the dropped-on part on a drop, or the sibling found by
    ''' GetSteelElement on an edit. Its instanceshape holds the steel's variables.
    ''' </summary>
    Private m_objSteelTShape As Object
    ''' <summary>
    ''' Steel as a scene element. The cap is positioned on it, connected to it and inserted under
    ''' its parent.
    ''' </summary>
    Private m_cIZSteelElement As IRO.IZElement

    ''' <summary>
    ''' Instance shape of the cap, set on edit from the double-clicked part or after insertion from
    ''' the new element. It carries the variables that SetData writes.
    ''' </summary>
    Private m_objSteelCapShape As Object
    ''' <summary>
    ''' The cap element itself. It stays Nothing until PlaceCapElement inserts the cap or EditCap
    ''' takes it from the selection, and most methods do nothing useful while it is Nothing.
    ''' </summary>
    Private m_cIZSteelCapElement As IRO.IZElement
    Private m_objPage As Object

    ''' <summary>
    ''' System name of the steel, used both to find the steel again among the cap's siblings and
    ''' inside the "Parent\&lt;name&gt;\..." parameter expressions.
    ''' </summary>
    Private m_strSysSteelName As String
    ''' <summary>
    ''' Steel type read from the steel's variable number 1. Types 10, 11, 12, 13 and 16 stop the
    ''' drop before the dialog opens. The type also keys the library's part number and custom data
    ''' lookups.
    ''' </summary>
    Private m_iSteelType As Integer
    Private m_strNorma As String
    Private m_strNormDescr As String
    Private m_iIDNorma As Integer
    Private m_strDataFile As String
    Private m_strCodice As String
    Private m_strUserNormative As String
    Private m_strMatCode As String
    ''' <summary>
    ''' Value of the steel's variable number 2, passed through unchanged into the cap's variable
    ''' number 2.
    ''' </summary>
    Private m_dblS As Double
    Private m_dblSteelLength As Double
    Private m_strFileMaterial As String
    ''' <summary>
    ''' Unit code stored with the data; UNDEFINED is turned into MILLIMETERS when read.
    ''' </summary>
    Private m_iUnit As ICAOCommon.UnitUtils.ICUnit
    ''' <summary>
    ''' Library model name. It becomes the file name of the .ics cap part inside the cap library
    ''' folder.
    ''' </summary>
    Private m_strLibModel As String
    ''' <summary>
    ''' Model that was last placed. PlaceCapElement compares it with m_strLibModel to decide whether
    ''' the cap must be removed and inserted again.
    ''' </summary>
    Private m_strPreviousLibModel As String

    ''' <summary>
    ''' Which steel end carries the cap: 0 is the end at BoundPoint1.z of the bounding box and 1 the
    ''' end at BoundPoint2.z. SetCapPosition and ConnectToSteelAttachPnt both use it.
    ''' </summary>
    Private m_iEndFound As Integer
    Private m_dblThickness As Double
    ''' <summary>
    ''' Placement: 0 selects the external cap parameters, and any other value the internal ones (see
    ''' UpdateParams).
    ''' </summary>
    Private m_iPlacement As Integer
    ''' <summary>
    ''' Cap type 0 to 3. It sets the two suppression parameters and, for an internal cap, decides
    ''' whether BlendChamfer takes a value or follows the steel's RInt.
    ''' </summary>
    Private m_iCapType As Integer
    Private m_dblChamferRound As Double
    Private m_strCapMaterial As String
    Private m_strCapFileMaterial As String

    ''' <summary>
    ''' Kept only when positive (see Density), and scaled by 1000 when written to the part's
    ''' MassDensity.
    ''' </summary>
    Private m_dblDensity As Double
    Private m_strTexture As String
    Private m_dblOffsetW1 As Double
    Private m_dblOffsetW2 As Double
    Private m_dblOffsetL1 As Double
    Private m_dblOffsetL2 As Double

    'BOM data
    Private m_strPartNumber As String
    Private m_strDescription As String
    Private m_bAddToBOM As Boolean
    Private m_bUsePNPrefix As Boolean
    Private m_strPNPrefix As String
    ''' <summary>
    ''' Part number mode: 1 skips all library part number and description work, 0 fills both, 2 only
    ''' the part number, 3 only the description.
    ''' </summary>
    Private m_iAutoPartNumber As Integer
    ''' <summary>
    ''' Name mode: 1 names the cap from the description, 2 leaves the shape's name untouched, 0 uses
    ''' the name derived from the part number template.
    ''' </summary>
    Private m_iPartNameMode As Integer
    Private m_strUserNamePrefix As String
    Private m_bAddUserNamePrefix As Boolean

    ''' <summary>
    ''' User custom data list. SetBOMData writes it back onto the cap, except for the standard
    ''' titles, which always come from the steel data.
    ''' </summary>
    Private m_tDCustoms() As tCustomData

    Private Const dMinOffset As Double = 0.00001

    Public ReadOnly Property Page() As Object
        Get
            Page = m_objPage
        End Get
    End Property

    Public ReadOnly Property IZBaseApp() As IRO.IZBaseApp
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

    Public Property CapThickness() As Double
        Get
            CapThickness = m_dblThickness
        End Get
        Set(ByVal value As Double)
            m_dblThickness = value
        End Set
    End Property

    Public Property OffsetW1() As Double
        Get
            OffsetW1 = m_dblOffsetW1
        End Get
        Set(ByVal value As Double)
            m_dblOffsetW1 = value
        End Set
    End Property

    Public Property OffsetW2() As Double
        Get
            OffsetW2 = m_dblOffsetW2
        End Get
        Set(ByVal value As Double)
            m_dblOffsetW2 = value
        End Set
    End Property

    Public Property OffsetL1() As Double
        Get
            OffsetL1 = m_dblOffsetL1
        End Get
        Set(ByVal value As Double)
            m_dblOffsetL1 = value
        End Set
    End Property

    Public Property OffsetL2() As Double
        Get
            OffsetL2 = m_dblOffsetL2
        End Get
        Set(ByVal value As Double)
            m_dblOffsetL2 = value
        End Set
    End Property

    Public Property PlacementType() As Integer
        Get
            PlacementType = m_iPlacement
        End Get
        Set(ByVal value As Integer)
            m_iPlacement = value
        End Set
    End Property

    Public Property LibModelName() As String
        Get
            LibModelName = m_strLibModel
        End Get
        Set(ByVal value As String)
            m_strLibModel = value
        End Set
    End Property

    Public Property CapType() As Integer
        Get
            CapType = m_iCapType
        End Get
        Set(ByVal value As Integer)
            m_iCapType = value
        End Set
    End Property

    Public Property CapChamferRound() As Double
        Get
            CapChamferRound = m_dblChamferRound
        End Get
        Set(ByVal value As Double)
            m_dblChamferRound = value
        End Set
    End Property

    Public Property CapFileMaterial() As String
        Get
            CapFileMaterial = m_strCapFileMaterial
        End Get
        Set(ByVal value As String)
            m_strCapFileMaterial = value
        End Set
    End Property

    Public Property CapMaterial() As String
        Get
            CapMaterial = m_strCapMaterial
        End Get
        Set(ByVal value As String)
            m_strCapMaterial = value
        End Set
    End Property

    Public Property PartNumber() As String
        Get
            PartNumber = m_strPartNumber
        End Get
        Set(ByVal value As String)
            m_strPartNumber = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = m_strDescription
        End Get
        Set(ByVal value As String)
            m_strDescription = value
        End Set
    End Property

    Public Property AddToBOM() As Boolean
        Get
            AddToBOM = m_bAddToBOM
        End Get
        Set(ByVal value As Boolean)
            m_bAddToBOM = value
        End Set
    End Property

    Public Property AddPrefixTOPartNumber() As Boolean
        Get
            AddPrefixTOPartNumber = m_bUsePNPrefix
        End Get
        Set(ByVal value As Boolean)
            m_bUsePNPrefix = value
        End Set
    End Property

    Public Property PrefixPartNumber() As String
        Get
            PrefixPartNumber = m_strPNPrefix
        End Get
        Set(ByVal value As String)
            m_strPNPrefix = value
        End Set
    End Property

    Public Property AddPrefixTOUserName() As Boolean
        Get
            AddPrefixTOUserName = m_bAddUserNamePrefix
        End Get
        Set(ByVal value As Boolean)
            m_bAddUserNamePrefix = value
        End Set
    End Property

    Public Property PrefixUserName() As String
        Get
            PrefixUserName = m_strUserNamePrefix
        End Get
        Set(ByVal value As String)
            m_strUserNamePrefix = value
        End Set
    End Property

    Public Property PartNumberAuto() As Integer
        Get
            PartNumberAuto = m_iAutoPartNumber
        End Get
        Set(ByVal value As Integer)
            m_iAutoPartNumber = value
        End Set
    End Property

    Public Property PartNameMode() As Integer
        Get
            PartNameMode = m_iPartNameMode
        End Get
        Set(ByVal value As Integer)
            m_iPartNameMode = value
        End Set
    End Property

    Public Property CustomData() As tCustomData()
        Get
            CustomData = m_tDCustoms
        End Get
        Set(ByVal value As tCustomData())
            m_tDCustoms = value
        End Set
    End Property

    Public Property Density() As Double
        Get
            Density = m_dblDensity
        End Get
        Set(ByVal value As Double)
            ' Zero or negative values are ignored and the old density is kept, so SetBOMData's
            ' m_dblDensity > 0 test only fails when no positive value was ever set.
            If value > 0 Then m_dblDensity = value
        End Set
    End Property

    Public Property Texture() As String
        Get
            Texture = m_strTexture
        End Get
        Set(ByVal value As String)
            m_strTexture = value
        End Set
    End Property

    Public ReadOnly Property SteelEndCapElement() As Interop.ICApiIronCAD.IZElement
        Get
            SteelEndCapElement = m_cIZSteelCapElement
        End Get
    End Property

    ''' <summary>
    ''' Entry point for a drop from the catalogue. It resolves the application object, checks the
    ''' licence and only then hands over to PlaceDroppedCap.
    ''' </summary>
    Sub OnDragDropCreateSteelEndCap(ByVal pDragDropHook As Object)
        Dim oIPROLic As New IPROMain.IPROLic

        Dim lRet As Long = 0
        Dim tSData As Long = 0
        Dim bStat As Boolean = False

        ' Late-bound application object from the hook. Its two possible application properties are
        ' tried in turn below.
        Dim m_objIronCADApp As Object = pDragDropHook.application

        Try
            ' Each lookup sits in its own Try, so an application object that lacks one of the two
            ' properties just leaves m_cIZBaseApp Nothing instead of throwing.
            m_cIZBaseApp = m_objIronCADApp.ZIronCADApp
        Catch ex As Exception
        End Try
        Try
            If m_cIZBaseApp Is Nothing Then m_cIZBaseApp = m_objIronCADApp.ZInovateApp
        Catch ex As Exception
        End Try


        ' Two licence paths: the add-in build asks for an IronCAD add-in licence type, and any
        ' other build verifies the licence file in the application folder.
        If oIPROLic.IsIronCADAddinVersion Then
            oIPROLic.SilentMode = False

            Select Case oIPROLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                ' Only the full and the trial IronCAD licence types enable the cap. Any other
                ' result leaves bStat False.
                Case IPROMain.IPROLic.LicenseAddinType.ENUM_ST_IronCAD, IPROMain.IPROLic.LicenseAddinType.ENUM_ST_IronCADTrial
                    bStat = True
            End Select
        Else
            oIPROLic.SilentMode = False
            lRet = oIPROLic.verifyLicense(Utils.GetAppFolder & "\IronPROXT.lic", "", tSData)
            ' The file check passes only when the returned value minus the tSData output equals
            ' this fixed constant.
            If (lRet - tSData) <> 15061985 Then
                bStat = False
            Else
                bStat = True
            End If
        End If

        If bStat Then
            PlaceDroppedCap(pDragDropHook, m_cIZBaseApp)
        End If
    End Sub

    ''' <summary>
    ''' What the drop does once the licence check has passed, with the application it found: the
    ''' cap takes the data of the steel under the drop and its nearer end, and dlgSteelLibCap opens.
    ''' </summary>
    Friend Sub PlaceDroppedCap(ByVal pDragDropHook As Object, ByVal cIZBaseApp As IRO.IZBaseApp)
        ' Stored before the dialog lookup because every later step (dialog manager, ActiveDoc,
        ' unit and math utilities) uses this application.
        m_cIZBaseApp = cIZBaseApp
        'lancio la dialog
        Dim oIPRODialogMgr As New IPRODialogMgr.IPRODialogMgr
        Dim oIPROSteelDial As dlgSteelLibCap = oIPRODialogMgr.GetIPRODialog(m_cIZBaseApp, "dlgSteelLibCap")
        ' Only one IronPRO dialog may be open: an existing cap dialog is brought forward and the
        ' drop ends, and any other open dialog also ends the drop.
        If oIPROSteelDial Is Nothing Then
            'Verify that no Other Dialogs are open. Only one Dialog can be at any time.
            If oIPRODialogMgr.AreAllDialogsClosed(m_cIZBaseApp) = False Then
                Exit Sub
            End If
        Else
            oIPROSteelDial.WindowState = Windows.Forms.FormWindowState.Normal
            oIPROSteelDial.Activate()
            oIPROSteelDial.Focus()
            Exit Sub
        End If

        m_objPage = pDragDropHook.page
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc()

        If Not pDragDropHook.HitElement Is Nothing Then
            ' The hit element's part is what the cap will attach to. Drops on empty space, or on
            ' parts that are not IronPRO steels, do nothing.
            m_objSteelTShape = pDragDropHook.HitElement.Part(True)

            If Utils.isAnIronPROSteel(m_objSteelTShape.instanceshape) Then
                m_cIZSteelElement = Utils.XFormTShapeToIZElement(m_cIZSceneDoc, pDragDropHook.HitElement.Part(True))

                ' GetSteelData fills the norm, code, material, type and unit fields from the
                ' steel's variables. A steel whose variables are not recognised stops the drop
                ' here.
                If Me.GetSteelData(m_objSteelTShape.instanceshape) Then
                    If (m_iSteelType = 10) Or (m_iSteelType = 11) Or (m_iSteelType = 12) Or (m_iSteelType = 13) Or (m_iSteelType = 16) Then
                        Exit Sub
                    End If

                    'upgrade delle vecchie versioni di steel (<=1.0.0.5) --------------------------------
                    If m_objSteelTShape.instanceshape.Components(IRI.EyeShapeComponentTypes.triParameters).Count = 0 Then
                        ' Steels with no parameters component, or with fewer than 2 parameters,
                        ' have their parameters rebuilt through IPROSteels.UpdateParams before the
                        ' cap reads them.
                        Dim oIPROSteel As IPROSteels = New IPROSteels(m_cIZSteelElement, m_objSteelTShape.instanceshape)
                        oIPROSteel.UpdateParams()
                    Else                            'Non ha il parametro che categorizza le varie librerie --> è vecchio e lo aggiorno
                        Dim oCompParams As Object = m_objSteelTShape.instanceshape.Components(IRI.EyeShapeComponentTypes.triParameters).Item(1)
                        If oCompParams.NumberOfParameters < 2 Then
                            Dim oIPROSteel As IPROSteels = New IPROSteels(m_cIZSteelElement, m_objSteelTShape.instanceshape)
                            oIPROSteel.UpdateParams()
                        End If
                    End If

                    'Setto il nome del sistema di Steel
                    m_strSysSteelName = m_cIZSteelElement.SystemName

                    Dim dblHitZ As Double = pDragDropHook.HitElement.PickPointZ
                    ' A new cap starts with the steel's material code and material file. The
                    ' dialog can change these later, and SetData stores them in the cap's slots 16
                    ' and 17.
                    m_strCapMaterial = m_strMatCode
                    m_strCapFileMaterial = m_strFileMaterial

                    Dim dblSEndZ1 As Double
                    Dim dblSEndZ2 As Double

                    ' If the bounding box cannot be computed, both end z values stay 0 and the
                    ' nearer-end test below always ends on m_iEndFound = 1.
                    Dim oIPROElementBoundingBox As IPROElementBoundingBox = New IPROElementBoundingBox(m_cIZSteelElement)
                    If oIPROElementBoundingBox.CalculateBoundingBox(False) Then
                        dblSEndZ1 = oIPROElementBoundingBox.BoundPoint1.z
                        dblSEndZ2 = oIPROElementBoundingBox.BoundPoint2.z
                        m_dblSteelLength = oIPROElementBoundingBox.DistZ
                    End If

                    'mi calcolo quale delle 2 estremità del profilo è la più vicina 
                    'al punto dove ho lanciato la dialog per capire su quale estremità
                    'devo attaccare il tappo
                    Dim dblSEndZ As Double = dblSEndZ2
                    ' Default is the second end. The first wins only when it is strictly nearer.
                    ' For example, with ends at z 0 and 1000, a pick at z 900 gives distances 900
                    ' and 100 and keeps end 1, while a pick at z 100 gives 100 and 900 and picks
                    ' end 0. A tie keeps end 1.
                    m_iEndFound = 1

                    Dim dbl1 As Double = Math.Abs(dblSEndZ1 - dblHitZ)
                    Dim dbl2 As Double = Math.Abs(dblSEndZ2 - dblHitZ)
                    If dbl1 < dbl2 Then
                        dblSEndZ = dblSEndZ1
                        m_iEndFound = 0
                    End If

                    'lancio la dialog
                    Dim hWnd As Integer = pDragDropHook.application.hwnd
                    ' The dialog is shown as owned by the IronCAD main window, through its window
                    ' handle.
                    Dim oWin32Frame As New Win32HWNDWrapper(hWnd)
                    Dim oNewSteelDial As New dlgSteelLibCap

                    ' Registering the dialog before Show is what later lets GetIPRODialog find it
                    ' and refuse a second drop or edit.
                    oIPRODialogMgr.StoreIPRODialog(m_cIZBaseApp, oNewSteelDial, "dlgSteelLibCap")
                    oNewSteelDial.IPROSteelLibCap = Me
                    oNewSteelDial.Show(oWin32Frame)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entry point for a double click on an existing cap. It uses the same application lookup and
    ''' licence check as the drop, then hands over to EditCap.
    ''' </summary>
    Public Sub DblClick(objPart As Object, ByVal x As Long, ByVal Y As Long)
        Dim oIPROLic As New IPROMain.IPROLic

        Dim lRet As Long = 0
        Dim tSData As Long = 0
        Dim bStat As Boolean = False

        Dim m_objIronCADApp As Object = objPart.application

        Try
            m_cIZBaseApp = m_objIronCADApp.ZIronCADApp
        Catch ex As Exception
        End Try
        Try
            If m_cIZBaseApp Is Nothing Then m_cIZBaseApp = m_objIronCADApp.ZInovateApp
        Catch ex As Exception
        End Try

        If oIPROLic.IsIronCADAddinVersion Then
            oIPROLic.SilentMode = False

            Select Case oIPROLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.ENUM_ST_IronCAD, IPROMain.IPROLic.LicenseAddinType.ENUM_ST_IronCADTrial
                    bStat = True
            End Select
        Else
            oIPROLic.SilentMode = False
            lRet = oIPROLic.verifyLicense(Utils.GetAppFolder & "\IronPROXT.lic", "", tSData)
            If (lRet - tSData) <> 15061985 Then
                bStat = False
            Else
                bStat = True
            End If
        End If

        If bStat Then
            EditCap(objPart, m_cIZBaseApp)
        End If
    End Sub

    ''' <summary>
    ''' What the double click does once the licence check has passed, with the application it
    ''' found: the selected cap's stored data and BOM are read and dlgSteelLibCap opens on them.
    ''' </summary>
    Friend Sub EditCap(ByVal objPart As Object, ByVal cIZBaseApp As IRO.IZBaseApp)
        ' Same single-dialog rule as PlaceDroppedCap: an open cap dialog is brought forward, and
        ' any other open dialog stops the edit.
        m_cIZBaseApp = cIZBaseApp
        'lancio la dialog
        Dim oIPRODialogMgr As New IPRODialogMgr.IPRODialogMgr
        Dim oIPROSteelDial As dlgSteelLibCap = oIPRODialogMgr.GetIPRODialog(m_cIZBaseApp, "dlgSteelLibCap")
        If oIPROSteelDial Is Nothing Then
            'Verify that no Other Dialogs are open. Only one Dialog can be at any time.
            If oIPRODialogMgr.AreAllDialogsClosed(m_cIZBaseApp) = False Then
                Exit Sub
            End If
        Else
            oIPROSteelDial.WindowState = Windows.Forms.FormWindowState.Normal
            oIPROSteelDial.Activate()
            oIPROSteelDial.Focus()
            Exit Sub
        End If

        m_objSteelCapShape = objPart
        ' On an edit there is no drop hook, so the page is taken from the part's application.
        m_objPage = m_objSteelCapShape.application.activepage
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc()

        'recupero l'elemento selezionato
        Try
            ' The cap element is taken from the first selected element, not from objPart. With
            ' nothing selected, or if the selection call throws, the field keeps its earlier
            ' value, and on a new instance that value is Nothing, so no dialog opens.
            Dim oselMgr As IRO.IZSelectionMgr = m_cIZSceneDoc.SelectionMgr
            Dim oSelectedElements As Object = oselMgr.GetSelectedElements()
            If Not oSelectedElements Is Nothing Then
                If oSelectedElements.length > 0 Then
                    m_cIZSteelCapElement = oSelectedElements(0)
                End If
            End If
        Catch e As Exception
        End Try

        If Not m_cIZSteelCapElement Is Nothing Then
            ' GetData fails unless the shape's variables carry the "SteelLibCap" marker, which
            ' stops edits on unrelated parts.
            If Me.GetData() Then
                GetSteelElement()
                ' The material tokens and the "Material" property are the steel's, as on the drop.
                If m_objSteelTShape IsNot Nothing Then Me.GetSteelData(m_objSteelTShape.instanceshape)
                ' The dialog opens only once the BOM fields and the custom property list have been
                ' read without error.
                If Me.GetBOMInformation() Then
                    Dim hWnd As Integer = m_objSteelCapShape.application.hwnd
                    Dim oWin32Frame As New Win32HWNDWrapper(hWnd)
                    Dim oNewSteelDial As New dlgSteelLibCap

                    oIPRODialogMgr.StoreIPRODialog(m_cIZBaseApp, oNewSteelDial, "dlgSteelLibCap")
                    oNewSteelDial.IPROSteelLibCap = Me
                    ' Tells the dialog it is editing an existing cap rather than placing a new
                    ' one.
                    oNewSteelDial.OnEdit = True
                    oNewSteelDial.Show(oWin32Frame)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' IronCAD calls PreUpdate and Update on the cap's add-on (SetShapeBehavior routes them here).
    ''' The cap follows the steel through its parameter expressions, so there is nothing to do.
    ''' </summary>
    Public Sub PreUpdate(ByVal objShape As Object)
    End Sub

    ''' <summary>
    ''' Intentionally empty, like PreUpdate.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
    End Sub

    ''' <summary>
    ''' Removes the cap element, if one exists, and clears the field, so that a later
    ''' PlaceCapElement would insert a fresh one. Errors from the removal are swallowed, and the
    ''' page is refreshed in every case.
    ''' </summary>
    Public Sub DeleteCapLibElement()
        If Not m_cIZSteelCapElement Is Nothing Then
            Try
                Try
                    m_cIZSteelCapElement.RemoveEx(False)
                Catch ex As Exception
                End Try
                m_cIZSteelCapElement = Nothing
            Catch ex As Exception
            End Try
        End If

        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Creates or reuses the cap and binds it to the steel. It returns True only when a cap element
    ''' exists at the end and no step threw. Any exception ends it with the default False.
    ''' </summary>
    Public Function PlaceCapElement() As Boolean
        Try
            ' The first placement has no previous model and skips this block. After that, and
            ' after GetData on an edit, only a change of model name removes the old cap so that a
            ' new file gets inserted.
            If m_strPreviousLibModel <> "" Then
                If m_strPreviousLibModel <> m_strLibModel Then
                    Utils.ResetInteractor(m_objPage)

                    If Not m_cIZSteelCapElement Is Nothing Then
                        m_cIZSteelCapElement.RemoveEx(False)
                        m_cIZSteelCapElement = Nothing
                    End If
                End If
            End If

            ' Recorded before the insertion, so a failed insertion still counts as placed for this
            ' model. The next call with the same model then retries only the insertion.
            m_strPreviousLibModel = m_strLibModel

            If m_cIZSteelCapElement Is Nothing Then
                InsertCapLibElement()
            End If

            ' Order matters: position the cap first, then connect it at the chosen end, then bind
            ' W and L to the steel so the update that follows resizes the cap that is already in
            ' place.
            If Not m_cIZSteelCapElement Is Nothing Then
                SetCapPosition()

                ConnectToSteelAttachPnt()

                SetSteelParamsExpression()

                PlaceCapElement = True
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on m_iPlacement. Both branches need m_cIZSteelCapElement and m_objSteelCapShape,
    ''' so PlaceCapElement or EditCap must have set them first.
    ''' </summary>
    Public Sub UpdateParams()
        'gestisco i due tipi di capping. EXTERNAL e INTERNAL
        If m_iPlacement = 0 Then
            UpdateParamExternalCap()
        Else
            UpdateParamInternalCap()
        End If
    End Sub

    ''' <summary>
    ''' Internal cap: thickness and chamfer are fixed values, and the four offsets become
    ''' expressions on the steel's wall thickness, so the cap follows the steel when that changes.
    ''' Each parameter is set in its own Try, so a model that lacks one still gets the rest.
    ''' </summary>
    Private Sub UpdateParamInternalCap()
        Dim oIPROUnits As IPROUnits = New IPROUnits(m_cIZSteelCapElement)

        Dim cIZSceneElement As IRO.IZSceneElement = m_cIZSteelCapElement
        Dim cIZParameterMgr As IRO.IZParameterMgr = cIZSceneElement.ParameterMgr

        'Spessore piastra (Th)
        Try
            ' Values from the dialog are in page units and are converted to system length units
            ' before they are written, as for every parameter below.
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("Th")
            If Not oIZPar Is Nothing Then
                Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'OffsetW1 (in parte prende il valore di spessore di Steel)
        Try
            ' Example: an offset of 2.5 in a culture with a decimal comma gives "2,5", which the
            ' Replace turns into "-(Parent\<steel>\Params\S +2.5)". The cap face thus sits inside
            ' the steel by its wall S plus the offset.
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetW1")
            If Not oIZPar Is Nothing Then
                Dim dblExpr As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetW1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Expression = "-(Parent\" & m_strSysSteelName & "\Params\S +" & dblExpr.ToString.Replace(",", ".") & ")"
            End If
        Catch ex As Exception
        End Try

        'OffsetW2 (in parte prende il valore di spessore di Steel)
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetW2")
            If Not oIZPar Is Nothing Then
                Dim dblExpr As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetW2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Expression = "-(Parent\" & m_strSysSteelName & "\Params\S +" & dblExpr.ToString.Replace(",", ".") & ")"
            End If
        Catch ex As Exception
        End Try

        'OffsetL1 (in parte prende il valore di spessore di Steel)
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetL1")
            If Not oIZPar Is Nothing Then
                Dim dblExpr As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetL1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Expression = "-(Parent\" & m_strSysSteelName & "\Params\S +" & dblExpr.ToString.Replace(",", ".") & ")"
            End If
        Catch ex As Exception
        End Try

        'OffsetL2 (in parte prende il valore di spessore di Steel)
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetL2")
            If Not oIZPar Is Nothing Then
                Dim dblExpr As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetL2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Expression = "-(Parent\" & m_strSysSteelName & "\Params\S +" & dblExpr.ToString.Replace(",", ".") & ")"
            End If
        Catch ex As Exception
        End Try

        'Blend/Chamfer
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("BlendChamfer")
            If Not oIZPar Is Nothing Then
                ' Cap types 0 to 2 use the user's chamfer or round size. Type 3 instead ties
                ' BlendChamfer to the steel's inner radius RInt.
                If Not m_iCapType = 3 Then
                    Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblChamferRound, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    oIZPar.Value = dblVal
                Else
                    oIZPar.Expression = "(Parent\" & m_strSysSteelName & "\Params\RInt)"
                End If
            End If
        Catch ex As Exception
        End Try

        'supressions
        Dim oIZPar1 As IRO.IZParameter = Nothing
        Dim oIZPar2 As IRO.IZParameter = Nothing
        Try
            oIZPar1 = cIZParameterMgr.GetParameterByName("SuppressionBlend")
        Catch ex As Exception
        End Try
        Try
            oIZPar2 = cIZParameterMgr.GetParameterByName("SuppressionChamfer")
        Catch ex As Exception
        End Try
        ' Both suppression parameters must exist. Values written are (blend, chamfer): type 0
        ' gives (1,1), type 1 gives (1,0), and types 2 and 3 give (0,1). Any other type leaves
        ' them unchanged.
        If ((Not oIZPar1 Is Nothing) And (Not oIZPar2 Is Nothing)) Then
            Select Case m_iCapType
                Case Is = 0
                    oIZPar1.Value = 1
                    oIZPar2.Value = 1
                Case Is = 1
                    oIZPar1.Value = 1
                    oIZPar2.Value = 0
                Case Is = 2
                    oIZPar1.Value = 0
                    oIZPar2.Value = 1
                Case Is = 3
                    oIZPar1.Value = 0
                    oIZPar2.Value = 1
            End Select
        End If

        'Posizione della forma interna
        SetIShapePos(m_dblThickness)

        ' Shape update first, then a document update and a redraw, so the changed parameters show
        ' at once.
        m_objSteelCapShape.update()
        m_cIZSceneDoc.Update()
        m_cIZSceneDoc.Redraw()
    End Sub

    ''' <summary>
    ''' External cap: every dimension is written as a plain converted value, with no link to the
    ''' steel's wall thickness. Each parameter is set in its own Try.
    ''' </summary>
    Private Sub UpdateParamExternalCap()
        Dim oIPROUnits As IPROUnits = New IPROUnits(m_cIZSteelCapElement)

        Dim cIZSceneElement As IRO.IZSceneElement = m_cIZSteelCapElement
        Dim cIZParameterMgr As IRO.IZParameterMgr = cIZSceneElement.ParameterMgr

        'Spessore piastra (Th)
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("Th")
            If Not oIZPar Is Nothing Then
                Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'OffsetW1
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetW1")
            If Not oIZPar Is Nothing Then
                Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetW1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'OffsetW2
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetW2")
            If Not oIZPar Is Nothing Then
                Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetW2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'OffsetL1
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetL1")
            If Not oIZPar Is Nothing Then
                Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetL1, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'OffsetL2
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("OffsetL2")
            If Not oIZPar Is Nothing Then
                Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblOffsetL2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'Blend/Chamfer
        Try
            Dim oIZPar As IRO.IZParameter = cIZParameterMgr.GetParameterByName("BlendChamfer")
            If Not oIZPar Is Nothing Then
                Dim dblVal As Double = oIPROUnits.ConvertUnits(Nothing, m_dblChamferRound, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                oIZPar.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'supressions
        Dim oIZPar1 As IRO.IZParameter = Nothing
        Dim oIZPar2 As IRO.IZParameter = Nothing
        Try
            oIZPar1 = cIZParameterMgr.GetParameterByName("SuppressionBlend")
        Catch ex As Exception
        End Try
        Try
            oIZPar2 = cIZParameterMgr.GetParameterByName("SuppressionChamfer")
        Catch ex As Exception
        End Try
        ' Same suppression pattern as the internal cap for types 0 to 2.
        If ((Not oIZPar1 Is Nothing) And (Not oIZPar2 Is Nothing)) Then
            Select Case m_iCapType
                Case Is = 0
                    oIZPar1.Value = 1
                    oIZPar2.Value = 1
                Case Is = 1
                    oIZPar1.Value = 1
                    oIZPar2.Value = 0
                Case Is = 2
                    oIZPar1.Value = 0
                    oIZPar2.Value = 1
            End Select
        End If

        'Posizione della forma interna
        SetIShapePos(0.0#)

        m_objSteelCapShape.update()
        m_cIZSceneDoc.Update()
        m_cIZSceneDoc.Redraw()
    End Sub

    ''' <summary>
    ''' Moves the first shape of the cap's first history component to z = -dZPos, keeping x and y at
    ''' 0. Nothing moves if that component has no shapes.
    ''' </summary>
    Private Sub SetIShapePos(ByVal dZPos As Double)
        Dim oIShape As Object = m_objSteelCapShape.Components(IRI.EyeShapeComponentTypes.triHistory).Item(1)

        If oIShape.Shapes.Count > 0 Then
            Dim oSizeBoxL As Object = oIShape.Shapes.Item(1)
            Utils.SetShapePosition(oSizeBoxL, 0.0#, 0.0#, -dZPos)
        End If
    End Sub

    ''' <summary>
    ''' Builds the part number, description, display name, material, density, finish and custom
    ''' properties of the cap, then stores the settings with SetData. It returns False only when no
    ''' library data folder can be found.
    ''' </summary>
    Public Function SetBOMData() As Boolean
        Dim strLibPath As String = ""
        Dim strLibMat As String = ""

        ' The norm id picks the library folder. When it yields nothing, the user norm folder
        ' Norme\User\<normative>\ is used, and if that folder is missing too the method stops
        ' before touching the cap.
        strLibPath = Utils.GetLibraryDataFolder(m_iIDNorma)
        If strLibPath = "" Then
            Dim strNormFolder As String = Utils.GetNormeFolder() & "Norme\User\" & m_strUserNormative & "\"
            If System.IO.Directory.Exists(strNormFolder) Then
                strLibPath = strNormFolder
            Else
                Return False
            End If
        Else
            If Not strLibPath.EndsWith("\") Then strLibPath &= "\"
        End If

        ' Candidate display name for the cap shape. It comes from the text after "@" in the part
        ' number template, or else from the finished part number.
        Dim strSteelMaterial As String = ""

        'Verifico se il part number è automatico (se lo è non ci sono aggiustamenti dei PN)
        If m_iAutoPartNumber <> 1 Then

            Dim strDesc As String = ""
            Dim strPN As String = ""

            'Ottengo Part Number e Description impostato su libreria
            If DataUtils.GetPartNumberAndDescription(strLibPath, "SteelEndCap", m_iSteelType, strPN, strDesc) Then
                'Opero i vari replace
                strPN = strPN.Trim.Replace(vbTab, "")

                ' Templates are trimmed and stripped of tabs. The placeholders <C>, <M>, <N>, <ND>
                ' and <S> take the code, material code, norm, norm description and thickness.
                ' Replacing <N> never touches <ND>, and <M> never touches <Mc>, because their
                ' closing characters differ.
                Dim strMatCode As String = ""
                Dim strMatDescr As String = ""
                Dim bFoundNAME As Boolean = False

                ' "@" splits the template into part number and name. For example, "P-<C>@<M> cap"
                ' gives the part number "P-<C>" and the name "<M> cap" before substitution. Text
                ' after a second "@" is dropped.
                If strPN.Contains("@") Then
                    Dim separatingChars() As Char = {"@"c}

                    Dim words As String() = strPN.Split(separatingChars, StringSplitOptions.None)

                    strPN = words(0).Trim
                    bFoundNAME = True
                    strSteelMaterial = words(1).Trim

                    strSteelMaterial = strSteelMaterial.Replace("<C>", m_strCodice)
                    strSteelMaterial = strSteelMaterial.Replace("<M>", m_strMatCode)
                    strSteelMaterial = strSteelMaterial.Replace("<N>", m_strNorma)
                    strSteelMaterial = strSteelMaterial.Replace("<ND>", m_strNormDescr)
                    strSteelMaterial = strSteelMaterial.Replace("<S>", m_dblThickness.ToString)
                End If

                If (m_iAutoPartNumber = 0) Or (m_iAutoPartNumber = 2) Then
                    m_strPartNumber = strPN

                    m_strPartNumber = m_strPartNumber.Replace("<C>", m_strCodice)
                    m_strPartNumber = m_strPartNumber.Replace("<M>", m_strMatCode)
                    m_strPartNumber = m_strPartNumber.Replace("<N>", m_strNorma)
                    m_strPartNumber = m_strPartNumber.Replace("<ND>", m_strNormDescr)
                    m_strPartNumber = m_strPartNumber.Replace("<S>", m_dblThickness.ToString)

                    ' The material library is opened only when <Mc> or <Md> is present. It is
                    ' looked up by the steel's material code in the steel's material file.
                    If m_strPartNumber.Contains("<Mc>") Or m_strPartNumber.Contains("<Md>") Then
                        'Apro la libreria dei material
                        DataUtils.GetMaterialInfo(strLibPath & strLibMat & m_strFileMaterial, m_strMatCode, strMatCode, strMatDescr)

                        m_strPartNumber = m_strPartNumber.Replace("<Mc>", strMatCode)
                        m_strPartNumber = m_strPartNumber.Replace("<Md>", strMatDescr)
                    End If

                    If Not bFoundNAME Then
                        strSteelMaterial = m_strPartNumber
                    End If

                    ' The prefix is added after the display name has been taken from the part
                    ' number, so the name never carries the part number prefix.
                    If m_bUsePNPrefix Then
                        m_strPartNumber = m_strPNPrefix & m_strPartNumber
                    End If
                End If

                If (m_iAutoPartNumber = 0) Or (m_iAutoPartNumber = 3) Then
                    strDesc = strDesc.Trim.Replace(vbTab, "")

                    If Not bFoundNAME Then
                        strSteelMaterial = m_strPartNumber
                    End If

                    m_strDescription = strDesc
                    m_strDescription = m_strDescription.Replace("<C>", m_strCodice)
                    m_strDescription = m_strDescription.Replace("<M>", m_strMatCode)
                    m_strDescription = m_strDescription.Replace("<N>", m_strNorma)
                    m_strDescription = m_strDescription.Replace("<ND>", m_strNormDescr)
                    m_strDescription = m_strDescription.Replace("<S>", m_dblThickness.ToString)

                    If m_strDescription.Contains("<Mc>") Or m_strDescription.Contains("<Md>") Then
                        'Apro la libreria dei material
                        If strMatCode = "" And strMatDescr = "" Then
                            DataUtils.GetMaterialInfo(strLibPath & strLibMat & m_strFileMaterial, m_strMatCode, strMatCode, strMatDescr)
                        End If

                        m_strDescription = m_strDescription.Replace("<Mc>", strMatCode)
                        m_strDescription = m_strDescription.Replace("<Md>", strMatDescr)
                    End If
                End If
            End If
        End If

        'Setto la display della libreria
        Select Case m_iPartNameMode
            ' Mode 0 keeps the candidate name built above, mode 1 swaps in the description, and
            ' mode 2 leaves the name alone (see the test below).
            Case Is = 0
                'Nome scelto manualmente dall'utente (va keppato il nome là dove è)
            Case Is = 1
                'Description della libreria
                strSteelMaterial = m_strDescription
            Case Is = 2
                'Materiale lamiera

        End Select

        If strSteelMaterial <> "" Then
            If m_iPartNameMode <> 2 Then
                If m_bAddUserNamePrefix Then
                    ' The StartsWith test keeps repeated saves from stacking the prefix, for
                    ' example "X-X-name".
                    If Not strSteelMaterial.StartsWith(m_strUserNamePrefix) Then
                        strSteelMaterial = m_strUserNamePrefix & strSteelMaterial
                    End If
                End If

                'Setto il nome scelto in automatico
                m_objSteelCapShape.name = strSteelMaterial

                ' Linked shapes get the same name, so every instance shows the name chosen here.
                Dim cLinksColl As Object = m_objSteelCapShape.Links  'links
                If Not cLinksColl Is Nothing Then
                    'Setto il nome sugli altri elementi di arredo
                    Dim nLinks As Integer = cLinksColl.Count

                    For i1 As Integer = 1 To nLinks
                        cLinksColl.Item(i1).Name = strSteelMaterial
                    Next
                End If
            End If
        End If

        Dim cIZPart As IRO.IZPart = m_cIZSteelCapElement

        Try
            Dim oPartProp As IRO.IZPartProperty = m_cIZSteelCapElement

            Dim dblMassDens As Double = oPartProp.MassDensity

            ' Material names are written only when the API version reads as 10 or higher.
            If Val(m_cIZBaseApp.ApiVersion) >= 10 Then
                oPartProp.SetMaterialName(m_strCapMaterial, False)
            End If

            If m_dblDensity > 0 Then
                ' Example: a density of 7.85 is stored as 7850. Without a positive density, the
                ' part's current mass density is written back unchanged.
                oPartProp.MassDensity = m_dblDensity * 1000
            Else
                oPartProp.MassDensity = dblMassDens
            End If

            Try
                'Setto anche i costumData (MASSDENSITY, FINISH ecc)
                Dim cStrM As String = Utils.GetMaterialFolder()
                ' Surface finish comes from the cap's own material file in the material folder,
                ' looked up by the cap's material code. An empty result leaves the finish as it
                ' is.
                If Not cStrM.EndsWith("\") Then cStrM &= "\"
                Dim sMatDns As String = cStrM & m_strCapFileMaterial
                Dim strValFnsh As String = DataUtils.GetMaterialFiniture(sMatDns, m_strCapMaterial)

                'verifico di avere il CUSTOM finish
                If strValFnsh <> "" Then
                    Utils.SetSurfaceFinish(m_cIZSteelCapElement, strValFnsh)
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try

        ' BOM fields are written even when the material block above failed, because its exceptions
        ' are swallowed.
        cIZPart.BOMDescription = m_strDescription
        cIZPart.BOMPartNumber = m_strPartNumber
        cIZPart.IncludedInBOM = m_bAddToBOM

        ' A cap that has never had custom data gets a 51-slot empty array, so the loops below
        ' always have an array.
        If m_tDCustoms Is Nothing Then m_tDCustoms = New tCustomData(50) {}

        Try
            Dim oBaseAppOpts As IRO.IZBaseAppOptions = m_cIZBaseApp
            ' The thickness property is rounded to the dialog precision and written with a decimal
            ' point. For example, 4.56789 at precision 2 is written as "4.57".
            Dim lPrec As Integer = oBaseAppOpts.General.DialogPrecision

            ' Standard properties from the steel data always replace existing values (bReplace
            ' True).
            AddCustomData(My.Resources.CUSTOM_MATERIAL, m_strMatCode, True)
            AddCustomData(My.Resources.CUSTOM_MEASURE, m_strCodice, True)
            AddCustomData(My.Resources.CUSTOM_NORME, m_strNorma, True)
            AddCustomData(My.Resources.CUSTOM_THICKNESS, Math.Round(m_dblThickness, lPrec).ToString.Replace(",", "."), True)
        Catch ex As Exception
        End Try

        'Aggiungo i custom data definiti in libreria
        Dim tDCS(0) As tCustomData
        ' Properties defined in the library are added with bReplace False, so a value the user
        ' already has on the cap is kept. Entries with an empty value are skipped.
        Try
            If DataUtils.GetCustomDefined(strLibPath, "SteelEndCap", m_iSteelType, tDCS, 0) Then
                For i As Integer = 0 To tDCS.Length - 1
                    If tDCS(i).strValue <> "" Then
                        tDCS(i).strValue = tDCS(i).strValue.Replace("<C>", m_strCodice)
                        tDCS(i).strValue = tDCS(i).strValue.Replace("<M>", m_strMatCode)
                        tDCS(i).strValue = tDCS(i).strValue.Replace("<N>", m_strNorma)
                        tDCS(i).strValue = tDCS(i).strValue.Replace("<ND>", m_strNormDescr)
                        tDCS(i).strValue = tDCS(i).strValue.Replace("<S>", m_dblThickness.ToString)

                        Dim strMatCode As String = ""
                        Dim strMatDescr As String = ""
                        If tDCS(i).strValue.Contains("<Mc>") Or tDCS(i).strValue.Contains("<Md>") Then
                            DataUtils.GetMaterialInfo(strLibPath & strLibMat & m_strFileMaterial, m_strMatCode, strMatCode, strMatDescr)

                            tDCS(i).strValue = tDCS(i).strValue.Replace("<Mc>", strMatCode)
                            tDCS(i).strValue = tDCS(i).strValue.Replace("<Md>", strMatDescr)
                        End If

                        AddCustomData(tDCS(i).strTitle, tDCS(i).strValue, False)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If Not (m_tDCustoms Is Nothing) Then
                If m_tDCustoms.Length > 0 Then
                    ' The user list is applied last and overwrites by title, but the five standard
                    ' titles are skipped, so they keep the values derived from the steel. Entries
                    ' with an empty title or value are skipped.
                    For i As Integer = 0 To m_tDCustoms.Length - 1
                        If (m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_MATERIAL) And (m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_MEASURE) And
                            m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_THICKNESS And (m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_NORME) And
                            (m_tDCustoms(i).strTitle <> My.Resources.CUSTOM_LENGTH) Then
                            If (m_tDCustoms(i).strTitle <> "") And (m_tDCustoms(i).strValue <> "") Then
                                AddCustomData(m_tDCustoms(i).strTitle, m_tDCustoms(i).strValue, True)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        ' Persists the settings, including the BOM modes and prefixes, into the cap's variables
        ' for the next EditCap.
        SetData()

        Return True
    End Function

    ''' <summary>
    ''' Binds the cap's W and L to the steel's Shape1 size box width and length. The cap is a
    ''' sibling of the steel, which is why the path starts at Parent. A cap model without these
    ''' parameters is skipped silently.
    ''' </summary>
    Private Sub SetSteelParamsExpression()
        Dim cIZSceneElement As IRO.IZSceneElement = m_cIZSteelCapElement
        Dim cIZParameterMgr As IRO.IZParameterMgr = cIZSceneElement.ParameterMgr

        'Expression del piano dell'Fl
        Try
            Dim cIZParameter As IRO.IZParameter = cIZParameterMgr.GetParameterByName("W")
            cIZParameter.Expression = "Parent\" & m_strSysSteelName & "\Shape1\Sizebox\Width"
        Catch ex As Exception
        End Try

        Try
            Dim cIZParameter As IRO.IZParameter = cIZParameterMgr.GetParameterByName("L")
            cIZParameter.Expression = "Parent\" & m_strSysSteelName & "\Shape1\Sizebox\Length"
        Catch ex As Exception
        End Try

        ' The geometry dirty flag makes the following document update re-evaluate the new
        ' expressions.
        m_cIZSteelCapElement.SetDirtyFlag(IRO.eZDirtyFlag.Z_DIRTY_GEOMETRY)
        m_cIZSceneDoc.Update()
    End Sub

    ''' <summary>
    ''' The steel needs at least two connectors, one per end. With fewer, its attach points are
    ''' created and the document is updated first. The cap is then attached at the steel end given
    ''' by m_iEndFound, the same index SetCapPosition used.
    ''' </summary>
    Private Sub ConnectToSteelAttachPnt()
        Try
            Dim cIZConnectorMgr As IRO.IZConnectorMgr = m_cIZSteelElement

            If cIZConnectorMgr.GetConnectorsCount < 2 Then
                Dim oIPROSteel As IPROSteels = New IPROSteels(m_cIZSteelElement, m_objSteelTShape.instanceshape)

                oIPROSteel.CreateConnectors = True
                oIPROSteel.CreateAttachPoints()

                m_cIZSteelElement.SetDirtyFlag(IRO.eZDirtyFlag.Z_DIRTY_GEOMETRY)
                m_cIZSceneDoc.Update()
            End If

            'aggancio il tappo all'estremità del profilo
            SetConnector.AttachElements(m_cIZSteelElement, m_cIZSteelCapElement, m_iEndFound, 0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the .ics file named after m_strLibModel from the cap library as a child of the steel's
    ''' parent. The cap is therefore a sibling of the steel, which GetSteelElement and the "Parent\"
    ''' expressions rely on. A missing file returns the default False.
    ''' </summary>
    Private Function InsertCapLibElement() As Boolean
        Dim cIZBaseAppSetups As IRO.IZBaseAppSetups = m_cIZBaseApp
        Dim bPrevSilent As Boolean = cIZBaseAppSetups.SilentMode
        ' Silent mode is switched on for the load and restored on every path: by Finally when the
        ' file exists, and by the last line when it does not.
        cIZBaseAppSetups.SilentMode = True

        Dim cLibFolder As String = Utils.GetSteelCapLibFolder()
        Dim cStrFile As String = cLibFolder & m_strLibModel & ".ics"
        If System.IO.File.Exists(cStrFile) Then
            Try
                Dim cIZAssembly As IRO.IZAssembly = m_cIZSteelElement.GetParent

                m_cIZSteelCapElement = cIZAssembly.AddChildFromExternalFile(cStrFile, False)

                ' The behaviour is set on the cap's instance shape, the same shape that SetData
                ' and GetData use.
                Dim tmp As Object = Utils.XformIZElementToTShape(m_objPage, m_cIZSteelCapElement)
                m_objSteelCapShape = tmp.instanceshape

                Utils.SetShapeBehavior(m_objSteelCapShape, CLASS_ID)
                Return True
            Catch ex As Exception
                Return False
            Finally
                cIZBaseAppSetups.SilentMode = bPrevSilent
            End Try
        End If
        cIZBaseAppSetups.SilentMode = bPrevSilent
    End Function

    ''' <summary>
    ''' Places the cap's origin at the chosen end of the steel, on the steel's local z axis, with
    ''' the steel's orientation. The bounding box is measured again here, so the end follows the
    ''' steel's current length.
    ''' </summary>
    Private Sub SetCapPosition()

        Dim dblPart_Casid1ZA As Double
        Dim dblPart_Casid1ZB As Double

        Dim oIPROElementBoundingBox As IPROElementBoundingBox = New IPROElementBoundingBox(m_cIZSteelElement)
        If oIPROElementBoundingBox.CalculateBoundingBox(False) Then
            dblPart_Casid1ZA = oIPROElementBoundingBox.BoundPoint1.z
            dblPart_Casid1ZB = oIPROElementBoundingBox.BoundPoint2.z
            m_dblSteelLength = oIPROElementBoundingBox.DistZ
        End If

        ' Picks the same end as on the drop: 0 takes BoundPoint1.z and 1 takes BoundPoint2.z. If
        ' the bounding box fails, z stays 0.
        Dim dblZc As Double = dblPart_Casid1ZB
        If m_iEndFound = 0 Then dblZc = dblPart_Casid1ZA

        Dim dblSteelTX As Double
        Dim dblSteelTY As Double
        Dim dblSteelTZ As Double

        Dim cIZSceneElementOfA As IRO.IZSceneElement = m_cIZSteelElement
        Dim cMatrixOfA As IRO.IZMathMatrix = cIZSceneElementOfA.GetTransformToParent
        cMatrixOfA.GetTranslation(dblSteelTX, dblSteelTY, dblSteelTZ)

        Dim cIZMathPointC As IRO.ZMathPoint = New IRO.ZMathPoint
        Dim oIPROUnits As IPROUnits = New IPROUnits(m_cIZSteelElement)
        ' The bounding box z is converted from page to system length units. The point (0, 0, z) is
        ' then taken from steel coordinates into the parent's coordinates by the steel's
        ' transform.
        Dim dblZT As Double = oIPROUnits.ConvertUnits(Nothing, dblZc, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        cIZMathPointC.z = dblZT

        cIZMathPointC.TransformBy(cMatrixOfA)

        Dim cIZSceneElementOfB As IRO.IZSceneElement = m_cIZSteelCapElement

        ' The cap first takes the steel's full transform, so it has the steel's rotation, and then
        ' only the translation is replaced with the end point.
        cIZSceneElementOfB.SetPositionTransform(cMatrixOfA)
        Dim cMatrixOfB As IRO.IZMathMatrix = cIZSceneElementOfB.GetPositionTransform
        cMatrixOfB.SetTranslation(cIZMathPointC.x, cIZMathPointC.y, cIZMathPointC.z)
        cIZSceneElementOfB.SetPositionTransform(cMatrixOfB)


        ' A cap at the first end is turned by pi about an axis through the end point, along the
        ' cap's local -x direction, so it faces outward at that end.
        If m_iEndFound = 0 Then
            Dim cIZMathVector As New IRO.ZMathVector
            cIZMathVector.x = -1
            cIZMathVector.y = 0
            cIZMathVector.z = 0

            cIZMathVector.TransformBy(cMatrixOfB)

            Dim cIZMathUtility As IRO.IZMathUtility = m_cIZBaseApp

            'Rotate
            Dim cIZMathMatrixRot As IRO.IZMathMatrix = cIZMathUtility.CreateRotationMathMatrixAboutAxis(Math.PI, cIZMathPointC, cIZMathVector)

            cIZSceneElementOfB.ApplyTransform(cIZMathMatrixRot)
        End If
    End Sub

    ''' <summary>
    ''' Reads the steel's variable slots into the fields. It returns True only for a recognised
    ''' steel. The condition parses as name = "Steel" Or (name starts with "Profil" And number 0 =
    ''' 0), because And binds tighter than Or. A "Steel" name is therefore accepted whatever number
    ''' 0 holds.
    ''' </summary>
    Private Function GetSteelData(ByVal objShape As Object) As Boolean
        If objShape.Components(IRI.EyeShapeComponentTypes.triVariable).Count > 0 Then
            Dim cCompVariables As Object = objShape.Components(IRI.EyeShapeComponentTypes.triVariable).Item(1)
            If cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 1).Value = "Steel" Or cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") And cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 0).Value = 0 Then
                m_iSteelType = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 1).Value
                m_iIDNorma = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 5).Value
                m_dblS = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 2).Value

                ' Name slots 13 to 19 are the same slots SetData uses on the cap, except that 16
                ' and 17 hold the steel's material there but the cap's material on the cap.
                m_strNorma = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 13).Value
                m_strCodice = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 14).Value
                m_strDataFile = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 15).Value
                m_strMatCode = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 16).Value
                m_strFileMaterial = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 17).Value
                m_strNormDescr = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 18).Value
                m_strUserNormative = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 19).Value
                m_iUnit = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 50).Value
                If m_iUnit = ICAOCommon.UnitUtils.ICUnit.UNDEFINED Then
                    m_iUnit = ICAOCommon.UnitUtils.ICUnit.MILLIMETERS
                End If
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns all custom properties of the cap. The array gets Count + 1 slots, so the last slot
    ''' stays empty. If reading fails, the result is Nothing.
    ''' </summary>
    Public Function GetCustomData() As tCustomData()
        Try
            Dim cIZCustomPropMgr As IRO.IZCustomPropMgr = m_cIZSteelCapElement.CustomProps(True)
            Dim tDCustoms(cIZCustomPropMgr.Count) As tCustomData

            For ii As Integer = cIZCustomPropMgr.Count - 1 To 0 Step -1
                Dim strTmp As String = ""
                Dim oValTmp As Object = Nothing

                cIZCustomPropMgr.GetAt(ii, strTmp, oValTmp)

                tDCustoms(ii).strTitle = strTmp
                tDCustoms(ii).strValue = oValTmp
            Next

            GetCustomData = tDCustoms
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Loads the BOM fields and a copy of the cap's custom properties into m_tDCustoms for the
    ''' dialog. The array has 26 slots, or Count + 6 when there are more than 25 properties. A
    ''' Nothing value becomes "".
    ''' </summary>
    Private Function GetBOMInformation() As Boolean
        Try
            Dim cIZPart As IRO.IZPart = m_cIZSteelCapElement

            m_strDescription = cIZPart.BOMDescription
            m_strPartNumber = cIZPart.BOMPartNumber
            m_bAddToBOM = cIZPart.IncludedInBOM

            Dim cIZCustomPropMgr As IRO.IZCustomPropMgr = m_cIZSteelCapElement.CustomProps(True)
            m_tDCustoms = New tCustomData(25) {}

            If cIZCustomPropMgr.Count > 25 Then
                ReDim m_tDCustoms(cIZCustomPropMgr.Count + 5)
            End If

            For ii As Integer = 0 To cIZCustomPropMgr.Count - 1
                Dim strTitle As String = ""
                Dim oValue As Object = Nothing

                cIZCustomPropMgr.GetAt(ii, strTitle, oValue)

                m_tDCustoms(ii).strTitle = strTitle
                m_tDCustoms(ii).strValue = If(oValue Is Nothing, "", oValue.ToString)
            Next

            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets one custom property by title. An existing title is removed and added again only when
    ''' bReplace is True, otherwise the old value is kept. A missing title is always added. The
    ''' search runs backwards, so with duplicate titles the last one is used.
    ''' </summary>
    Private Sub AddCustomData(ByVal strTitle As String, ByVal oValue As Object, ByVal bReplace As Boolean)
        Try
            Dim cIZCustomPropMgr As IRO.IZCustomPropMgr = m_cIZSteelCapElement.CustomProps(True)

            Dim nCustomIndex As Integer = -1
            For i As Integer = cIZCustomPropMgr.Count - 1 To 0 Step -1
                Dim strVal As String = ""
                Dim oVal As Object = Nothing

                cIZCustomPropMgr.GetAt(i, strVal, oVal)

                If strVal = strTitle Then
                    nCustomIndex = i
                    Exit For
                End If
            Next

            If nCustomIndex >= 0 Then
                If bReplace Then
                    cIZCustomPropMgr.RemoveAt(nCustomIndex)
                    cIZCustomPropMgr.AddCustomProp(strTitle, oValue, True)
                End If
            Else
                cIZCustomPropMgr.AddCustomProp(strTitle, oValue, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes every setting into the cap's first variable component, creating it if needed. Name
    ''' slot 1 holds the "SteelLibCap" marker that GetData checks.
    ''' </summary>
    Private Sub SetData()
        Dim oIShape1 As Object
        If m_objSteelCapShape.Components(IRI.EyeShapeComponentTypes.triVariable).Count = 0 Then
            oIShape1 = m_objSteelCapShape.Components(IRI.EyeShapeComponentTypes.triVariable).Add
        Else
            oIShape1 = m_objSteelCapShape.Components(IRI.EyeShapeComponentTypes.triVariable).Item(1)
        End If
        ' Name slot 0 and number slot 0 use the same layout as GetSteelData expects on a steel.
        ' Number slot 0 must stay 0.
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 1).Value = "SteelLibCap"

        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 0).Value = 0 'cambiato da IronPROSteel.CLASS_ID al 17 marzo 2014
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 1).Value = m_iSteelType
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 2).Value = m_dblS
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 3).Value = m_iPartNameMode
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 4).Value = m_iAutoPartNumber
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 5).Value = m_iIDNorma
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 6).Value = m_dblThickness
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 7).Value = m_iCapType
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 8).Value = m_iPlacement
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 9).Value = m_dblChamferRound
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 10).Value = m_iEndFound
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 11).Value = m_dblOffsetW1
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 12).Value = m_dblOffsetW2
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 13).Value = m_dblOffsetL1
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 14).Value = m_dblOffsetL2

        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 10).Value = m_strLibModel
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 11).Value = m_strSysSteelName

        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 13).Value = m_strNorma
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 14).Value = m_strCodice
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 15).Value = m_strDataFile
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 16).Value = m_strCapMaterial
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 17).Value = m_strCapFileMaterial
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 18).Value = m_strNormDescr
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 19).Value = m_strUserNormative

        ' Booleans are stored as numbers: CInt(True) is -1 and CInt(False) is 0. GetData turns
        ' them back with CBool, where any non-zero value becomes True.
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 47).Value = CInt(m_bUsePNPrefix)
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 47).Value = m_strPNPrefix

        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 48).Value = CInt(m_bAddUserNamePrefix)
        oIShape1.Variable(IRI.EyeVariableComponentVariables.triName, 48).Value = m_strUserNamePrefix

        oIShape1.Variable(IRI.EyeVariableComponentVariables.triNumber, 50).Value = m_iUnit
    End Sub

    ''' <summary>
    ''' Reads back the slots SetData wrote. It returns True only when name slot 1 holds
    ''' "SteelLibCap", and otherwise leaves all fields untouched and returns False.
    ''' </summary>
    Private Function GetData() As Boolean
        If m_objSteelCapShape.Components(IRI.EyeShapeComponentTypes.triVariable).Count > 0 Then
            Dim cCompVariables As Object = m_objSteelCapShape.Components(IRI.EyeShapeComponentTypes.triVariable).Item(1)
            If cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 1).Value = "SteelLibCap" Then
                m_iSteelType = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 1).Value
                m_iIDNorma = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 5).Value
                m_dblS = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 2).Value
                m_iPartNameMode = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 3).value
                m_iAutoPartNumber = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 4).Value
                m_dblThickness = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 6).Value
                m_iCapType = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 7).Value
                m_iPlacement = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 8).Value
                m_dblChamferRound = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 9).Value
                m_iEndFound = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 10).Value
                m_dblOffsetW1 = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 11).Value
                m_dblOffsetW2 = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 12).Value
                m_dblOffsetL1 = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 13).Value
                m_dblOffsetL2 = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 14).Value

                m_strLibModel = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 10).Value
                ' The model in place and the steel it is bound to, as PlaceCapElement and the
                ' parameter expressions of the drop left them.
                m_strPreviousLibModel = m_strLibModel
                m_strSysSteelName = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 11).Value

                m_strNorma = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 13).Value
                m_strCodice = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 14).Value
                m_strDataFile = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 15).Value
                ' These slots hold the cap's own material. The steel's material code and file are
                ' refreshed afterwards by GetSteelData in EditCap.
                m_strCapMaterial = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 16).Value
                m_strCapFileMaterial = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 17).Value
                m_strNormDescr = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 18).Value
                m_strUserNormative = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 19).Value

                m_bUsePNPrefix = CBool(cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 47).Value)
                m_strPNPrefix = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 47).Value

                m_bAddUserNamePrefix = CBool(cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 48).Value)
                m_strUserNamePrefix = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triName, 48).Value

                ' Same default as on the steel: an undefined unit becomes millimetres.
                m_iUnit = cCompVariables.Variable(IRI.EyeVariableComponentVariables.triNumber, 50).Value
                If m_iUnit = ICAOCommon.UnitUtils.ICUnit.UNDEFINED Then
                    m_iUnit = ICAOCommon.UnitUtils.ICUnit.MILLIMETERS
                End If
                GetData = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the steel the cap is bound to (by its system name, among the cap's siblings), so that an
    ''' edit binds, places and attaches the cap as the drop did.
    ''' </summary>
    Private Sub GetSteelElement()
        ' At the top of the scene the parent may be Nothing or the call may throw: the steel is then not known.
        Dim cIZParent As IRO.IZElement = Nothing
        ' When the parent is not found, the steel fields keep their earlier values. On a fresh
        ' edit these are Nothing, so GetSteelData in EditCap is skipped.
        Try
            cIZParent = m_cIZSteelCapElement.GetParent
        Catch ex As Exception
        End Try
        If cIZParent Is Nothing Then Exit Sub
        Dim cIZChild As IRO.IZElement = cIZParent.GetFirstChild
        Do While Not cIZChild Is Nothing
            ' Matched by system name only. The first sibling whose name equals the name stored in
            ' name slot 11 is taken as the steel.
            If cIZChild.SystemName = m_strSysSteelName Then
                m_cIZSteelElement = cIZChild
                m_objSteelTShape = Utils.XformIZElementToTShape(m_objPage, cIZChild)
                Exit Do
            End If
            cIZChild = cIZParent.GetNextChild
        Loop
    End Sub

    ''' <summary>
    ''' Overload that fills m_tDCustoms from any element's custom properties, starting at index 1
    ''' and using a Count + 1 array. It never sets a return value, so it returns False.
    ''' </summary>
    Private Function GetCustomData(ByVal cIZElem As IRO.IZElement) As Boolean
        Dim cIZCustomPropMgr As IRO.IZCustomPropMgr = cIZElem.CustomProps(True)

        ReDim m_tDCustoms(cIZCustomPropMgr.Count)

        For ii As Integer = 1 To cIZCustomPropMgr.Count
            Dim strTitle As String = ""
            Dim strValue As String = ""
            cIZCustomPropMgr.GetAt(ii, strTitle, strValue)

            m_tDCustoms(ii).strTitle = strTitle
            m_tDCustoms(ii).strValue = strValue
        Next
    End Function
End Class
