' Handles the drop and double-click events of a steel stair assembly in an IronCAD scene and opens
' dlgSteelStairs to place or edit it. Both entry points find the application object, run a licence
' check and then pass control to a Friend routine that does the work. On a drop, PlaceDroppedStair
' deletes the dropped shape if the check failed or nothing is selected. Otherwise it finds the
' child named "StairPreview" and reads the stair's length, height, angle and width from it. On a
' double click, EditStair sorts the selected assembly's children by their attribute set names,
' reloads the stored attributes and builds a preview. It also records "previous" values before
' showing the dialog in edit mode. The fields are the state shared with the dialog, which receives
' Me and works through the properties.
Imports System.Math
Imports System.Runtime.InteropServices
Imports IPROSteelsC.IPROSteelsC.eTypeSteel
Imports zcsade = interop.ICApiIronCAD
Imports interop.ICApiIronCAD

<Guid("B380B799-DFD6-488F-95A6-F20351D9AAD3")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("Profilati.IPROSteelStairs")>
Partial Public Class IPROSteelStairs

#Region " CLASS MEMBERS AND PROPS "

    'IPRO
    Private m_cIZSceneDoc As zcsade.IZSceneDoc
    ''' <summary>
    ''' Application handle. Each entry point first tries the late-bound ZIronCADApp member, then
    ''' falls back to ZInovateApp if that left it Nothing.
    ''' </summary>
    Private m_cIZBaseApp As zcsade.IZBaseApp
    ''' <summary>
    ''' The first element in the scene's current selection, taken as the stair assembly. Both entry
    ''' points read their children from it.
    ''' </summary>
    Private m_cIZAssStairs As zcsade.IZAssembly
    ''' <summary>
    ''' On a drop, this is the assembly child named "StairPreview". Its size box supplies the stair
    ''' length in GetStairRealLength.
    ''' </summary>
    Private m_cIZPartPreview As zcsade.IZElement
    Private m_objShapeAssembly As Object
    Private m_objPage As Object
    ''' <summary>
    ''' Holds the Copy of the preview's position transform taken in GetStairRealLength.
    ''' </summary>
    Private m_cIZMtrxPart As zcsade.IZMathMatrix
    ''' <summary>
    ''' Diagonal length of the stair. GetStairRealLength derives it from the preview's box, and
    ''' EditStair derives it from length and height.
    ''' </summary>
    Private m_dblStairsRealLength As Double
    Private m_dblStairsLength As Double
    Private m_dblStairsHeight As Double
    Private m_dblStairsAngle As Double
    Private m_dblStairsWidth As Double

    'Lateral / landing
    Private m_strModelLateral As String
    Private m_strModelLanding As String
    Private m_bPlaceLanding As Boolean
    Private m_dblLandingDepth As Double
    Private m_dblLandingThickness As Double
    Private m_dblLandingWidth As Double
    Private m_iLandingType As Integer
    ''' <summary>
    ''' Grows by one entry for each child tagged "IPROSteelStairs_SteelLanding", in child order.
    ''' </summary>
    Private m_cLandingSteels() As IPROSteels
    ''' <summary>
    ''' Child tagged "IPROSteelStairs_LandingElement". If several children carry the tag, the last
    ''' one wins.
    ''' </summary>
    Private m_cIZLandingElm As IZElement
    Private m_dblLandingOffset As Double
    Private m_iLandingOffsetPos As Integer
    Private m_bLandingDontPlaceLastStep As Boolean

    'Steel
    Private m_iSteelType As Integer 'default 3 - STEEL_SPECIAL
    Private m_iIDNorma As Integer
    Private m_strNormative As String
    Private m_strFileData As String
    Private m_strMeasure As String
    Private m_strMaterial As String
    Private m_strSteelUserLibrary As String
    Private m_iPlacement As Integer
    Private m_iPosition As Integer
    Private m_dSteelW As Double
    Private m_dSteelH As Double
    Private m_dSteelL As Double

    'steps
    Private m_strModelStepName As String
    ''' <summary>
    ''' First tagged step found in EditStair, used as the model step.
    ''' </summary>
    Private m_cIZStepElement As IZElement
    Private m_dblStepDepth As Double
    Private m_dblStepThickness As Double
    Private m_dblStepOffsetZ As Double
    Private m_dblStepOffsetY As Double
    Private m_dblStepOffsetDist As Double
    Private m_iStepOffsetMode As Integer
    ''' <summary>
    ''' Children tagged "IPROSteelStairsStep", kept in the order GetChildren returns them. Nothing
    ''' (not an empty array) when there are none.
    ''' </summary>
    Private m_cIZSteps() As IZElement
    ''' <summary>
    ''' Set from the left or right steel profile. It is replaced by LateralThickness when EditStair
    ''' finds a lateral element.
    ''' </summary>
    Private m_dblThicknessForScrew As Double
    ''' <summary>
    ''' Built in EditStair from the child tagged "IPROSteelStairs_SteelSX" and its instance shape.
    ''' </summary>
    Private m_cIPROSteelLeft As IPROSteels
    ''' <summary>
    ''' Built in EditStair from the child tagged "IPROSteelStairs_SteelDX" and its instance shape.
    ''' </summary>
    Private m_cIPROSteelRight As IPROSteels

    'NUOVE VARIABILI GESTIONE LATERALI
    Private m_dblLateralHeight As Double
    Private m_dblLateralWidth As Double
    Private m_dblLateralThickness As Double
    Private m_dblLateralFlangeC As Double
    Private m_bFrontLateralModel As Boolean
    ''' <summary>
    ''' Child tagged "IPROSteelStairs_LateralSX". Together with m_cIZLateralDx, it decides whether
    ''' LateralThickness replaces the screw thickness.
    ''' </summary>
    Private m_cIZLateralSx As IZElement
    Private m_cIZLateralDx As IZElement

    'NUOVE VARIABILI GESTIONE FOOTSTEPAREA
    Private m_dblClimbing As Double
    ''' <summary>
    ''' Zero is treated as "not set". EditStair then derives a count from the number of tagged
    ''' steps.
    ''' </summary>
    Private m_iStepNumber As Integer
    Private m_bNumStepSetByUser As Boolean

    'verifiche
    Private m_dblPreviousLenght As Double
    Private m_strPreviousMeasure As String
    Private m_strPreviousStep As String
    Private m_iPreviousLandingType As Integer
    Private m_strPreviousLanding As String
    Private m_strPreviousLateral As String
    Private m_iIDPrevNorma As Integer
    Private m_iPrevSteelType As Integer   'default 3 - STEEL_SPECIAL

    Public Property StepNumberSetByUser() As Boolean
        Get
            Return m_bNumStepSetByUser
        End Get
        Set(ByVal value As Boolean)
            m_bNumStepSetByUser = value
        End Set
    End Property

    ''' <summary>
    ''' EditStair replaces a zero value with a count derived from the tagged steps, so a caller that
    ''' wants its own count must set a non-zero value.
    ''' </summary>
    Public Property StepNumber() As Integer
        Get
            Return m_iStepNumber
        End Get
        Set(ByVal value As Integer)
            m_iStepNumber = value
        End Set
    End Property

    'MODEL
    Public Property PlaceLanding() As Boolean
        Get
            Return m_bPlaceLanding
        End Get
        Set(ByVal value As Boolean)
            m_bPlaceLanding = value
        End Set
    End Property

    Public Property LateralHeight() As Double
        Get
            Return m_dblLateralHeight
        End Get
        Set(ByVal Value As Double)
            m_dblLateralHeight = Value
        End Set
    End Property

    Public Property LateralWidth() As Double
        Get
            Return m_dblLateralWidth
        End Get
        Set(ByVal Value As Double)
            m_dblLateralWidth = Value
        End Set
    End Property

    Public Property LateralThickness() As Double
        Get
            Return m_dblLateralThickness
        End Get
        Set(ByVal Value As Double)
            m_dblLateralThickness = Value
        End Set
    End Property

    Public Property LateralFlangeC() As Double
        Get
            Return m_dblLateralFlangeC
        End Get
        Set(ByVal Value As Double)
            m_dblLateralFlangeC = Value
        End Set
    End Property

    'only landing
    Public Property LandingOffset() As Double
        Get
            Return m_dblLandingOffset
        End Get
        Set(ByVal value As Double)
            m_dblLandingOffset = value
        End Set
    End Property

    Public Property LandingOffsetPosition() As Integer
        Get
            Return m_iLandingOffsetPos
        End Get
        Set(ByVal value As Integer)
            m_iLandingOffsetPos = value
        End Set
    End Property

    Public Property LandingDontPlaceLastStep() As Boolean
        Get
            Return m_bLandingDontPlaceLastStep
        End Get
        Set(ByVal value As Boolean)
            m_bLandingDontPlaceLastStep = value
        End Set
    End Property

    Public Property LandingType() As Integer
        Get
            Return m_iLandingType
        End Get
        Set(ByVal value As Integer)
            m_iLandingType = value
        End Set
    End Property

    Public Property LandingWidth() As Double
        Get
            Return m_dblLandingWidth
        End Get
        Set(ByVal Value As Double)
            m_dblLandingWidth = Value
        End Set
    End Property

    Public Property LandingDepth() As Double
        Get
            Return m_dblLandingDepth
        End Get
        Set(ByVal Value As Double)
            m_dblLandingDepth = Value
        End Set
    End Property

    Public Property LandingThickness() As Double
        Get
            Return m_dblLandingThickness
        End Get
        Set(ByVal Value As Double)
            m_dblLandingThickness = Value
        End Set
    End Property

    Public Property LandingModelName() As String
        Get
            Return m_strModelLanding
        End Get
        Set(ByVal Value As String)
            m_strModelLanding = Value
        End Set
    End Property

    Public Property LateralModelName() As String
        Get
            Return m_strModelLateral
        End Get
        Set(ByVal Value As String)
            m_strModelLateral = Value
        End Set
    End Property

    'STEEL
    Public Property IPROSteelType() As Integer
        Get
            Return m_iSteelType
        End Get
        Set(ByVal value As Integer)
            m_iSteelType = value
        End Set
    End Property

    Public Property IDNorma() As Integer
        Get
            Return m_iIDNorma
        End Get
        Set(ByVal value As Integer)
            m_iIDNorma = value
        End Set
    End Property

    Public Property SteelNormative() As String
        Get
            Return m_strNormative
        End Get
        Set(ByVal value As String)
            m_strNormative = value
        End Set
    End Property

    Public Property SteelDataFile() As String
        Get
            Return m_strFileData
        End Get
        Set(ByVal value As String)
            m_strFileData = value
        End Set
    End Property

    Public Property SteelMaterial() As String
        Get
            Return m_strMaterial
        End Get
        Set(ByVal value As String)
            m_strMaterial = value
        End Set
    End Property
    Public Property SteelUserNormative() As String
        Get
            Return m_strSteelUserLibrary
        End Get
        Set(ByVal value As String)
            m_strSteelUserLibrary = value
        End Set
    End Property
    Public Property SteelMeasure() As String
        Get
            Return m_strMeasure
        End Get
        Set(ByVal value As String)
            m_strMeasure = value
        End Set
    End Property
    Public Property SteelLateralPlacement() As Integer
        Get
            Return m_iPlacement
        End Get
        Set(ByVal value As Integer)
            m_iPlacement = value
        End Set
    End Property

    Public Property SteelLateralPosition() As Integer
        Get
            Return m_iPosition
        End Get
        Set(ByVal value As Integer)
            m_iPosition = value
        End Set
    End Property

    'STEP
    Public Property StepModelName() As String
        Get
            Return m_strModelStepName
        End Get
        Set(ByVal value As String)
            m_strModelStepName = value
        End Set
    End Property

    ''' <summary>
    ''' Rise per step. When EditStair finds it zero or negative, it recomputes it as the stair
    ''' height divided by StepNumber.
    ''' </summary>
    Public Property StepClimb() As Double
        Get
            Return m_dblClimbing
        End Get
        Set(ByVal value As Double)
            m_dblClimbing = value
        End Set
    End Property

    Public Property StepDepth() As Double
        Get
            Return m_dblStepDepth
        End Get
        Set(ByVal Value As Double)
            m_dblStepDepth = Value
        End Set
    End Property

    Public Property StepThickness() As Double
        Get
            Return m_dblStepThickness
        End Get
        Set(ByVal Value As Double)
            m_dblStepThickness = Value
        End Set
    End Property

    Public Property StepOffsetMode() As Integer
        Get
            Return m_iStepOffsetMode
        End Get
        Set(ByVal Value As Integer)
            m_iStepOffsetMode = Value
        End Set
    End Property

    Public Property StepOffsetDist() As Double
        Get
            Return m_dblStepOffsetDist
        End Get
        Set(ByVal Value As Double)
            m_dblStepOffsetDist = Value
        End Set
    End Property

    Public Property StepOffsetZ() As Double
        Get
            Return m_dblStepOffsetZ
        End Get
        Set(ByVal Value As Double)
            m_dblStepOffsetZ = Value
        End Set
    End Property

    Public Property StepOffsetY() As Double
        Get
            Return m_dblStepOffsetY
        End Get
        Set(ByVal Value As Double)
            m_dblStepOffsetY = Value
        End Set
    End Property

#End Region 'CLASS MEMBERS AND PROPS 

#Region " PUBLIC ROUTINES "

    ''' <summary>
    ''' Page of the dropped or edited shape, taken from the drag-drop hook or from the assembly's
    ''' page member.
    ''' </summary>
    Public ReadOnly Property Page() As Object
        Get
            Return m_objPage
        End Get
    End Property

    Public ReadOnly Property PreviewPart() As zcsade.IZElement
        Get
            PreviewPart = m_cIZPartPreview
        End Get
    End Property

    Public ReadOnly Property IZBaseApp() As zcsade.IZBaseApp
        Get
            IZBaseApp = m_cIZBaseApp
        End Get
    End Property

    ''' <summary>
    ''' Casts the application handle to its options interface to read the dialog precision. It needs
    ''' m_cIZBaseApp to be set by one of the entry points first.
    ''' </summary>
    Public ReadOnly Property Precision() As Integer
        Get
            Dim cBaseOption As zcsade.IZBaseAppOptions = m_cIZBaseApp
            Precision = cBaseOption.General.DialogPrecision
        End Get
    End Property

    ''' <summary>
    ''' Reads the document's length unit through the document property interface. If that fails, the
    ''' exception is swallowed and the enum's default value is returned.
    ''' </summary>
    Public ReadOnly Property LengthUnit() As zcsade.eZLengthUnit
        Get
            Try
                Dim objDocProperties As zcsade.IZSceneDocProperty = m_cIZSceneDoc
                LengthUnit = objDocProperties.LengthUnit
            Catch ex As Exception

            End Try
        End Get
    End Property

    ''' <summary>
    ''' ON UPDATE / EDIT
    ''' </summary>
    ''' <param name="objShape"></param>
    ''' <remarks></remarks>
    Public Sub PostUpdate(ByVal objShape As Object)

    End Sub

    ''' <summary>
    ''' ON UPDATE / EDIT
    ''' </summary>
    ''' <param name="objShape"></param>
    ''' <remarks></remarks>
    Public Sub Update(ByVal objShape As Object)
    End Sub

    ''' <summary>
    ''' FIRST STEP ON EDIT
    ''' </summary>
    ''' <param name="objShape"></param>
    ''' <remarks></remarks>
    Public Sub PreUpdate(ByVal objShape As Object)

    End Sub

    ''' <summary>
    ''' EDIT / EDIT ASSEMBLED STEP
    ''' </summary>
    ''' <param name="objAssStair"></param>
    ''' <param name="Px"></param>
    ''' <param name="Py"></param>
    ''' <remarks></remarks>
    Public Sub DblClick(ByVal objAssStair As Object, ByVal Px As Long, ByVal Py As Long)
        ' Licence object used for one of two checks, depending on whether the add-in build is
        ' running.
        Dim objIPROLic As New IPROMain.IPROLic
        Dim lVerifyLic As Long = 0
        Dim lVerifyLicx As Long = 0
        Dim bLicensed As Boolean = False
        ' Late-bound: objAssStair must expose an application member, which in turn exposes the
        ' host application.
        Dim objIronCADApp As Object = objAssStair.application
        Try
            'IRONCADX
            m_cIZBaseApp = objIronCADApp.ZIronCADApp
        Catch
        End Try
        ' The fallback runs only when the first lookup left the handle empty. A handle kept from
        ' an earlier call is not replaced.
        Try
            If m_cIZBaseApp Is Nothing Then
                m_cIZBaseApp = objIronCADApp.ZInovateApp
            End If
        Catch
        End Try

        ' The add-in build validates against the host application. The other build reads the
        ' IronPROXT.lic file next to the application.
        If objIPROLic.IsIronCADAddinVersion() Then
            objIPROLic.SilentMode = False
            ' Only a plugin licence or a trial counts as licensed. Any other result leaves
            ' bLicensed False.
            Select Case objIPROLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.LicensePlugin
                    bLicensed = True
                Case IPROMain.IPROLic.LicenseAddinType.TrialVersion
                    bLicensed = True
            End Select
        Else
            objIPROLic.SilentMode = False
            lVerifyLicx = objIPROLic.verifyLicense(GetAppFolder() & "\IronPROXT.lic", , lVerifyLic)
            ' The check passes only when the returned value minus the value written back into
            ' lVerifyLic equals this fixed constant.
            If (lVerifyLicx - lVerifyLic <> 15061985) Then
                bLicensed = False
            Else
                bLicensed = True
            End If
        End If

        ' An unlicensed double click just returns. Unlike a refused drop, nothing is deleted.
        If bLicensed = False Then Return

        EditStair(objAssStair, m_cIZBaseApp)
    End Sub

    ''' <summary>
    ''' What the double click does once the licence check has passed, with the application it found:
    ''' the selected stair's children and attribute set are read back, a preview is built and
    ''' dlgSteelStairs opens in edit mode.
    ''' </summary>
    Friend Sub EditStair(ByVal objAssStair As Object, ByVal cIZBaseApp As zcsade.IZBaseApp)
        m_cIZBaseApp = cIZBaseApp
        Dim objIronCADApp As Object = objAssStair.application
        Dim objDlgMgr As IPRODialogMgr.IPRODialogMgr = New IPRODialogMgr.IPRODialogMgr
        ' If a stair dialog is already registered for this application, it is brought forward and
        ' no second editor is opened.
        Dim objDlg As dlgSteelStairs = objDlgMgr.GetIPRODialog(m_cIZBaseApp, "dlgSteelStairs")
        If Not objDlg Is Nothing Then
            objDlg.WindowState = Windows.Forms.FormWindowState.Normal
            objDlg.Activate()
            objDlg.Focus()
            Exit Sub
        Else
            ' No edit starts while any other IPRO dialog is open for this application.
            If Not objDlgMgr.AreAllDialogsClosed(m_cIZBaseApp) Then Exit Sub
        End If

        m_objPage = objAssStair.page
        m_objShapeAssembly = objAssStair
        ' The steel type is always reset to 3 on edit, so a value set earlier through
        ' IPROSteelType does not survive.
        m_iSteelType = 3 'STEEL_SPECIAL

        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim objIPROUnits As IPROUnits = New IPROUnits(m_cIZSceneDoc)

        Try
            'potrebbe esserci una selezione di fori selezinati
            Dim cIZDocx As zcsade.IZSceneDoc = m_cIZBaseApp.ActiveDoc
            ' Selection lookup failures are swallowed. The stair assembly then keeps whatever
            ' value it held before.
            Dim cIZSelMgr As zcsade.IZSelectionMgr = cIZDocx.SelectionMgr

            If cIZSelMgr Is Nothing = False Then
                Dim cIZElementSel As Object = cIZSelMgr.GetSelectedElements

                If cIZElementSel Is Nothing = False Then
                    If cIZElementSel.length > 0 Then

                        m_cIZAssStairs = cIZElementSel(0)

                    End If
                End If

            End If
        Catch
        End Try

        'lateral SX
        Try
            Dim iNumSteel As Integer = 0
            Dim iNumStep As Integer = 0
            ' If no assembly was selected, this call throws. The outer Catch then skips all child
            ' sorting, so no steps, laterals or steels are loaded.
            Dim cIZChilds As Object = m_cIZAssStairs.GetChildren
            If cIZChilds Is Nothing = False Then
                Dim iCountx As Integer = 0
                For iCountx = 0 To cIZChilds.length - 1 Step 1
                    Dim cIZChild As zcsade.IZElement = cIZChilds(iCountx)

                    'lateral children
                    Try
                        ' Each attribute lookup below has its own Try, so one missing set does not
                        ' stop the other checks. A single child can match several tags.
                        Dim cIZAttMgr As zcsade.IZAttributeMgr = cIZChild.AttributeMgr
                        Dim cIZAttSet As zcsade.IZAttributeSet = Nothing

                        'Do I add the child to the SX or DX lateral list?
                        Try
                            cIZAttSet = cIZAttMgr.GetAttributeSet("IPROSteelStairs_SteelSX")
                            If Not cIZAttSet Is Nothing Then
                                ' The child is converted to a page shape so that IPROSteels can
                                ' read its profile, including the thickness used for screws.
                                Dim cIPROInstSx As Object = XformIZElementToTShape(Me.m_objPage, cIZChild)
                                m_cIPROSteelLeft = New IPROSteels(cIZChild, cIPROInstSx.instanceshape)
                                m_dblThicknessForScrew = m_cIPROSteelLeft.ThicknessForStairs
                            End If
                        Catch
                        End Try
                        Try
                            ' A child tagged as the right steel overwrites the screw thickness set
                            ' by the left one when it comes later in child order.
                            cIZAttSet = cIZAttMgr.GetAttributeSet("IPROSteelStairs_SteelDX")
                            If Not cIZAttSet Is Nothing Then
                                Dim cIPROInstDx As Object = XformIZElementToTShape(Me.m_objPage, cIZChild)
                                m_cIPROSteelRight = New IPROSteels(cIZChild, cIPROInstDx.instanceshape)
                                m_dblThicknessForScrew = m_cIPROSteelRight.ThicknessForStairs
                            End If
                        Catch
                        End Try

                        Try
                            cIZAttSet = cIZAttMgr.GetAttributeSet("IPROSteelStairs_LateralDX")
                            If Not cIZAttSet Is Nothing Then
                                m_cIZLateralDx = cIZChild
                            End If
                        Catch
                        End Try
                        Try
                            cIZAttSet = cIZAttMgr.GetAttributeSet("IPROSteelStairs_LateralSX")
                            If Not cIZAttSet Is Nothing Then
                                m_cIZLateralSx = cIZChild
                            End If
                        Catch
                        End Try

                        'Do I add the child to the Step list?
                        Try
                            cIZAttSet = cIZAttMgr.GetAttributeSet("IPROSteelStairsStep")
                            If Not cIZAttSet Is Nothing Then
                                ' The step array grows by one slot per tagged child. iNumStep is
                                ' the next free index and ends as the count.
                                Array.Resize(m_cIZSteps, iNumStep + 1)
                                m_cIZSteps(iNumStep) = cIZChild
                                iNumStep += 1
                            End If
                        Catch
                        End Try

                        'Do I add the child to the Landing list?
                        Try
                            cIZAttSet = cIZAttMgr.GetAttributeSet("IPROSteelStairs_SteelLanding")
                            If Not cIZAttSet Is Nothing Then

                                Dim cIPROInstLanding As Object = XformIZElementToTShape(Me.m_objPage, cIZChild)

                                Dim cLandingSteel As IPROSteels = New IPROSteels(cIZChild, cIPROInstLanding.instanceshape)
                                ' Grows in the same way as the step array, with iNumSteel as the
                                ' next free slot.
                                Array.Resize(m_cLandingSteels, iNumSteel + 1)
                                m_cLandingSteels(iNumSteel) = cLandingSteel
                                iNumSteel += 1
                            End If
                        Catch
                        End Try

                        'Do I add the child to the Landing
                        Try
                            cIZAttSet = cIZAttMgr.GetAttributeSet("IPROSteelStairs_LandingElement")
                            If Not cIZAttSet Is Nothing Then
                                m_cIZLandingElm = cIZChild
                            End If
                        Catch
                        End Try

                    Catch
                    End Try
                Next

            End If

        Catch
        End Try

        ' A stair with no tagged steps leaves m_cIZSteps as Nothing, so both checks are needed
        ' before indexing.
        If m_cIZSteps Is Nothing = False Then
            If m_cIZSteps.Length > 0 Then m_cIZStepElement = m_cIZSteps(0)
        End If

        ' Runs after the children are sorted, so the stored attributes are read with the step and
        ' lateral elements already known.
        GetAttributes()

        If m_cIZSteps Is Nothing = False Then
            ' An unset step number (zero) becomes the step count minus one, and at least 1. For
            ' example, 11 tagged steps give 10.
            If m_cIZSteps.Length > 0 Then
                ' se gli step hanno dimensioni => nessun attributo valorizzato
                ' se gli step sono meno del lato => attributo presente
                ' se gli step sono in numero coerente => attributo presente
                If (m_iStepNumber = Nothing) Then m_iStepNumber = Max(1, m_cIZSteps.Length - 1)
                ' Example: height 3000 over 10 steps gives a climb of 300. m_iStepNumber is at
                ' least 1 here, so the division never divides by zero.
                If (m_dblClimbing <= 0) Then m_dblClimbing = m_dblStairsHeight / m_iStepNumber 'additional protection
            End If
        End If

        ' Runs after the attributes and step count are loaded, and before the preview is built
        ' from them.
        GetStairAngle()
        CreatePreviewPart()

        ' Lateral elements take precedence: their thickness replaces any value taken from the left
        ' or right steel.
        If Not m_cIZLateralDx Is Nothing Or Not m_cIZLateralSx Is Nothing Then
            m_dblThicknessForScrew = Me.m_dblLateralThickness
        End If

        ' The host window handle is wrapped so that the dialog opens owned by the IronCAD window.
        Dim iHWND As Integer = objIronCADApp.hwnd
        Dim win As New Win32HWNDWrapper(CType(iHWND, IntPtr))
        m_strPreviousLateral = m_strModelLateral
        m_strPreviousStep = m_strModelStepName
        ' Pythagoras on length and height. For example, length 4000 and height 3000 give a real
        ' length of 5000.
        m_dblStairsRealLength = Sqrt(m_dblStairsLength * m_dblStairsLength + m_dblStairsHeight * m_dblStairsHeight)
        m_dblPreviousLenght = m_dblStairsRealLength
        m_strPreviousMeasure = m_strMeasure
        m_iPreviousLandingType = m_iLandingType
        m_strPreviousLanding = m_strModelLanding

        Dim objDlg1 As New dlgSteelStairs
        ' Registering the dialog lets a later double click find it through GetIPRODialog, which
        ' brings it forward instead of opening a second one.
        objDlgMgr.StoreIPRODialog(m_cIZBaseApp, objDlg1, "dlgSteelStairs")
        objDlg1.IPROSteelStairs = Me
        ' Edit mode tells the dialog to work on the existing assembly rather than a fresh drop.
        objDlg1.OnEdit = True
        objDlg1.Show(win)

    End Sub

    ''' <summary>
    ''' INSERT STEPS
    ''' </summary>
    ''' <param name="objAssStair"></param>
    ''' <param name="pDragDropHook"></param>
    ''' <remarks></remarks>
    Public Sub DropHook(ByVal objAssStair As Object, ByVal pDragDropHook As Object)

        Dim objIPROLic As New IPROMain.IPROLic
        Dim lVerifyLic As Long = 0
        Dim lVerifyLicx As Long = 0
        Dim bLicensed As Boolean = False
        ' Here the application comes from the drag-drop hook instead of the dropped shape.
        Dim objIronCADApp As Object = pDragDropHook.application

        Try
            'IRONCADX 7 - modified 040321
            m_cIZBaseApp = objIronCADApp.ZIronCADApp
        Catch
        End Try
        'first AddIn Version without IronCADX
        Try
            If m_cIZBaseApp Is Nothing Then
                m_cIZBaseApp = objIronCADApp.ZInovateApp
            End If
        Catch
        End Try

        Dim objDlgMgr As IPRODialogMgr.IPRODialogMgr = New IPRODialogMgr.IPRODialogMgr
        ' The drop is ignored while any IPRO dialog is open, before the licence is even checked.
        ' The dropped shape then stays as it is.
        If objDlgMgr.AreAllDialogsClosed(m_cIZBaseApp) = False Then Exit Sub

        If objIPROLic.IsIronCADAddinVersion() Then
            objIPROLic.SilentMode = False
            Select Case objIPROLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.LicensePlugin
                    bLicensed = True
                Case IPROMain.IPROLic.LicenseAddinType.TrialVersion
                    bLicensed = True
            End Select
        Else
            objIPROLic.SilentMode = False
            lVerifyLicx = objIPROLic.verifyLicense(GetAppFolder() & "\IronPROXT.lic", , lVerifyLic)
            If (lVerifyLicx - lVerifyLic <> 15061985) Then
                bLicensed = False
            Else
                bLicensed = True
            End If
        End If

        ' A failed check is still passed on, because PlaceDroppedStair is the step that removes
        ' the refused shape.
        PlaceDroppedStair(objAssStair, pDragDropHook, m_cIZBaseApp, bLicensed)
    End Sub

    ''' <summary>
    ''' What the drop does after the licence check, with the application it found and the check's
    ''' result: a refused (or unselected) drop is deleted; otherwise the preview's box is read and
    ''' dlgSteelStairs opens on it.
    ''' </summary>
    Friend Sub PlaceDroppedStair(ByVal objAssStair As Object, ByVal pDragDropHook As Object, ByVal cIZBaseApp As zcsade.IZBaseApp, ByVal bLicensed As Boolean)
        m_cIZBaseApp = cIZBaseApp
        Dim objDlgMgr As IPRODialogMgr.IPRODialogMgr = New IPRODialogMgr.IPRODialogMgr
        ' The page is taken first because the delete branch below needs it to refresh the view.
        m_objPage = pDragDropHook.page

        'potrebbe esserci una selezione di fori selezinati
        Try

            Dim cIZDocx As zcsade.IZSceneDoc = m_cIZBaseApp.ActiveDoc
            Dim cIZSelMgr As zcsade.IZSelectionMgr = cIZDocx.SelectionMgr

            If cIZSelMgr Is Nothing = False Then
                Dim cIZElementSel As Object = cIZSelMgr.GetSelectedElements

                If cIZElementSel Is Nothing = False Then
                    If cIZElementSel.length > 0 Then

                        m_cIZAssStairs = cIZElementSel(0)

                    End If
                End If

            End If
        Catch
        End Try

        Dim cIZChilds As Object = Nothing
        ' GetChildren is called only when the selection yielded an assembly. Otherwise cIZChilds
        ' stays Nothing and the loop is skipped.
        If m_cIZAssStairs Is Nothing = False Then cIZChilds = m_cIZAssStairs.GetChildren
        If cIZChilds Is Nothing = False Then
            Dim iCountx As Integer = 0
            For iCountx = 0 To cIZChilds.length - 1 Step 1
                Dim _cIZChild As zcsade.IZElement = cIZChilds(iCountx)

                'Preview Part
                If _cIZChild.Name = "StairPreview" Then
                    m_cIZPartPreview = cIZChilds(iCountx)
                    Exit For
                End If
            Next
        End If

        ' An unlicensed drop, or one with nothing selected, is removed from the scene and the page
        ' is refreshed so that no half-built assembly remains.
        If (bLicensed = False) Or (m_cIZAssStairs Is Nothing = True) Then
            'INSERITO 20140224 - DELETE ASSEMBLY IF NOT COMPLETE
            Dim iToolBin As ICAOCommon.SceneUtils = New ICAOCommon.SceneUtils
            iToolBin.DeleteShape(objAssStair)
            iToolBin = Nothing
            m_objPage.update()
            Exit Sub
        End If

        ' A licensed drop without a preview child stays in the scene, but no dialog opens.
        If m_cIZPartPreview Is Nothing = True Then Exit Sub

        'tutto ok procede...
        m_objShapeAssembly = objAssStair
        m_iSteelType = 3 'STEEL_SPECIAL

        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim objIPROUnits As IPROUnits = New IPROUnits(m_cIZSceneDoc)

        ' The real length is read first, so the preview transform is stored before the height,
        ' angle and width are read from the same preview.
        m_dblStairsRealLength = GetStairRealLength()
        m_dblStairsHeight = GetStairHeight()
        m_dblStairsAngle = GetStairAngle()
        m_dblStairsWidth = GetStairWidth()

        ' Late-bound access to the host window handle through the hook, so that the dialog is
        ' owned by the application window.
        Dim iHWND As Integer = pDragDropHook.application.hwnd
        Dim win As New Win32HWNDWrapper(CType(iHWND, IntPtr))

        Dim objDlg As New dlgSteelStairs
        objDlgMgr.StoreIPRODialog(m_cIZBaseApp, objDlg, "dlgSteelStairs")
        objDlg.IPROSteelStairs = Me
        objDlg.Show(win)

    End Sub

    ''' <summary>
    ''' Returns the diagonal of the preview's size box in page units. Without a preview it returns
    ''' the stored real length. If anything throws, the function ends without a Return and so gives
    ''' 0.
    ''' </summary>
    Public Function GetStairRealLength() As Double
        Try
            'VERIFICO PREVIEW PART
            'Verifico modifiche preview
            If Not Me.m_cIZPartPreview Is Nothing Then
                Dim cIZSceneElement As zcsade.IZSceneElement = Me.m_cIZPartPreview
                Dim iZm As zcsade.IZMathMatrix = cIZSceneElement.GetPositionTransform
                Dim cIZMathVectorPos As zcsade.ZMathVector = New zcsade.ZMathVector
                m_cIZMtrxPart = iZm.Copy

                Dim cIZblc As zcsade.IZSizeBox = Me.m_cIZPartPreview
                Dim objIPROUtils As New IPROUnits(Me.m_cIZPartPreview)

                ' The box sizes come in system length units and are converted to page units before
                ' they are combined.
                Dim dblPageLength As Double = objIPROUtils.ConvertUnits(Nothing, cIZblc.Length, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                Dim dblPageWidth As Double = objIPROUtils.ConvertUnits(Nothing, cIZblc.Width, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                ' The diagonal uses the box's Length and Width. For example, 4000 and 3000 give
                ' 5000.
                m_dblStairsRealLength = System.Math.Sqrt(dblPageLength * dblPageLength + dblPageWidth * dblPageWidth)

            End If
            ' The result is also stored in the field, so callers such as PlaceDroppedStair and the
            ' dialog see the same value.
            Return m_dblStairsRealLength
        Catch
        End Try

    End Function

#End Region 'PUBLIC ROUTINES 

End Class
