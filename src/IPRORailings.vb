' Implements an IronCAD add-on that turns a dropped catalog shape into a railing. On drop it finds
' the face that was hit, lines up a red preview box with that face's longest edge, and opens a
' dialog that holds a reference to this object. The dialog then calls SetLength, SetHeight,
' GetLength and the public names and flags. It finishes with either PlaceRailings, which loads
' posts, intermediate rails, a handrail and a kick strip from .ics files into the dropped
' container, or PlaceRailingAss, which loads one prebuilt railing assembly at the top level of the
' scene. All placement shares one frame (m_cIZMtrxPart, whose local X runs along the railing), the
' face slope m_dblAngZ and the mirror flag. Settings are saved as attribute sets and read back on
' double-click so an existing railing can be edited.
Imports System.Runtime.InteropServices
Imports System.IO
Imports interop


''' <summary>
''' COM-visible add-on class. SetAssemblyRailingBehavior writes this same Guid into a placed
''' assembly's add-on component, so that shape's drop and double-click events are routed back to
''' DropHook and DblClick here.
''' </summary>
<ProgId("Profilati.IPRORailings")> _
<Guid("DAFF5B5F-66F2-4269-AE3C-0570FE9D7F53")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class IPRORailings

#Region "Public properties"
#Region "Variables"
    ''' <summary>
    ''' Active scene document, captured in DblClick or DropHook. Update, Redraw, selection and
    ''' TriBall calls all go through it, so it must be set before any Place or Set method runs.
    ''' </summary>
    Private m_cIZSceneDoc As ICApiIronCAD.IZSceneDoc
    ''' <summary>
    ''' Application object, taken from ZIronCADApp or, failing that, ZInovateApp. It is cast as
    ''' needed to the options, setups and math-utility interfaces.
    ''' </summary>
    Private m_cIZBaseApp As ICApiIronCAD.IZBaseApp

    ''' <summary>
    ''' Container that owns all placed pieces: the dropped shape (DropHook) or the selected element
    ''' (DblClick). Post, rail, handrail and kick-strip models are loaded as its children, and its
    ''' "IPRORailings" attribute set stores the settings. It is cleared when an assembly railing is
    ''' edited instead.
    ''' </summary>
    Private m_cIZAssRailings As ICApiIronCAD.IZAssembly    'railings part containers
    ''' <summary>
    ''' Child of the container named "RailingsPreview". Its size-box length and position transform
    ''' define the railing's extent and frame until an assembly railing replaces it.
    ''' </summary>
    Private m_cIZPartPreview As ICApiIronCAD.IZElement     'part preview
    ''' <summary>
    ''' Scene shape of the container. PlaceRailings turns it into a tree shape to create fastener
    ''' holes on it.
    ''' </summary>
    Private m_objShapeAssembly As Object
    ''' <summary>
    ''' Page of the dropped or clicked shape. It is refreshed with update after each change and is
    ''' needed to convert scene elements into tree shapes.
    ''' </summary>
    Private m_objPage As Object
    ''' <summary>
    ''' Placement frame: origin at the railing start and local X along the railing. It is filled
    ''' from the preview (GetLength), from stored attributes, or from the assembly (UpdateMatrix).
    ''' It is kept unmirrored; each placement copies it and mirrors only the copy when m_bMirrored
    ''' is set.
    ''' </summary>
    Private m_cIZMtrxPart As ICApiIronCAD.IZMathMatrix

    ''' <summary>
    ''' Railing length in page units. Post spacing and the lengths of the intermediate rails,
    ''' handrail and kick strip are all derived from it.
    ''' </summary>
    Private m_dblLength As Double
    ''' <summary>
    ''' Railing height in page units, as last passed to SetHeight or read from attributes.
    ''' </summary>
    Private m_dblHeight As Double
    ''' <summary>
    ''' Angle in degrees between global +Z and the normal of the face the railing was dropped on. It
    ''' is 0 on a level face and feeds the sin, cos and tan corrections used for oblique placement.
    ''' </summary>
    Private m_dblAngZ As Double
    ''' <summary>
    ''' Thickness of the element the railing was dropped on, in page units, or 0 when no source
    ''' gives one. PlaceRailing writes it into each post's ScrewOffset parameter.
    ''' </summary>
    Private m_dblElmDropThickness
    'railing
    Private m_cIZRailings() As ICApiIronCAD.IZElement   'array of railing elements
    ''' <summary>
    ''' First post. CopyRailingElement links new posts from it, and its "Handrail" and "Railing"
    ''' connectors position the other pieces.
    ''' </summary>
    Private m_cIZRailingElement As ICApiIronCAD.IZElement
    ''' <summary>
    ''' Post model file name without the .ics extension, looked up in the stairs railings folder.
    ''' </summary>
    Private m_strModelRailingName As String
    'assembly railing
    Private m_cIZRailingAssElement As ICApiIronCAD.IZElement
    ''' <summary>
    ''' Model name of the prebuilt assembly; also stored under "RailingName" in the
    ''' "IPROAssRailings" attribute set.
    ''' </summary>
    Private m_strModelAssRailingName As String

    'railing
    Private m_iRailingsNumber As Integer
    ''' <summary>
    ''' Distance from the railing start to the outer face of the first post, in page units.
    ''' </summary>
    Private m_dblStartOffset As Double
    ''' <summary>
    ''' Distance from the railing end to the outer face of the last post, in page units.
    ''' </summary>
    Private m_dblEndOffset As Double
    ''' <summary>
    ''' Set True by PlaceAssemblyRailing when the drop face is not level, and restored from
    ''' attributes. Nothing in this class resets it to False.
    ''' </summary>
    Private m_bPlacementOnOblique As Boolean
    ''' <summary>
    ''' On an oblique face, True makes posts and rails stand vertical instead of perpendicular to
    ''' the face, and switches on the cos and tan length corrections.
    ''' </summary>
    Private m_bVerticalPlacement As Boolean

    ''' <summary>
    ''' Post width from the post model's "W" parameter, in page units. It sets post spacing and the
    ''' extra height on slopes.
    ''' </summary>
    Private m_dblRailingWidth
    ''' <summary>
    ''' Post depth from the post model's "L" parameter, in page units. Half of it offsets the kick
    ''' strip sideways.
    ''' </summary>
    Private m_dblRailingLength
    'railing
    Private m_bPlaceHandrail As Boolean
    ''' <summary>
    ''' Selects in PlaceRailings whether intermediate rails are placed or removed.
    ''' </summary>
    Private m_bPlaceIntermediateRail As Boolean
    ''' <summary>
    ''' Selects in PlaceRailings whether the kick strip is placed or removed.
    ''' </summary>
    Private m_bPlaceKickStrip As Boolean
    'handrail
    Private m_cIZHandrailElement As ICApiIronCAD.IZElement
    ''' <summary>
    ''' Handrail model file name without extension, looked up in the stairs handrail folder.
    ''' </summary>
    Private m_strModelHandrailName As String
    ''' <summary>
    ''' How far the handrail reaches past the railing start, in page units. It shifts the handrail
    ''' back along local X.
    ''' </summary>
    Private m_dblStartHandrailExtension As Double
    ''' <summary>
    ''' How far the handrail reaches past the railing end, in page units. It is only added to the
    ''' handrail length.
    ''' </summary>
    Private m_dblEndHandrailExtension As Double
    'intermediate rail
    Private m_cIZIntermediateRails() As ICApiIronCAD.IZElement   'array of intermediate rail elements
    ''' <summary>
    ''' First intermediate rail, used as the link source by CopyIntermediateRailElement.
    ''' </summary>
    Private m_cIZIntermediateRailElement As ICApiIronCAD.IZElement
    Private m_strModelIntermediateRailName As String
    ''' <summary>
    ''' Height of the intermediate rails in the railing frame, in page units. It is tilted on
    ''' oblique vertical placement.
    ''' </summary>
    Private m_dblIntermediateOffset As Double
    Private m_iIntermediateNumber As Integer
    Private m_dblIntermediateDistance As Double
    'kick strip
    Private m_cIZKickStripElement As ICApiIronCAD.IZElement
    ''' <summary>
    ''' Kick-strip model file name without extension.
    ''' </summary>
    Private m_strModelKickStripName As String
    ''' <summary>
    ''' Kick-strip "W" parameter in page units.
    ''' </summary>
    Private m_dblKickStripWidth As Double
    ''' <summary>
    ''' Kick-strip "H" parameter in page units. It lengthens the strip on slopes.
    ''' </summary>
    Private m_dblKickStripHeight As Double

    'Railing
    Private m_strPreviousRailing As String
    'handrail
    Private m_strPreviousHandrail As String
    'intermediate rail
    Private m_strPreviousIntermediateRail As String
    'kick strip
    Private m_strPreviousKickStrip As String

    'handrail
    Private m_iHandrailPointID As Integer
    'railing
    Private m_iRailingPointID As Integer

    ''' <summary>
    ''' Parameter grid of the assembly dialog. PopulateGridAssRailingParameter fills it, so it must
    ''' be assigned before CreateAssRailing runs.
    ''' </summary>
    Private m_cGridParam As DataGridView
    ''' <summary>
    ''' Mirror flag. Every placement mirrors its copy of the frame about the ZX plane when it is
    ''' set.
    ''' </summary>
    Private m_bMirrored As Boolean

#End Region

#Region "Properties"

    Public ReadOnly Property Page() As Object
        Get
            Page = m_objPage
        End Get
    End Property
    Public ReadOnly Property IZBaseApp() As ICApiIronCAD.IZBaseApp
        Get
            IZBaseApp = m_cIZBaseApp
        End Get
    End Property
    ''' <summary>
    ''' Number of decimals the application uses in its dialogs, read by casting the application
    ''' object to its options interface.
    ''' </summary>
    Public ReadOnly Property Precision() As Integer
        Get
            'Determine how many digits after the comma will be shown
            Dim cIZBaseAppOptions As ICApiIronCAD.IZBaseAppOptions
            cIZBaseAppOptions = m_cIZBaseApp
            Precision = cIZBaseAppOptions.General.DialogPrecision
        End Get
    End Property
    ''' <summary>
    ''' Document length unit. If the cast or read fails, the enum's default value is returned.
    ''' </summary>
    Public ReadOnly Property LengthUnit() As ICApiIronCAD.eZLengthUnit
        Get
            'Return unit length Default
            Try
                Dim cIZSceneDocProp As ICApiIronCAD.IZSceneDocProperty
                cIZSceneDocProp = m_cIZSceneDoc
                LengthUnit = cIZSceneDocProp.LengthUnit
            Catch ex As Exception
            End Try
        End Get
    End Property
    Public ReadOnly Property RailingElementAss() As ICApiIronCAD.IZElement    'Railings Part Element
        Get
            RailingElementAss = m_cIZRailingAssElement
        End Get
    End Property
    Public ReadOnly Property PreviewPart() As ICApiIronCAD.IZElement    'Railings Part Element
        Get
            PreviewPart = m_cIZPartPreview
        End Get
    End Property
    Public Property KickStripModelName() As String
        Get
            KickStripModelName = m_strModelKickStripName
        End Get
        Set(ByVal Value As String)
            m_strModelKickStripName = Value
        End Set
    End Property
    Public Property IntermediateRailModelName() As String
        Get
            IntermediateRailModelName = m_strModelIntermediateRailName
        End Get
        Set(ByVal Value As String)
            m_strModelIntermediateRailName = Value
        End Set
    End Property
    Public Property HandrailModelName() As String
        Get
            HandrailModelName = m_strModelHandrailName
        End Get
        Set(ByVal Value As String)
            m_strModelHandrailName = Value
        End Set
    End Property
    Public Property RailingAssModelName() As String
        Get
            RailingAssModelName = m_strModelAssRailingName
        End Get
        Set(ByVal Value As String)
            m_strModelAssRailingName = Value
        End Set
    End Property
    Public Property RailingModelName() As String
        Get
            RailingModelName = m_strModelRailingName
        End Get
        Set(ByVal Value As String)
            m_strModelRailingName = Value
        End Set
    End Property
    Public Property RailingsNumber() As Integer
        Get
            RailingsNumber = m_iRailingsNumber
        End Get
        Set(ByVal Value As Integer)
            m_iRailingsNumber = Value
        End Set
    End Property
    Public Property StartOffset() As Double
        Get
            StartOffset = m_dblStartOffset
        End Get
        Set(ByVal Value As Double)
            m_dblStartOffset = Value
        End Set
    End Property
    Public Property EndOffset() As Double
        Get
            EndOffset = m_dblEndOffset
        End Get
        Set(ByVal Value As Double)
            m_dblEndOffset = Value
        End Set
    End Property
    Public Property StartHandrailExtension() As Double
        Get
            StartHandrailExtension = m_dblStartHandrailExtension
        End Get
        Set(ByVal Value As Double)
            m_dblStartHandrailExtension = Value
        End Set
    End Property
    Public Property EndHandrailExtension() As Double
        Get
            EndHandrailExtension = m_dblEndHandrailExtension
        End Get
        Set(ByVal Value As Double)
            m_dblEndHandrailExtension = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only because it comes from the drop face in PlaceAssemblyRailing or from stored
    ''' attributes, never from the dialog.
    ''' </summary>
    Public ReadOnly Property PlacementOnOblique() As Boolean
        Get
            PlacementOnOblique = m_bPlacementOnOblique
        End Get
    End Property
    Public Property VerticalPlacement() As Boolean
        Get
            VerticalPlacement = m_bVerticalPlacement
        End Get
        Set(ByVal Value As Boolean)
            m_bVerticalPlacement = Value
        End Set
    End Property
    Public Property PlaceHandrail() As Boolean
        Get
            PlaceHandrail = m_bPlaceHandrail
        End Get
        Set(ByVal Value As Boolean)
            m_bPlaceHandrail = Value
        End Set
    End Property
    Public Property PlaceIntermediateRail() As Boolean
        Get
            PlaceIntermediateRail = m_bPlaceIntermediateRail
        End Get
        Set(ByVal Value As Boolean)
            m_bPlaceIntermediateRail = Value
        End Set
    End Property
    Public Property PlaceKickStrip() As Boolean
        Get
            PlaceKickStrip = m_bPlaceKickStrip
        End Get
        Set(ByVal Value As Boolean)
            m_bPlaceKickStrip = Value
        End Set
    End Property
    ''' <summary>
    ''' Only changes the flag. Positions change on the next Place call or through
    ''' MirrorAssemblyRailing.
    ''' </summary>
    Public Property MirroredPlacement() As Boolean
        Get
            MirroredPlacement = m_bMirrored
        End Get
        Set(ByVal Value As Boolean)
            m_bMirrored = Value
        End Set
    End Property
    ''' <summary>
    ''' Intermediate rail height; PlaceIntermediateRailing reads it through m_dblIntermediateOffset.
    ''' </summary>
    Public Property IntermediateStartOffset() As Double
        Get
            IntermediateStartOffset = m_dblIntermediateOffset
        End Get
        Set(ByVal Value As Double)
            m_dblIntermediateOffset = Value
        End Set
    End Property
    Public Property IntermediateDistance() As Double
        Get
            IntermediateDistance = m_dblIntermediateDistance
        End Get
        Set(ByVal Value As Double)
            m_dblIntermediateDistance = Value
        End Set
    End Property
    Public Property IntermediateNumber() As Integer
        Get
            IntermediateNumber = m_iIntermediateNumber
        End Get
        Set(ByVal Value As Integer)
            m_iIntermediateNumber = Value
        End Set
    End Property

#End Region


#End Region

#Region "Addin events"

    ''' <summary>
    ''' Receives the post-update event routed to the add-on by SetAssemblyRailingBehavior and does
    ''' nothing.
    ''' </summary>
    Public Sub PostUpdate(ByVal objShape As Object)
    End Sub

    ''' <summary>
    ''' Receives the update event and does nothing.
    ''' </summary>
    Public Sub Update(ByVal objShape As Object)
    End Sub

    ''' <summary>
    ''' Receives the pre-update event routed to the add-on and does nothing.
    ''' </summary>
    Public Sub PreUpdate(ByVal objShape As Object)
    End Sub

    ''' <summary>
    ''' Double-click entry point. After the license check it either opens the assembly dialog for a
    ''' prebuilt railing, or rebuilds the element lists of a post-based railing from its tagged
    ''' children. It then reloads the stored settings, recreates the preview and opens the railings
    ''' dialog in edit mode.
    ''' </summary>
    Public Sub DblClick(ByVal objPart As Object, ByVal Px As Long, ByVal Py As Long)
        'if the part related to the AddOn information is double clicked
        'this routine will be called

        Dim cLic As New IPROMain.IPROLic
        Dim lServerlicense As Long
        Dim lLocallicense As Long
        Dim bLicenseOk As Boolean

        lServerlicense = 0
        lLocallicense = 0
        bLicenseOk = False
        ' Late-bound so both the IronCAD and the Inovate application objects can be queried below.
        Dim objApp

        'get IronCAD application object
        objApp = objPart.application
        ' The first call fails quietly when the property is missing, leaving m_cIZBaseApp Nothing
        ' so the second property is tried.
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

        ' Add-in builds ask the application for the license type; only temporary and permanent
        ' licenses pass, and not-issued or any other value leaves bLicenseOk False.
        If cLic.IsIronCADAddinVersion Then
            cLic.SilentMode = False
            Select Case cLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.LICENSETYPE_NOTISSUED
                Case IPROMain.IPROLic.LicenseAddinType.LICENSETYPE_TEMPORARY
                    bLicenseOk = True
                Case IPROMain.IPROLic.LicenseAddinType.LICENSETYPE_PERMANENT
                    bLicenseOk = True
                Case Else
            End Select
        Else
            cLic.SilentMode = False
            ' verifyLicense returns one value and fills lLocallicense by reference. The license
            ' passes only when their difference equals the fixed constant below.
            lServerlicense = cLic.verifyLicense(Utils.GetAppFolder() & "\IronPROXT.lic", "", lLocallicense)
            If Not ((lServerlicense - lLocallicense) = 15061985) Then
                bLicenseOk = False
            Else
                bLicenseOk = True
            End If
        End If

        ' Without a valid license the double-click is ignored and no dialog opens.
        If bLicenseOk = True Then

            'Set the page
            m_objPage = objPart.page                            'set the page
            m_objShapeAssembly = objPart                        'set the railings part

            m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc              'set the scene document

            'creates IPROUnits Class instance
            Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)

            'get selected elements
            Try
                ' The first selected element becomes the container. If nothing is selected,
                ' m_cIZAssRailings keeps its previous value, which is Nothing on a fresh instance.
                Dim cIZSceneDocSel As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
                Dim cIZSelectionMgr As ICApiIronCAD.IZSelectionMgr = cIZSceneDocSel.SelectionMgr
                If Not (cIZSelectionMgr Is Nothing) Then
                    Dim objSelected As Object = cIZSelectionMgr.GetSelectedElements
                    If Not (objSelected Is Nothing) Then
                        If objSelected.length > 0 Then
                            m_cIZAssRailings = objSelected(0)
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try

            ' Assembly railings carry the "IPROAssRailings" set. GetAssRailingAttributes has
            ' already loaded height, length, frame, angle and mirror state when it returns True.
            If GetAssRailingAttributes(m_cIZAssRailings) Then
                'Edit railing assembly
                m_cIZRailingAssElement = m_cIZAssRailings
                m_cIZAssRailings = Nothing
                ' As for a run below: another model picked in the dialog replaces this assembly.
                m_strPreviousRailing = m_strModelAssRailingName

                ' Edits the assembly through the assembly dialog and skips the post-based path
                ' entirely.
                StartEditAssRailing()
                Exit Sub
            End If

            'check if we have railings and handrails
            Try
                ' iHandrails counts intermediate rails, not handrails, and sizes
                ' m_cIZIntermediateRails.
                Dim iHandrails As Integer = 0
                m_iRailingsNumber = 0
                ' m_iRailingsNumber is recounted from the children so the dialog shows the posts
                ' that actually exist.
                Dim objChildren As Object = Me.m_cIZAssRailings.GetChildren
                If Not (objChildren Is Nothing) Then
                    For iIndex As Integer = 0 To objChildren.length - 1
                        Dim cIZRailing As ICApiIronCAD.IZElement = objChildren(iIndex)
                        Try
                            With cIZRailing.AttributeMgr
                                Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet = Nothing
                                Try
                                    ' Each child is tested against all four attribute sets
                                    ' independently, so a failed lookup on one set does not skip
                                    ' the others.
                                    cIZAttrSet = .GetAttributeSet("IPRORailingElement")
                                    If Not (cIZAttrSet Is Nothing) Then
                                        Array.Resize(m_cIZRailings, m_iRailingsNumber + 1)
                                        m_cIZRailings(m_iRailingsNumber) = cIZRailing
                                        m_iRailingsNumber += 1
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    cIZAttrSet = .GetAttributeSet("IPROIntermediateRailElement")
                                    If Not (cIZAttrSet Is Nothing) Then
                                        ' Each match grows the array by one, so after the loop its
                                        ' length equals the number of tagged intermediate rails.
                                        Array.Resize(m_cIZIntermediateRails, iHandrails + 1)
                                        m_cIZIntermediateRails(iHandrails) = cIZRailing
                                        iHandrails += 1
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    cIZAttrSet = .GetAttributeSet("IPROHandrailElement")
                                    If Not (cIZAttrSet Is Nothing) Then
                                        ' A handrail or kick strip keeps only one reference; if
                                        ' several children are tagged, the last one found wins.
                                        m_cIZHandrailElement = cIZRailing
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    cIZAttrSet = .GetAttributeSet("IPROKickStripsElement")
                                    If Not (cIZAttrSet Is Nothing) Then
                                        m_cIZKickStripElement = cIZRailing
                                    End If
                                Catch ex As Exception
                                End Try
                            End With
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Catch ex As Exception
            End Try
            ' The first tagged post becomes the template for links and the source of connector
            ' positions.
            If Not (m_cIZRailings Is Nothing) Then
                If m_cIZRailings.Length > 0 Then
                    m_cIZRailingElement = m_cIZRailings(0)
                End If
            End If
            If Not (m_cIZIntermediateRails Is Nothing) Then
                If m_cIZIntermediateRails.Length > 0 Then
                    m_cIZIntermediateRailElement = m_cIZIntermediateRails(0)
                End If
            End If


            'get attributes
            Me.GetAttributes()
            ' Must follow GetAttributes, because the preview is built from the stored length,
            ' height and frame.
            Me.CreatePreviewPart()
            ' Recording the loaded model names means a later Place call replaces only the pieces
            ' whose model the user changes in the dialog.
            m_strPreviousRailing = Me.m_strModelRailingName
            m_strPreviousHandrail = Me.m_strModelHandrailName
            m_strPreviousIntermediateRail = Me.m_strModelIntermediateRailName
            m_strPreviousKickStrip = Me.m_strModelKickStripName

            'show railings form
            Dim hWin As Integer = objApp.hwnd
            ' The wrapper makes IronCAD's main window the dialog owner. Show is modeless, so
            ' DblClick returns at once and the dialog calls back through its IPRORailings
            ' reference.
            Dim win As New Win32HWNDWrapper(CType(hWin, IntPtr))
            Dim dlgR As New dlgRailings
            'the dialog has the reference to this railings object
            dlgR.IPRORailings = Me
            dlgR.OnEdit = True
            dlgR.Show(win)
        End If

    End Sub


    ''' <summary>
    ''' Opens the assembly dialog for an existing assembly railing. The grid reference is kept so
    ''' PopulateGridAssRailingParameter can fill it later.
    ''' </summary>
    Private Sub StartEditAssRailing()
        Dim hWin As Integer = Me.m_cIZBaseApp.Frame.HWND
        Dim win As New Win32HWNDWrapper(CType(hWin, IntPtr))

        Dim dlgRailAss As New dlgRailingAss
        dlgRailAss.IPRORailings = Me
        Me.m_cGridParam = dlgRailAss.GridParams

        dlgRailAss.OnEdit = True
        dlgRailAss.Show(win)

    End Sub

    ''' <summary>
    ''' Drop entry point for a catalog railing shape. It checks the license, finds the container and
    ''' its preview, aligns the preview with the face or edge that was hit, selects the preview and
    ''' opens the dialog that matches the shape type.
    ''' </summary>
    Public Sub DropHook(ByVal objShape As Object, ByVal pDragDropHook As Object)
        'drop event

        Dim cLic As New IPROMain.IPROLic
        Dim lServerlicense As Long
        Dim lLocallicense As Long
        Dim bLicenseOk As Boolean

        lServerlicense = 0
        lLocallicense = 0
        bLicenseOk = False

        'get IronCAD application object
        Dim objApp = pDragDropHook.application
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

        ' If any add-on dialog is already open the drop is ignored before the license is checked,
        ' and the dropped shape stays as it is.
        Dim cDialogMgr As New IPRODialogMgr.IPRODialogMgr
        If (Not (cDialogMgr.AreAllDialogsClosed(Me.m_cIZBaseApp))) Then
            Exit Sub
        End If

        If cLic.IsIronCADAddinVersion Then
            cLic.SilentMode = False
            Select Case cLic.VerifyIronCADAddInLicense(m_cIZBaseApp)
                Case IPROMain.IPROLic.LicenseAddinType.LICENSETYPE_NOTISSUED
                Case IPROMain.IPROLic.LicenseAddinType.LICENSETYPE_TEMPORARY
                    bLicenseOk = True
                Case IPROMain.IPROLic.LicenseAddinType.LICENSETYPE_PERMANENT
                    bLicenseOk = True
                Case Else
            End Select
        Else
            cLic.SilentMode = False
            lServerlicense = cLic.verifyLicense(Utils.GetAppFolder() & "\IronPROXT.lic", "", lLocallicense)
            If Not ((lServerlicense - lLocallicense) = 15061985) Then
                bLicenseOk = False
            Else
                bLicenseOk = True
            End If
        End If
        ' The page is set before the license result is used, because the delete path below needs
        ' it for the update call.
        m_objPage = pDragDropHook.page        'set the page

        ' The dropped shape's scene element is the container for everything placed later.
        m_cIZAssRailings = Utils.XformShapeToIZElement(objShape)    'get railing parts

        Try
            Dim objChildren As Object = m_cIZAssRailings.GetChildren
            If Not (objChildren Is Nothing) Then
                For iIndex As Integer = 0 To objChildren.length - 1
                    Dim cIZPart As ICApiIronCAD.IZElement = objChildren(iIndex)
                    ' The preview is found by the name "RailingsPreview"; only the first child
                    ' with that name is used.
                    If cIZPart.Name = "RailingsPreview" Then
                        m_cIZPartPreview = objChildren(iIndex)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        'if no license, if we don't have railing assembly or railing part, just delete the shape (not supported)
        If Not (bLicenseOk) Or m_cIZAssRailings Is Nothing Or m_cIZPartPreview Is Nothing Then
            ' All three conditions are evaluated because VB's Or does not short-circuit. The shape
            ' is deleted when any one of them holds.
            Dim sm As New ICAOCommon.SceneUtils
            sm.DeleteShape(objShape)
            sm = Nothing
            m_objPage.update
            Exit Sub
        End If

        m_objShapeAssembly = objShape                           'set the railings part
        m_cIZSceneDoc = m_cIZBaseApp.ActiveDoc                  'set the scene document

        ' The railing is positioned only when the drop landed on another element; otherwise the
        ' preview stays where the shape fell.
        If Not (pDragDropHook.HitElement Is Nothing) Then

            Debug.Print(pDragDropHook.HitElement.persid)
            'creates IPROUnits Class instance
            Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
            'position point on railings part
            Dim cHitPnt As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
            ' Hit coordinates come in page units and are converted to system units to match the
            ' geometry returned by the ICApi calls.
            cHitPnt.x = cIPROUnits.ConvertUnits(Nothing, pDragDropHook.HitElement.Pointx, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            cHitPnt.y = cIPROUnits.ConvertUnits(Nothing, pDragDropHook.HitElement.Pointy, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            cHitPnt.z = cIPROUnits.ConvertUnits(Nothing, pDragDropHook.HitElement.Pointz, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            'railings element
            Dim cIZElement As ICApiIronCAD.IZElement = Utils.XFormTShapeToIZElement(Me.m_cIZSceneDoc, pDragDropHook.HitElement.Part(True))
            Dim iFaceIdx As Integer = 0
            ' A face hit gives the face id directly and an edge hit is resolved to its upward
            ' face. Any other hit type leaves 0, so no placement happens.
            If pDragDropHook.HitElementType = IronCADCOMInterop.EyeHitElementTypes.triElementHitTypeFace Then
                'get rail face
                iFaceIdx = pDragDropHook.HitElement.PersID
            ElseIf pDragDropHook.HitElementType = IronCADCOMInterop.EyeHitElementTypes.triElementHitTypeEdge Then
                'GET TOP FACE BASED ON EDGEID
                iFaceIdx = GetTopFace(cIZElement, cHitPnt, pDragDropHook.HitElement.PersID)
            End If
            ' Excludes both -1 (no suitable face) and 0 (GetTopFace failed) from GetTopFace.
            If iFaceIdx > 0 Then
                'place railings
                PlaceAssemblyRailing(iFaceIdx, cIZElement)
            End If
        End If

        'select preview item
        With m_cIZSceneDoc.SelectionMgr
            ' The preview is selected so it is the active element while the dialog is open.
            .AddElementToSelection(m_cIZPartPreview, True)
        End With

        'show railings form
        Dim hWin As Integer = pDragDropHook.application.hwnd
        Dim win As New Win32HWNDWrapper(CType(hWin, IntPtr))


        ' Assembly catalog shapes carry a variable component whose name is "IPROAssRailings" and
        ' get the assembly dialog; all other shapes get the post-based dialog.
        If IsPlacementOfAssRailing(objShape) = True Then
            Dim dlgRailAss As New dlgRailingAss
            'the dialog has the reference to this railings object
            dlgRailAss.IPRORailings = Me
            Me.m_cGridParam = dlgRailAss.GridParams
            dlgRailAss.Show(win)
        Else
            Dim dlgR As New dlgRailings
            'the dialog has the reference to this railings object
            dlgR.IPRORailings = Me
            dlgR.Show(win)
        End If


    End Sub

    ''' <summary>
    ''' Returns True only when the shape's first variable component is named "IPROAssRailings". A
    ''' missing component or a failing late-bound call returns False.
    ''' </summary>
    Private Function IsPlacementOfAssRailing(ByVal objShape As Object) As Boolean
        Try
            If objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).count > 0 Then
                Dim varParts As Object = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)
                Dim sClassName As String = varParts.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 0).Value
                If sClassName = "IPROAssRailings" Then
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Picks the face to build on from an edge hit. Among the plane faces adjacent to the edge, it
    ''' keeps the last one whose normal is within fMaxAngle of global +Z. It returns -1 when none
    ''' qualifies and 0 when an API call throws. For example, an edge shared by a top face with
    ''' normal (0,0,1) and a side face with normal (1,0,0) returns the top face.
    ''' </summary>
    Private Function GetTopFace(ByVal cIZElement As ICApiIronCAD.IZElement, ByVal cHitPnt As ICApiIronCAD.IZMathPoint, ByVal iEdgeID As Integer) As Integer
        Try
            Dim cIZPart As ICApiIronCAD.IZPart = cIZElement
            Dim cIZBody As ICApiIronCAD.IZBody = cIZPart.GetBody(True)
            Dim cIZBodyFace As ICApiIronCAD.IZBodyFace = cIZBody
            Dim cIZBodyEdge As ICApiIronCAD.IZBodyEdge = cIZBody
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = cIZElement
            Dim cIZMtrx As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetTransformToGlobal
            cHitPnt.TransformBy(cIZMtrx)
            Dim fMaxAngle As Double = 80
            'border faces
            Dim objFaceIds = cIZBody.GetFaceIds
            Dim iRet As Integer = -1
            'first get the edge faces
            cIZBodyEdge.GetEdgeFaceIds(iEdgeID, objFaceIds)
            For iIdx As Integer = 0 To objFaceIds.length - 1
                'get only plane surfaces
                If cIZBodyFace.Surface(objFaceIds(iIdx)) = ICApiIronCAD.eZSurfaceType.Z_SURFACE_PLANE Then
                    Dim pnt As ICApiIronCAD.ZMathPoint = Nothing
                    Dim faceMidVect As ICApiIronCAD.ZMathVector = Nothing
                    cIZBodyFace.GetFaceMidInfo(objFaceIds(iIdx), pnt, faceMidVect)
                    faceMidVect.TransformBy(cIZMtrx)
                    pnt.TransformBy(cIZMtrx)
                    'calculate face area
                    Dim cIZFace As ICApiIronCAD.IZFace = cIZBodyFace.GetFace(objFaceIds(iIdx))
                    Dim dOneFaceArea As Double = 0
                    Dim dFaceArea As Double
                    ' The area and the distance to the hit point are computed but do not affect
                    ' which face is chosen.
                    cIZFace.GetArea(0.001, dFaceArea, dOneFaceArea)
                    'calculate point distance to bounding box face
                    Dim dDist As Double = Utils.CalcPointDistance(pnt.x, pnt.y, pnt.z, cHitPnt.x, cHitPnt.y, cHitPnt.z)
                    'get other data
                    Dim vect0 As New ICAOCommon.ICVector4d
                    Dim vect1 As New ICAOCommon.ICVector4d
                    vect0.SetPosition(0, 0, 1)
                    vect1.SetPosition(faceMidVect.x, faceMidVect.y, faceMidVect.z)
                    Dim fAngle As Double = vect1.AngleBetween(vect0)
                    ' iRet is overwritten on every match, so with several qualifying faces the
                    ' last one in id order is returned.
                    If fAngle <= fMaxAngle Then
                        iRet = objFaceIds(iIdx)
                    End If
                End If
            Next
            Return iRet
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Lays the preview along the longest outer edge of the chosen face. The container is
    ''' translated to one end of that edge, the preview's Z is turned to the face normal and its X
    ''' to the edge, and its length is set to the edge length. The face slope is recorded in
    ''' m_dblAngZ and the drop thickness is read. Every failure is swallowed, which leaves the
    ''' preview where it was.
    ''' </summary>
    Private Sub PlaceAssemblyRailing(ByVal iFaceIdx As Integer, ByVal cIZElement As ICApiIronCAD.IZElement)
        Try
            Dim cIZPart As ICApiIronCAD.IZPart = cIZElement
            Dim cIZBody As ICApiIronCAD.IZBody = cIZPart.GetBody(True)
            Dim cIZBodyFace As ICApiIronCAD.IZBodyFace = cIZBody
            Dim cIZBodyEdge As ICApiIronCAD.IZBodyEdge = cIZBody
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = cIZElement
            Dim cIZMtrx As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetTransformToGlobal
            'get longest edge id
            Dim dEdgeMaxLength As Double = 0
            Dim iMaxEdgeID As Integer = -1
            ' Despite its name, objFaceIds holds the face's outer edge ids here.
            Dim objFaceIds = cIZBodyFace.GetOuterEdgeIds(iFaceIdx)
            For iIdx As Integer = 0 To objFaceIds.length - 1
                Dim pnt0 As ICApiIronCAD.ZMathPoint = Nothing
                Dim pnt1 As ICApiIronCAD.ZMathPoint = Nothing
                Dim vect0 As ICApiIronCAD.ZMathVector = Nothing
                Dim vect1 As ICApiIronCAD.ZMathVector = Nothing
                cIZBodyEdge.GetEdgeStartInfo(objFaceIds(iIdx), pnt0, vect0)
                cIZBodyEdge.GetEdgeEndInfo(objFaceIds(iIdx), pnt1, vect1)
                ' Edge length is the straight distance between the end points in the body's own
                ' coordinates, so a curved edge counts as its chord.
                Dim dEdgeLength As Double = Utils.CalcPointDistance(pnt0.x, pnt0.y, pnt0.z, pnt1.x, pnt1.y, pnt1.z)
                If dEdgeLength > dEdgeMaxLength Then
                    dEdgeMaxLength = dEdgeLength
                    iMaxEdgeID = objFaceIds(iIdx)
                End If
            Next
            ' Stays -1 when the face has no outer edges or all its edges have zero length, and
            ' then nothing is moved.
            If iMaxEdgeID >= 0 Then
                'get the longest edge info
                Dim cIZEdgeStartPnt0 As ICApiIronCAD.ZMathPoint = Nothing
                Dim cIZEdgeEndPnt0 As ICApiIronCAD.ZMathPoint = Nothing
                Dim cIZVectorEdge0 As ICApiIronCAD.ZMathVector = Nothing
                cIZBodyEdge.GetEdgeStartInfo(iMaxEdgeID, cIZEdgeStartPnt0, cIZVectorEdge0)
                cIZBodyEdge.GetEdgeEndInfo(iMaxEdgeID, cIZEdgeEndPnt0, cIZVectorEdge0)
                Dim cIZEdgeStartPnt As ICApiIronCAD.IZMathPoint = cIZEdgeStartPnt0.Copy
                Dim cIZEdgeEndPnt As ICApiIronCAD.IZMathPoint = cIZEdgeEndPnt0.Copy
                cIZEdgeStartPnt.TransformBy(cIZMtrx)
                cIZEdgeEndPnt.TransformBy(cIZMtrx)
                'if longest edge is at bottom of the face we invert its edge points
                If cIZEdgeEndPnt.z > cIZEdgeStartPnt.z Then
                    Dim cIZMathPnt As ICApiIronCAD.IZMathPoint = cIZEdgeEndPnt0.Copy
                    cIZEdgeEndPnt0 = cIZEdgeStartPnt0.Copy
                    cIZEdgeStartPnt0 = cIZMathPnt.Copy()
                End If

                'EDGE VECTOR
                Dim cVectorEdge As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                'GET NORMALIZED VECTOR OF PLANE
                Dim cVectorCalc As New ICAOCommon.ICVector4d
                ' The edge direction is built from the possibly swapped local end points and
                ' normalized. It is taken to global space later, just before the angle comparison.
                cVectorCalc.SetPositionFromPoints(cIZEdgeEndPnt0.x, cIZEdgeStartPnt0.x, cIZEdgeEndPnt0.y, cIZEdgeStartPnt0.y, cIZEdgeEndPnt0.z, cIZEdgeStartPnt0.z)
                'CALC NORMALIZED VECTOR
                cVectorCalc.Normalize()
                cVectorEdge.X = cVectorCalc.X
                cVectorEdge.Y = cVectorCalc.Y
                cVectorEdge.Z = cVectorCalc.Z

                'place part on the edge end point
                cIZEdgeEndPnt0.TransformBy(cIZMtrx)
                ' The container is attached to the scene document before its position is set.
                m_cIZSceneDoc.AddChild(m_cIZAssRailings)
                Dim cIZMtrxP As New ICApiIronCAD.ZMathMatrix
                cIZMtrxP.SetTranslation(cIZEdgeEndPnt0.x, cIZEdgeEndPnt0.y, cIZEdgeEndPnt0.z)
                Dim cIZSceneElementRailAss As ICApiIronCAD.IZSceneElement = m_cIZAssRailings
                cIZSceneElementRailAss.SetPositionTransform(cIZMtrxP)
                'FACE MID POINT AND NORMAL
                Dim pntFaceMid As ICApiIronCAD.ZMathPoint = Nothing
                Dim vectFaceMid As ICApiIronCAD.ZMathVector = Nothing
                cIZBodyFace.GetFaceMidInfo(iFaceIdx, pntFaceMid, vectFaceMid)
                'TRANSFORM VECTOR
                vectFaceMid.TransformBy(cIZMtrx)

                'rotate part according to the face vectors
                Dim cIZMathUtility0 As ICApiIronCAD.IZMathUtility = m_cIZBaseApp

                Dim cIZMathPoint As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
                Dim cIZMathVector As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                cIZMathVector.Z = 1
                ' Builds the transform that maps the origin and +Z onto the anchor point and the
                ' global face normal, so the preview's Z axis follows the face normal.
                Dim cFromTransformMtrx As ICApiIronCAD.IZMathMatrix = cIZMathUtility0.CreateMathMatrixTransformPointVectorTo(cIZMathPoint, cIZMathVector, cIZEdgeEndPnt0, vectFaceMid)

                ' The preview is a child of the container, so the global transform is multiplied
                ' by the inverse of the container's parent transform to express it in the
                ' container's space.
                Dim cInvMtrx As ICApiIronCAD.IZMathMatrix = cIZSceneElementRailAss.GetTransformToParent
                cInvMtrx.Invert()
                cFromTransformMtrx.MultiplyBy(cInvMtrx)


                Dim cIZSceneElement1 As ICApiIronCAD.IZSceneElement = Me.m_cIZPartPreview
                cIZSceneElement1.SetTransformToParent(cFromTransformMtrx)

                Dim cIZMtrxPr As ICApiIronCAD.IZMathMatrix = cIZSceneElement1.GetTransformToGlobal

                'Rotate part X axis along the edge
                Dim cIZMathVectorY As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                cIZMathVectorY.x = 1
                cIZMathVectorY.y = 0
                cIZMathVectorY.z = 0
                cIZMathVectorY.TransformBy(cIZMtrxPr)
                cVectorEdge.TransformBy(cIZMtrx)

                ' AngleBetween returns an unsigned angle from 0 to 180, so the first rotation
                ' about the face normal may turn the wrong way.
                Dim dAngDeg As Double = AngleBetween(cIZMathVectorY, cVectorEdge)
                Dim cIZMathMtrx1 As ICApiIronCAD.IZMathMatrix = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(dAngDeg * Math.PI / 180, cIZMathPoint, vectFaceMid)
                cIZSceneElement1.ApplyTransform(cIZMathMtrx1)

                cIZMtrxPr = cIZSceneElement1.GetTransformToGlobal

                'get first rotation data
                cIZMathVectorY.x = 1
                cIZMathVectorY.y = 0
                cIZMathVectorY.z = 0
                cIZMathVectorY.TransformBy(cIZMtrxPr)
                'if the second rotation is not applied we must rotate by 2x angle
                Dim cVectorCalc0 As New ICAOCommon.ICVector4d
                Dim cVectorCalc1 As New ICAOCommon.ICVector4d
                cVectorCalc1.SetPosition(cVectorEdge.x, cVectorEdge.y, cVectorEdge.z)
                cVectorCalc0.SetPosition(cIZMathVectorY.x, cIZMathVectorY.y, cIZMathVectorY.z)
                ' When the preview's X does not point along the edge after the first turn, a turn
                ' of -2θ gives a net -θ. For example, +40° followed by -80° leaves -40°.
                If Not (cVectorCalc0.GetColinearStatus(cVectorCalc1) = ICAOCommon.ICVector4d.ICColinearStatus.COLINEAR_SAME) Then
                    'rotate back by 2x angle
                    cIZMathMtrx1 = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(-dAngDeg * 2 * Math.PI / 180, cIZMathPoint, vectFaceMid)
                    cIZSceneElement1.ApplyTransform(cIZMathMtrx1)
                End If

                'set part length
                Dim cSizeBox As ICApiIronCAD.IZSizeBox = Me.m_cIZPartPreview
                ' The preview length becomes the chord length of the longest edge.
                cSizeBox.Length = dEdgeMaxLength

                Dim cIZPartPreview As ICApiIronCAD.IZPart = Me.m_cIZPartPreview

                'calculate the angle on Z
                Dim cZVector As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                cZVector.X = 0
                cZVector.Y = 0
                cZVector.Z = 1
                ' For a face normal of (0, 0.5, 0.866) the dot product with +Z is 0.866, giving
                ' 30°. A level face gives exactly 0 because AngleBetween rounds the dot product to
                ' 5 decimals.
                m_dblAngZ = AngleBetween(cZVector, vectFaceMid)

                ' Only exact 0° or 180° count as level. Because the flag is only ever set here, a
                ' later drop on a level face keeps any earlier True.
                If (Not m_dblAngZ = 0 And Not m_dblAngZ = 180) Then
                    m_bPlacementOnOblique = True
                End If


                ' The thickness is read now so PlaceRailing can write it into each post's
                ' ScrewOffset parameter.
                GetThicknessOfElementOnDrop(cIZElement)

                cIZPartPreview.Update()
                m_cIZSceneDoc.Update()
                m_cIZSceneDoc.Redraw()

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Variant of the edge alignment that works straight from a drag-drop hook. It moves the
    ''' preview to the end of the hit face's longest edge, rotates it about global Z by the unsigned
    ''' angle between +X and the edge, and sets its length to the edge chord. The endpoints are not
    ''' swapped and the rotation sign is not checked.
    ''' </summary>
    Private Sub AlignPreviewToLongestEdge(ByVal pDragDropHook As Object)
        Try
            Dim iFaceIdx As Long = pDragDropHook.HitElement.PersID
            Dim objElement = pDragDropHook.HitElement.Part(True)
            Dim cIZElement As ICApiIronCAD.IZElement = Utils.XFormTShapeToIZElement(Me.m_cIZSceneDoc, objElement)
            Dim cIZPart As ICApiIronCAD.IZPart = cIZElement
            Dim cIZBody As ICApiIronCAD.IZBody = cIZPart.GetBody(True)
            Dim cIZBodyFace As ICApiIronCAD.IZBodyFace = cIZBody
            Dim cIZBodyEdge As ICApiIronCAD.IZBodyEdge = cIZBody
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = cIZElement
            Dim cIZMtrx As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetTransformToGlobal

            'get longest edge id
            Dim dEdgeMaxLength As Double = 0
            Dim iMaxEdgeID As Integer = -1
            Dim objFaceIds = cIZBodyFace.GetOuterEdgeIds(iFaceIdx)
            For iIdx As Integer = 0 To objFaceIds.length - 1
                Dim pnt0 As ICApiIronCAD.ZMathPoint = Nothing
                Dim pnt1 As ICApiIronCAD.ZMathPoint = Nothing
                Dim vect0 As ICApiIronCAD.ZMathVector = Nothing
                Dim vect1 As ICApiIronCAD.ZMathVector = Nothing
                cIZBodyEdge.GetEdgeStartInfo(objFaceIds(iIdx), pnt0, vect0)
                cIZBodyEdge.GetEdgeEndInfo(objFaceIds(iIdx), pnt1, vect1)
                Dim dEdgeLength As Double = Utils.CalcPointDistance(pnt0.x, pnt0.y, pnt0.z, pnt1.x, pnt1.y, pnt1.z)
                If dEdgeLength > dEdgeMaxLength Then
                    dEdgeMaxLength = dEdgeLength
                    iMaxEdgeID = objFaceIds(iIdx)
                End If
            Next
            If iMaxEdgeID >= 0 Then
                'get the longest edge info
                Dim cIZEdgeStartPnt As ICApiIronCAD.ZMathPoint = Nothing
                Dim cIZEdgeEndPnt As ICApiIronCAD.ZMathPoint = Nothing
                Dim cIZVectorEdgeStart As ICApiIronCAD.ZMathVector = Nothing
                Dim cIZVectorEdgeEnd As ICApiIronCAD.ZMathVector = Nothing
                cIZBodyEdge.GetEdgeStartInfo(iMaxEdgeID, cIZEdgeStartPnt, cIZVectorEdgeStart)
                cIZBodyEdge.GetEdgeEndInfo(iMaxEdgeID, cIZEdgeEndPnt, cIZVectorEdgeEnd)
                'EDGE VECTOR
                Dim cVectorEdge As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                'GET NORMALIZED VECTOR OF PLANE
                Dim cVectorCalc As New ICAOCommon.ICVector4d
                cVectorCalc.SetPositionFromPoints(cIZEdgeEndPnt.x, cIZEdgeStartPnt.x, cIZEdgeEndPnt.y, cIZEdgeStartPnt.y, cIZEdgeEndPnt.z, cIZEdgeStartPnt.z)
                'CALC NORMALIZED VECTOR
                cVectorCalc.Normalize()
                cVectorEdge.X = cVectorCalc.X
                cVectorEdge.Y = cVectorCalc.Y
                cVectorEdge.Z = cVectorCalc.Z
                'RECALC TRANSFORMATION MATRIX
                '   AssRail preview MATRIX
                Dim sceRails As ICApiIronCAD.IZSceneElement = Me.m_cIZAssRailings
                Dim zsePartInvert As ICApiIronCAD.IZMathMatrix = sceRails.GetTransformToParent
                zsePartInvert.Invert()
                '   RAILINGS PART MATRIX
                Dim scePart As ICApiIronCAD.IZSceneElement = Me.m_cIZPartPreview
                Dim zsePartContainerInvert As ICApiIronCAD.IZMathMatrix = scePart.GetTransformToParent
                zsePartContainerInvert.Invert()
                'now we can multiply
                cIZMtrx.MultiplyBy(zsePartInvert)
                cIZMtrx.MultiplyBy(zsePartContainerInvert)

                cIZEdgeEndPnt.TransformBy(cIZMtrx)
                cVectorEdge.TransformBy(cIZMtrx)
                'MOVE PART TO NEW POSITION
                Dim cIZMathMtrx00 As ICApiIronCAD.IZMathMatrix = scePart.GetPositionTransform
                ' Only the translation of the preview's current position transform is replaced, so
                ' its existing rotation is kept.
                cIZMathMtrx00.SetTranslation(cIZEdgeEndPnt.x, cIZEdgeEndPnt.y, cIZEdgeEndPnt.z)
                scePart.SetPositionTransform(cIZMathMtrx00)
                'GET ROTATION ANGLE
                Dim cIZVectorX As New ICApiIronCAD.ZMathVector
                cIZVectorX.X = 1
                cIZVectorX.Y = 0
                cIZVectorX.Z = 0
                Dim dAngle As Double = AngleBetween(cIZVectorX, cVectorEdge)
                Dim cIZMathUtility0 As ICApiIronCAD.IZMathUtility = m_cIZBaseApp
                Dim cIZVectorZ As New ICApiIronCAD.ZMathVector
                cIZVectorZ.X = 0
                cIZVectorZ.Y = 0
                cIZVectorZ.Z = 1
                Dim cIZMathMtrx As ICApiIronCAD.IZMathMatrix = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(dAngle * Math.PI / 180, cIZEdgeEndPnt, cIZVectorZ)
                scePart.ApplyTransform(cIZMathMtrx)

                'set part length
                Dim cSizeBox As ICApiIronCAD.IZSizeBox = Me.m_cIZPartPreview
                cSizeBox.Length = dEdgeMaxLength
                Dim cIZPartPreview As ICApiIronCAD.IZPart = Me.m_cIZPartPreview
                cIZPartPreview.Update()
                m_cIZSceneDoc.Update()
                m_cIZSceneDoc.Redraw()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets m_dblElmDropThickness, in page units, from the first source that answers: a "Thickness"
    ''' parameter on the element, the thickness of a sheet-metal part, or the face thickness of a
    ''' steel profile recognised by Utils.isIPROSteel. When none applies the value stays 0.
    ''' </summary>
    Private Sub GetThicknessOfElementOnDrop(ByVal cIZElement As ICApiIronCAD.IZElement)
        m_dblElmDropThickness = 0
        Dim cIPROUnits As New IPROUnits(cIZElement)
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = cIZElement
        'get from IPROSteels panels
        Try
            Dim cIZParameterMgr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameter As ICApiIronCAD.IZParameter = cIZParameterMgr.GetParameterByName("Thickness")

            If Not (cIZParameter Is Nothing) Then
                ' Parameter values are in system units and are converted to page units, the unit
                ' used by all dimensions this class stores.
                m_dblElmDropThickness = cIPROUnits.ConvertUnits(Nothing, cIZParameter.Value, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        'get from profiles plates
        Try
            If cIZElement.Type = ICApiIronCAD.eZElementType.Z_ELEMENT_SHEETMETAL_PART Then
                Dim cIZSheetMPart As ICApiIronCAD.IZSheetMetalPart = cIZElement
                Dim dblPlThk As Double = cIPROUnits.ConvertUnits(Nothing, cIZSheetMPart.Thickness, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                m_dblElmDropThickness = dblPlThk
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        'get thickness from profile
        Try
            Dim tShape = Utils.XformIZElementToTShape(m_objPage, cIZElement)
            ' The profile check needs the tree shape, so the element is converted through the
            ' current page, which must already be set.
            If Utils.isIPROSteel(tShape.instanceshape) Then
                Dim cIPROProfile As New IPROSteels(cIZElement, tShape.instanceshape)
                'the thickness of the profile face is used for the railings
                m_dblElmDropThickness = cIPROProfile.ThicknessForStairs
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns the cached height without reading the scene, so it reflects the last SetHeight or
    ''' the loaded attributes.
    ''' </summary>
    Public Function GetHeight() As Double
        'return the actual height of part
        Try
            GetHeight = m_dblHeight
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets the railing height in page units on the preview and, if present, on the assembly
    ''' railing. It returns True unless an exception occurs.
    ''' </summary>
    Public Function SetHeight(ByVal dH As Double) As Boolean
        Try
            If Not (m_cIZPartPreview Is Nothing) Then

                Dim csSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview
                Dim dblHVal As Double = dH
                ' On an oblique face with vertical placement, the preview's height axis follows
                ' the face normal, which is tilted by m_dblAngZ from vertical. A vertical height h
                ' therefore spans h·cos(angle) along it; for example 1000 at 30° becomes 866.03.
                If m_bPlacementOnOblique Then
                    If m_bVerticalPlacement Then
                        dH = dH * Math.Cos(m_dblAngZ * Math.PI / 180)
                    End If
                End If

                Dim cIPROUnits As New IPROUnits(m_cIZPartPreview)
                Dim dblValToSet As Double = cIPROUnits.ConvertUnits(Nothing, dH, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                csSizeBox.Height = dblValToSet
                ' On the preview path m_dblHeight keeps the requested height, not the scaled value
                ' written to the size box.
                m_dblHeight = dblHVal
                Dim cIZPart As ICApiIronCAD.IZPart = m_cIZPartPreview
                cIZPart.Update()
                Dim cIZSceneDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc              'set the scene document
                cIZSceneDoc.Update()
                cIZSceneDoc.Redraw()
            End If

            ' On the assembly path dH may already be scaled by the cosine above. That scaled value
            ' is both written to the Height parameter and stored in m_dblHeight.
            If Not (Me.m_cIZRailingAssElement Is Nothing) Then
                SetRailingAssemblyParameter("Height", dH)
                m_dblHeight = dH
            End If
            SetHeight = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns the railing length in page units. As a side effect it copies the preview's position
    ''' transform into m_cIZMtrxPart, so calling it refreshes the frame that every placement uses.
    ''' Without a preview it returns the cached length.
    ''' </summary>
    Public Function GetLength() As Double
        'return the actual Length of part
        Try
            If Not (m_cIZPartPreview Is Nothing) Then

                Dim cScene As ICApiIronCAD.IZSceneElement = m_cIZPartPreview
                Dim cTmpMtrx As ICApiIronCAD.IZMathMatrix = cScene.GetPositionTransform
                m_cIZMtrxPart = cTmpMtrx.Copy
                Dim csSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview
                Dim cIPROUnits As New IPROUnits(m_cIZPartPreview)
                m_dblLength = cIPROUnits.ConvertUnits(Nothing, csSizeBox.Length, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
            End If
            GetLength = m_dblLength
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets the length in page units on the preview's size box and, when it exists, on the
    ''' assembly's Length parameter. The cached length is updated even when neither exists.
    ''' </summary>
    Public Function SetLength(ByVal dL As Double) As Boolean
        Try
            If Not (m_cIZPartPreview Is Nothing) Then
                Dim csSizeBox As ICApiIronCAD.IZSizeBox = m_cIZPartPreview
                Dim cIPROUnits As New IPROUnits(m_cIZPartPreview)
                Dim dblValToSet As Double = cIPROUnits.ConvertUnits(Nothing, dL, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                csSizeBox.Length = dblValToSet
                Dim cIZPart As ICApiIronCAD.IZPart = m_cIZPartPreview
                cIZPart.Update()
                Dim cIZSceneDoc As ICApiIronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc              'set the scene document
                cIZSceneDoc.Update()
                cIZSceneDoc.Redraw()
            End If

            If Not (Me.m_cIZRailingAssElement Is Nothing) Then
                SetRailingAssemblyParameter("Length", dL)
            End If
            m_dblLength = dL
            SetLength = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reloads the frame from the assembly railing's current position, for example after the user
    ''' moved it.
    ''' </summary>
    Public Sub UpdateMatrix()
        'get actual SceneElement
        Try
            If Not (Me.m_cIZRailingAssElement Is Nothing) Then
                Dim cScene As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingAssElement
                Dim cTmpMtrx As ICApiIronCAD.IZMathMatrix = cScene.GetPositionTransform
                'get actual Matrix
                m_cIZMtrxPart = cTmpMtrx.Copy
                ' The frame is kept unmirrored; the assembly's position carries the mirror.
                If m_bMirrored Then m_cIZMtrxPart.MirrorAboutZXPlane()
            End If
        Catch ex As Exception
            ' Unlike most methods here, this one reports its failure in a message box instead of
            ' swallowing it.
            MessageBox.Show("UpdateMatrix  " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the prebuilt assembly railing from the scene and clears the reference; a missing
    ''' element is ignored.
    ''' </summary>
    Public Sub DeleteRailingsAssElement()
        Try
            Try
                Dim cIZElement As ICApiIronCAD.IZElement = m_cIZRailingAssElement
                cIZElement.RemoveEx(False)
            Catch ex As Exception
            End Try
            m_cIZRailingAssElement = Nothing
        Catch ex As Exception
        End Try
        m_objPage.update
    End Sub

    ''' <summary>
    ''' Removes the container, and with it every child placed under it, then clears the reference.
    ''' </summary>
    Public Sub DeleteRailingsAssembly()
        Try
            Try
                Dim cIZElement As ICApiIronCAD.IZElement = m_cIZAssRailings
                cIZElement.RemoveEx(False)
            Catch ex As Exception
            End Try
            m_cIZAssRailings = Nothing
        Catch ex As Exception
        End Try
        m_objPage.update
    End Sub

    ''' <summary>
    ''' Removes the preview. When an assembly railing exists it also removes the container, since
    ''' the assembly lives at the top level and the dropped container is then no longer needed. Does
    ''' nothing when there is no preview.
    ''' </summary>
    Public Sub DeletePreviewElement()
        If Not (m_cIZPartPreview Is Nothing) Then
            Try
                Try
                    m_cIZPartPreview.RemoveEx(False)
                Catch ex As Exception
                End Try
                m_cIZPartPreview = Nothing
            Catch ex As Exception
            End Try
            Try
                If Not (m_cIZRailingAssElement Is Nothing) Then
                    DeleteRailingsAssembly()
                End If
            Catch ex As Exception
            End Try
        End If
        m_objPage.update
    End Sub

#Region "Railings"

    ''' <summary>
    ''' Places or updates all posts and then the optional pieces. It replaces posts whose model
    ''' changed, loads the first post if needed, spaces m_iRailingsNumber posts evenly between the
    ''' offsets, grows or trims the post list, places intermediate rails, handrail and kick strip by
    ''' their flags, saves the settings and creates fastener holes. It relies on m_cIZMtrxPart and
    ''' m_dblLength being current, which GetLength provides.
    ''' </summary>
    Public Sub PlaceRailings()
        ' An empty previous name means nothing has been placed yet in this session, so there is
        ' nothing to replace.
        If m_strPreviousRailing <> "" Then
            If m_strPreviousRailing <> m_strModelRailingName Then
                'remove previous railing(s)
                If Not (Me.m_cIZRailings Is Nothing) Then
                    ' Posts are removed from the end backwards and each slot is set to Nothing, so
                    ' slot 0 is refilled when the new model loads.
                    For iIdx As Integer = Me.m_cIZRailings.Length - 1 To 0 Step -1
                        Dim cIZElement As ICApiIronCAD.IZElement = Me.m_cIZRailings(iIdx)
                        Try
                            cIZElement.RemoveEx(False)
                        Catch ex As Exception
                        End Try
                        Me.m_cIZRailings(iIdx) = Nothing
                    Next
                Else
                    Try
                        m_cIZRailingElement.RemoveEx(False)
                    Catch ex As Exception
                    End Try
                End If
                ' Clearing the template makes the next step load the newly chosen model.
                m_cIZRailingElement = Nothing
            End If
        End If
        m_strPreviousRailing = m_strModelRailingName
        'place first railing
        If m_cIZRailingElement Is Nothing Then
            ' The newly loaded post replaces slot 0 so it becomes the source for the copies below.
            Me.CreateRailing()
            If Not (Me.m_cIZRailings Is Nothing) Then
                Me.m_cIZRailings(0) = Me.m_cIZRailingElement
            End If
        End If
        ' Stops when the model file is missing or fails to load, leaving no posts.
        If m_cIZRailingElement Is Nothing Then Exit Sub
        Me.GetRailingParameters()
        'get railings length
        Dim dblRailingLenght As Double = Me.m_dblRailingWidth
        If m_bPlacementOnOblique Then
            If m_bVerticalPlacement Then
                dblRailingLenght = m_dblRailingWidth / Math.Cos(m_dblAngZ * Math.PI / 180)
            End If
        End If
        'get space lenght
        Dim dblLb As Double = m_dblLength - m_dblStartOffset - m_dblEndOffset - dblRailingLenght
        'get each space length
        Dim dblSpaceLen As Double = 0
        ' The free length is shared by n-1 gaps; a single post gets spacing 0 and sits at the
        ' start. Example: L 3000, offsets 100 and 100, W 50, 4 posts give free length 2750 and
        ' spacing 916.67.
        If m_iRailingsNumber > 1 Then
            dblSpaceLen = dblLb / (m_iRailingsNumber - 1)
        End If


        ' On the first placement the array is created with room for every post and slot 0 holds
        ' the template.
        If (m_cIZRailings Is Nothing) Then
            Array.Resize(m_cIZRailings, m_iRailingsNumber)
            m_cIZRailings(0) = m_cIZRailingElement
        Else
            If m_iRailingsNumber > m_cIZRailings.Length Then
                Array.Resize(m_cIZRailings, m_iRailingsNumber)
            End If
            ' Surplus posts are removed from the scene and their slots set to Nothing, but the
            ' array keeps its length; only the first m_iRailingsNumber slots are used.
            If m_iRailingsNumber < m_cIZRailings.Length Then
                For iIdx As Integer = Me.m_cIZRailings.Length - 1 To m_iRailingsNumber Step -1
                    Dim cIZElement As ICApiIronCAD.IZElement = Me.m_cIZRailings(iIdx)
                    Try
                        cIZElement.RemoveEx(False)
                    Catch ex As Exception
                    End Try
                    Me.m_cIZRailings(iIdx) = Nothing
                Next
            End If
        End If
        ' Empty slots are filled with links to the first post, so all posts share its model.
        For iIdx As Integer = 0 To m_iRailingsNumber - 1
            If m_cIZRailings(iIdx) Is Nothing Then
                m_cIZRailings(iIdx) = Me.CopyRailingElement()
            End If
            Dim cIZElement As ICApiIronCAD.IZElement = m_cIZRailings(iIdx)
            If Not (cIZElement Is Nothing) Then
                ' Post centres are at start offset + W/2 + spacing·i. With the example above they
                ' fall at 125, 1041.67, 1958.33 and 2875, and the last post's outer face at 2900
                ' equals L minus the end offset.
                Me.PlaceRailing(cIZElement, m_dblStartOffset + dblRailingLenght / 2 + dblSpaceLen * iIdx, dblSpaceLen)
            End If
        Next
        ' The optional pieces run after the posts because they read the post width, the first post
        ' and its connector ids.
        If m_bPlaceIntermediateRail Then
            Me.PlaceIntermediateRailings()
        Else
            Me.RemoveIntermediateRails()
        End If
        If m_bPlaceHandrail Then
            Me.PlaceHandrailElement()
        Else
            Me.RemoveHandrailElement()
        End If
        If m_bPlaceKickStrip Then
            Me.PlaceKickStripsElement()
        Else
            Me.RemoveKickStripElement()
        End If


        ' Settings are saved after placement so a later double-click restores exactly what was
        ' built.
        Me.SaveAttributes()

        ' Fastener holes are created on the container's tree shape once all pieces are in place.
        Dim cTestPart = Utils.XFormShapeToTreeShape(Me.m_objShapeAssembly)
        Dim cPlacementTest As New Fasteners.Placement
        cPlacementTest.CreateFastenersHolesOnTShape(cTestPart, True)

    End Sub

    ''' <summary>
    ''' Positions one post at distance dx, in page units, along the railing frame. It sets the
    ''' post's Height, ScrewOffset and Angle parameters and, for vertical placement on a slope,
    ''' turns the post upright. The dDist argument does not affect the result.
    ''' </summary>
    Private Sub PlaceRailing(ByVal cIZRailing As ICApiIronCAD.IZElement, ByVal dx As Double, ByVal dDist As Double)
        Dim cIPROUnits As New IPROUnits(cIZRailing)
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = cIZRailing
        'set selection transform to part
        Dim cIZMtrxPartN As ICApiIronCAD.IZMathMatrix = m_cIZMtrxPart.Copy
        If m_bMirrored Then
            cIZMtrxPartN.MirrorAboutZXPlane()
        End If
        ' The whole frame is applied first so the post takes its rotation; only the translation is
        ' replaced below.
        cIZSceneElement.SetPositionTransform(cIZMtrxPartN)
        'calculate offset from the left side
        Dim dblX As Double = cIPROUnits.ConvertUnits(Nothing, dx, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        'get center X ICAO
        Dim cIZMathPoint As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
        Dim cIZMathTMtrx As ICApiIronCAD.ZMathMatrix = New ICApiIronCAD.ZMathMatrix
        cIZMathPoint.X = dblX
        cIZMathPoint.Y = 0
        cIZMathPoint.Z = 0
        ' The local point (dx, 0, 0) mapped through the frame gives the global position of this
        ' post on the railing line.
        cIZMathPoint.TransformBy(cIZMtrxPartN)
        Dim cNewTran As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform
        cNewTran.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
        cIZSceneElement.SetPositionTransform(cNewTran)

        Try
            Dim dblHeight As Double = m_dblHeight
            If m_bPlacementOnOblique Then
                If m_bVerticalPlacement Then
                    ' An upright post on a slope must reach further on its uphill side, so its
                    ' height grows by W·tan(angle); for example 50 at 30° adds 28.87.
                    dblHeight += m_dblRailingWidth * Math.Tan(m_dblAngZ * Math.PI / 180)
                End If
            End If
            Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameterRailH As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Height")
            If Not (cIZParameterRailH Is Nothing) Then
                Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, dblHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cIZParameterRailH.Value = dblVal
            End If
            Dim cIZParameterScrewOff As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("ScrewOffset")
            If Not (cIZParameterScrewOff Is Nothing) Then
                ' The drop element's thickness goes into the post's ScrewOffset parameter when the
                ' model defines one.
                Dim dblVal As Double = cIPROUnits.ConvertUnits(Nothing, m_dblElmDropThickness, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cIZParameterScrewOff.Value = dblVal
            End If

        Catch ex As Exception
        End Try

        'On Placement On oblique. Really straight.
        Dim bOnObliqueSurface As Boolean = False
        If m_bPlacementOnOblique Then
            If m_bVerticalPlacement Then
                bOnObliqueSurface = True
                Dim cYVector As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                cYVector.X = 0
                cYVector.Y = 1
                cYVector.Z = 0
                cYVector.TransformBy(cIZMtrxPartN)
                Dim cIZMathUtility0 As ICApiIronCAD.IZMathUtility = m_cIZBaseApp
                ' Rotates the post by the slope angle about the frame's Y axis through the post's
                ' own position.
                Dim cIZMathMtrx1 As ICApiIronCAD.IZMathMatrix = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(m_dblAngZ * Math.PI / 180, cIZMathPoint, cYVector)
                cIZSceneElement.ApplyTransform(cIZMathMtrx1)

                'get first rotation data
                Dim cFaceVector0 As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                Dim cFaceVector1 As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                cFaceVector0.X = 0
                cFaceVector0.Y = 0
                cFaceVector0.Z = 1

                cFaceVector1.X = 0
                cFaceVector1.Y = 0
                cFaceVector1.Z = 1
                Dim cIZSceneMTrx As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetTransformToGlobal
                cFaceVector1.TransformBy(cIZSceneMTrx)
                Dim cVectorCalc0 As New ICAOCommon.ICVector4d
                Dim cVectorCalc1 As New ICAOCommon.ICVector4d
                cVectorCalc1.SetPosition(cFaceVector0.X, cFaceVector0.Y, cFaceVector0.Z)
                cVectorCalc0.SetPosition(cFaceVector1.X, cFaceVector1.Y, cFaceVector1.Z)
                ' The post is meant to end with its local Z on global +Z. If the first turn went
                ' the wrong way, a turn of -2·angle gives the opposite net rotation.
                If Not (cVectorCalc0.GetColinearStatus(cVectorCalc1) = ICAOCommon.ICVector4d.ICColinearStatus.COLINEAR_SAME) Then
                    'rotate back by 2x angle
                    cIZMathMtrx1 = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(-m_dblAngZ * 2 * Math.PI / 180, cIZMathPoint, cYVector)
                    cIZSceneElement.ApplyTransform(cIZMathMtrx1)
                End If
                Try
                    Dim cIZParameterr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                    Dim cIZParameterP As ICApiIronCAD.IZParameter = cIZParameterr.GetParameterByName("Angle")
                    If Not (cIZParameterP Is Nothing) Then
                        ' The Angle parameter takes the slope in radians.
                        cIZParameterP.Value = m_dblAngZ * Math.PI / 180
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        ' Posts that are not straightened get Angle 0, so a reused link does not keep an earlier
        ' slope.
        If Not bOnObliqueSurface Then
            Try
                Dim cIZParameterr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterP As ICApiIronCAD.IZParameter = cIZParameterr.GetParameterByName("Angle")
                If Not (cIZParameterP Is Nothing) Then
                    cIZParameterP.Value = 0
                End If
            Catch ex As Exception
            End Try
        End If
        m_objPage.update

    End Sub

    ''' <summary>
    ''' Reads the first post's "W" and "L" parameters into page units; a missing parameter leaves
    ''' the previous value in place.
    ''' </summary>
    Private Sub GetRailingParameters()
        'get Railing width
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = m_cIZRailingElement
        Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
        Try
            Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameterRailInner As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("W")
            If Not (cIZParameterRailInner Is Nothing) Then
                m_dblRailingWidth = cIPROUnits.ConvertUnits(Nothing, cIZParameterRailInner.Value, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
            End If
        Catch ex As Exception
        End Try
        Try
            Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameterRailInner As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("L")
            If Not (cIZParameterRailInner Is Nothing) Then
                m_dblRailingLength = cIPROUnits.ConvertUnits(Nothing, cIZParameterRailInner.Value, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns a single link of the first post created with an identity offset, or Nothing when no
    ''' first post exists. PlaceRailing repositions it afterwards.
    ''' </summary>
    Private Function CopyRailingElement() As ICApiIronCAD.IZElement
        'copy first railing
        If Not (m_cIZRailingElement Is Nothing) Then
            Dim cIZElement As ICApiIronCAD.IZSceneElement = m_cIZRailingElement
            Dim cIZMtrxTrans As ICApiIronCAD.ZMathMatrix = New ICApiIronCAD.ZMathMatrix
            Dim cIZElementList = cIZElement.CreateLinks(1, cIZMtrxTrans)
            'copy first railing
            Return cIZElementList(0)
        Else
        End If
    End Function

    ''' <summary>
    ''' Loads a post model, sets its Height, finds its "Handrail" and "Railing" connectors by name
    ''' (first match wins, 0 means none) and tags it with "IPRORailingElement" so DblClick finds it
    ''' again.
    ''' </summary>
    Private Function CreateRailing() As Boolean
        If Me.InsertRailing Then
            Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = m_cIZRailingElement
            Try
                Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterRail As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Height")
                If Not (cIZParameterRail Is Nothing) Then
                    Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, m_dblHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParameterRail.Value = dblVal
                End If
            Catch ex As Exception
            End Try
            ' Connector ids are reset first, so a model without the connector gives 0, which the
            ' handrail, kick-strip and intermediate-rail code treat as "use default placement".
            m_iHandrailPointID = 0
            Try
                Dim cIZConnectorMgr As ICApiIronCAD.IZConnectorMgr = m_cIZRailingElement
                If cIZConnectorMgr.GetConnectorsCount > 0 Then
                    For iIdx As Integer = 0 To cIZConnectorMgr.GetConnectorsCount - 1
                        Dim sIds As String = cIZConnectorMgr.GetConnectorNameByIndex(iIdx)
                        If sIds = "Handrail" Then
                            m_iHandrailPointID = cIZConnectorMgr.GetConnectorIdByIndex(iIdx)
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
            m_iRailingPointID = 0
            Try
                Dim cIZConnectorMgr As ICApiIronCAD.IZConnectorMgr = m_cIZRailingElement
                If cIZConnectorMgr.GetConnectorsCount > 0 Then
                    For iIdx As Integer = 0 To cIZConnectorMgr.GetConnectorsCount - 1
                        Dim sIds As String = cIZConnectorMgr.GetConnectorNameByIndex(iIdx)
                        If sIds = "Railing" Then
                            m_iRailingPointID = cIZConnectorMgr.GetConnectorIdByIndex(iIdx)
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try

            Try
                With m_cIZRailingElement.AttributeMgr
                    Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet
                    cIZAttrSet = .CreateAttributeSet("IPRORailingElement")
                End With
            Catch ex As Exception
            End Try


            m_objPage.update
        End If
    End Function

    ''' <summary>
    ''' Loads the post model named m_strModelRailingName from the stairs railings folder as a child
    ''' of the container. It returns True only when the file exists and loading succeeds; the new
    ''' element is stored in m_cIZRailingElement.
    ''' </summary>
    Private Function InsertRailing() As Boolean

        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups = m_cIZBaseApp
        cIZBaseAppSetups.SilentMode = True
        Dim sFolder As String = Utils.GetStairsRailingsFolder()
        Dim sFilePath As String = sFolder & m_strModelRailingName & ".ics"
        If File.Exists(sFilePath) Then
            Try
                Dim cIZRailsAss As ICApiIronCAD.IZAssembly = m_cIZAssRailings
                m_cIZRailingElement = cIZRailsAss.AddChildFromExternalFile(sFilePath, False)
                Return True
            Catch ex As Exception
            End Try
        End If

    End Function

#End Region

#Region "Intermediate rails"

    ''' <summary>
    ''' Returns a single link of the first intermediate rail, or Nothing when there is none.
    ''' </summary>
    Private Function CopyIntermediateRailElement() As ICApiIronCAD.IZElement
        'copy first intermediate rail
        If Not (m_cIZIntermediateRailElement Is Nothing) Then
            Dim cIZElement As ICApiIronCAD.IZSceneElement = m_cIZIntermediateRailElement
            Dim cIZMtrxTrans As ICApiIronCAD.ZMathMatrix = New ICApiIronCAD.ZMathMatrix
            Dim cIZElementList = cIZElement.CreateLinks(1, cIZMtrxTrans)
            'copy first intermediate rail
            Return cIZElementList(0)
        Else
        End If
    End Function

    ''' <summary>
    ''' Loads an intermediate rail model, sets its Height and tags it with
    ''' "IPROIntermediateRailElement" for DblClick.
    ''' </summary>
    Private Function CreateIntermediateRail() As Boolean
        If Me.InsertIntermediateRail Then
            Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = m_cIZIntermediateRailElement
            Try
                Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterRail As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Height")
                If Not (cIZParameterRail Is Nothing) Then
                    Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, m_dblHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParameterRail.Value = dblVal
                End If
            Catch ex As Exception
            End Try

            Try
                With Me.m_cIZIntermediateRailElement.AttributeMgr
                    Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet
                    cIZAttrSet = .CreateAttributeSet("IPROIntermediateRailElement")
                End With
            Catch ex As Exception
            End Try


            m_objPage.update
        End If
    End Function

    ''' <summary>
    ''' Builds the path from m_strPreviousIntermediateRail. When called through
    ''' PlaceIntermediateRailings that name has just been set to the chosen model name, so both are
    ''' the same.
    ''' </summary>
    Private Function InsertIntermediateRail() As Boolean

        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups = m_cIZBaseApp
        cIZBaseAppSetups.SilentMode = True
        Dim sFolder As String = Utils.GetStairsInterRailFolder()
        Dim sFilePath As String = sFolder & m_strPreviousIntermediateRail & ".ics"
        If File.Exists(sFilePath) Then
            Try
                Dim cIZRailsAss As ICApiIronCAD.IZAssembly = m_cIZAssRailings
                m_cIZIntermediateRailElement = cIZRailsAss.AddChildFromExternalFile(sFilePath, False)
                Return True
            Catch ex As Exception
            End Try
        End If

    End Function

    ''' <summary>
    ''' Places one intermediate rail in each gap between neighbouring posts. It replaces rails whose
    ''' model changed, removes them all when there is a single post, and grows or trims the list
    ''' like the posts. Each rail starts at a post's inner face and spans the clear gap.
    ''' </summary>
    Private Sub PlaceIntermediateRailings()
        If m_strPreviousIntermediateRail <> "" Then
            If m_strPreviousIntermediateRail <> m_strModelIntermediateRailName Then
                'remove previous rail
                RemoveIntermediateRails()
            End If
        End If
        m_strPreviousIntermediateRail = m_strModelIntermediateRailName
        'get the number of spaces between railings
        Dim iRailingsSpaces As Integer = m_iRailingsNumber - 1
        If iRailingsSpaces = 0 Then
            'remove rails
            RemoveIntermediateRails()
            Exit Sub
        Else
            If m_cIZIntermediateRailElement Is Nothing Then
                'create intermediate rail
                Me.CreateIntermediateRail()
                If Not (Me.m_cIZIntermediateRails Is Nothing) Then
                    Me.m_cIZIntermediateRails(0) = Me.m_cIZIntermediateRailElement
                End If
            End If
        End If

        'get railings length
        Dim dblRailingLenght As Double = Me.m_dblRailingWidth
        If m_bPlacementOnOblique Then
            If m_bVerticalPlacement Then
                dblRailingLenght = m_dblRailingWidth / Math.Cos(m_dblAngZ * Math.PI / 180)
            End If
        End If

        'get space lenght
        Dim dblLb As Double = m_dblLength - m_dblStartOffset - m_dblEndOffset - dblRailingLenght * m_iRailingsNumber

        'get each space length
        Dim dblSpaceLen As Double = 0
        ' Here the spacing is the centre-to-centre post distance: free length per gap plus one
        ' post width. Example: L 3000, offsets 100 and 100, W 50, 4 posts give free length 2600,
        ' so the spacing is 866.67 + 50 = 916.67, matching the posts.
        If iRailingsSpaces > 0 Then
            dblSpaceLen = (dblLb / iRailingsSpaces) + dblRailingLenght
        End If


        ' Array handling mirrors the posts: created on first use, grown with Resize, and trimmed
        ' by removing trailing rails and setting their slots to Nothing without shrinking the
        ' array.
        If (m_cIZIntermediateRails Is Nothing) Then
            Array.Resize(m_cIZIntermediateRails, iRailingsSpaces)
            m_cIZIntermediateRails(0) = m_cIZIntermediateRailElement
        Else
            If iRailingsSpaces > m_cIZIntermediateRails.Length Then
                Array.Resize(m_cIZIntermediateRails, iRailingsSpaces)
            End If
            If iRailingsSpaces < m_cIZIntermediateRails.Length Then
                For iIdx As Integer = Me.m_cIZIntermediateRails.Length - 1 To iRailingsSpaces Step -1
                    Dim cIZElement As ICApiIronCAD.IZElement = Me.m_cIZIntermediateRails(iIdx)
                    Try
                        cIZElement.RemoveEx(False)
                    Catch ex As Exception
                    End Try
                    Me.m_cIZIntermediateRails(iIdx) = Nothing
                Next
            End If
        End If
        For iIdx As Integer = 0 To iRailingsSpaces - 1
            If m_cIZIntermediateRails(iIdx) Is Nothing Then
                m_cIZIntermediateRails(iIdx) = Me.CopyIntermediateRailElement()
            End If
            Dim cIZElement As ICApiIronCAD.IZElement = m_cIZIntermediateRails(iIdx)
            If Not (cIZElement Is Nothing) Then

                ' Rail i starts at start offset + W + spacing·i and is spacing − W long. In the
                ' example rail 0 runs from 150 to 1016.67, which is exactly the left face of the
                ' second post.
                PlaceIntermediateRailing(cIZElement, m_dblStartOffset + dblRailingLenght + dblSpaceLen * iIdx, dblSpaceLen - dblRailingLenght)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Positions one intermediate rail at dPosX along the frame and sets its Height, Length (dDist)
    ''' and Angle. On a slope with vertical placement it lifts and shifts the rail and turns it
    ''' upright like the posts.
    ''' </summary>
    Private Sub PlaceIntermediateRailing(ByVal cIZInterRailing As ICApiIronCAD.IZElement, ByVal dPosX As Double, ByVal dDist As Double)
        Dim cIPROUnits As New IPROUnits(cIZInterRailing)
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = cIZInterRailing

        'set selection transform to part
        Dim cIZMtrxPartN As ICApiIronCAD.IZMathMatrix = m_cIZMtrxPart.Copy
        If m_bMirrored Then
            cIZMtrxPartN.MirrorAboutZXPlane()
        End If

        'On oblique face. Intermediate rail Y Origin. Get the connector transformation.
        Dim dblYCalc As Double = 0
        ' The rail's sideways offset is the distance in Y between the post's "Railing" connector
        ' and its anchor, taken as a positive value.
        If Me.m_iRailingPointID > 0 Then
            Dim cIZConnectorMgr As ICApiIronCAD.IZConnectorMgr = Me.m_cIZRailingElement
            Dim cIZMathMtrx As ICApiIronCAD.IZMathMatrix = cIZConnectorMgr.GetConnectorTransform(Me.m_iRailingPointID)
            Dim dX As Double, dY As Double, dZ As Double
            cIZMathMtrx.GetTranslation(dX, dY, dZ)
            'get anchor transform
            Dim cIZSceneElementRailing As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingElement
            Dim cIZMathMtrxAnchor As ICApiIronCAD.IZMathMatrix = cIZSceneElementRailing.GetAnchorTransform
            Dim dXAn As Double, dYAn As Double, dZAn As Double
            cIZMathMtrxAnchor.GetTranslation(dXAn, dYAn, dZAn)
            dblYCalc = Math.Abs(dYAn - dY)
        End If

        cIZSceneElement.SetPositionTransform(cIZMtrxPartN)
        'calculate offset from the left side
        Dim dblValY As Double = m_dblIntermediateOffset
        Dim dblValX As Double = 0
        ' Measured along a vertical post on a slope, the offset's component along the tilted frame
        ' Z is offset·cos(angle), and it shifts along X by that times tan(angle). For example 500
        ' at 30° gives Z 433.01 and an X shift of 250.
        If m_bPlacementOnOblique Then
            If m_bVerticalPlacement Then
                dblValY = m_dblIntermediateOffset * Math.Cos(m_dblAngZ * Math.PI / 180)
                dblValX = dblValY * Math.Tan(m_dblAngZ * Math.PI / 180)
            End If
        End If
        Dim dblX As Double = cIPROUnits.ConvertUnits(Nothing, dPosX + dblValX, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        Dim dblY As Double = cIPROUnits.ConvertUnits(Nothing, dblValY, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
        'get center X ICAO
        Dim cIZMathPoint As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
        Dim cIZMathTMtrx As ICApiIronCAD.ZMathMatrix = New ICApiIronCAD.ZMathMatrix
        cIZMathPoint.X = dblX
        cIZMathPoint.Y = dblYCalc
        cIZMathPoint.Z = dblY

        cIZMathPoint.TransformBy(cIZMtrxPartN)
        Dim cNewTran As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform
        cNewTran.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
        cIZSceneElement.SetPositionTransform(cNewTran)

        Try
            Dim dblHeight As Double = m_dblHeight
            If m_bPlacementOnOblique Then
                If m_bVerticalPlacement Then
                    dblHeight += m_dblRailingWidth * Math.Tan(m_dblAngZ * Math.PI / 180)
                End If
            End If

            Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameterRailH As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Height")
            If Not (cIZParameterRailH Is Nothing) Then
                Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, dblHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cIZParameterRailH.Value = dblVal
            End If
            ' The rail's Length parameter is the clear gap between the two posts it joins.
            Dim cIZParameterRailStart As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Length")
            If Not (cIZParameterRailStart Is Nothing) Then
                Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, dDist, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cIZParameterRailStart.Value = dblVal
            End If
        Catch ex As Exception
        End Try

        'On Placement On oblique. Really straight.
        Dim bOnObliqueSurface As Boolean = False
        ' Same straightening as for posts: rotate about the frame Y, check that local Z ends on
        ' global +Z, otherwise rotate back by twice the angle.
        If m_bPlacementOnOblique Then
            If m_bVerticalPlacement Then
                bOnObliqueSurface = True
                Dim cYVector As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                cYVector.X = 0
                cYVector.Y = 1
                cYVector.Z = 0
                cYVector.TransformBy(cIZMtrxPartN)
                Dim cIZMathUtility0 As ICApiIronCAD.IZMathUtility = m_cIZBaseApp
                Dim cIZMathMtrx1 As ICApiIronCAD.IZMathMatrix = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(m_dblAngZ * Math.PI / 180, cIZMathPoint, cYVector)
                cIZSceneElement.ApplyTransform(cIZMathMtrx1)

                'get first rotation data
                Dim cFaceVector0 As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                Dim cFaceVector1 As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                cFaceVector0.X = 0
                cFaceVector0.Y = 0
                cFaceVector0.Z = 1

                cFaceVector1.X = 0
                cFaceVector1.Y = 0
                cFaceVector1.Z = 1
                Dim cIZSceneMTrx As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetTransformToGlobal
                cFaceVector1.TransformBy(cIZSceneMTrx)
                Dim cVectorCalc0 As New ICAOCommon.ICVector4d
                Dim cVectorCalc1 As New ICAOCommon.ICVector4d
                cVectorCalc1.SetPosition(cFaceVector0.X, cFaceVector0.Y, cFaceVector0.Z)
                cVectorCalc0.SetPosition(cFaceVector1.X, cFaceVector1.Y, cFaceVector1.Z)
                If Not (cVectorCalc0.GetColinearStatus(cVectorCalc1) = ICAOCommon.ICVector4d.ICColinearStatus.COLINEAR_SAME) Then
                    'rotate back by 2x angle
                    cIZMathMtrx1 = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(-m_dblAngZ * 2 * Math.PI / 180, cIZMathPoint, cYVector)
                    cIZSceneElement.ApplyTransform(cIZMathMtrx1)
                End If
                Try
                    Dim cIZParameterr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                    Dim cIZParameterP As ICApiIronCAD.IZParameter = cIZParameterr.GetParameterByName("Angle")
                    If Not (cIZParameterP Is Nothing) Then
                        cIZParameterP.Value = m_dblAngZ * Math.PI / 180
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        If Not bOnObliqueSurface Then
            Try
                Dim cIZParameterr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterP As ICApiIronCAD.IZParameter = cIZParameterr.GetParameterByName("Angle")
                If Not (cIZParameterP Is Nothing) Then
                    cIZParameterP.Value = 0
                End If
            Catch ex As Exception
            End Try
        End If
        m_objPage.update
    End Sub

#End Region

#Region "Handrail"


    ''' <summary>
    ''' Loads the handrail model into the container and tags it with "IPROHandrailElement". It
    ''' returns True only when the file exists and loading succeeds.
    ''' </summary>
    Private Function InsertHandrail() As Boolean
        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups = m_cIZBaseApp
        cIZBaseAppSetups.SilentMode = True
        Dim sFolder As String = Utils.GetStairsHandrailFolder()
        Dim sFilePath As String = sFolder & Me.m_strModelHandrailName & ".ics"
        If File.Exists(sFilePath) Then
            Try
                Dim cIZRailsAss As ICApiIronCAD.IZAssembly = Me.m_cIZAssRailings
                Me.m_cIZHandrailElement = cIZRailsAss.AddChildFromExternalFile(sFilePath, False)
                Try
                    With Me.m_cIZHandrailElement.AttributeMgr
                        Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet
                        cIZAttrSet = .CreateAttributeSet("IPROHandrailElement")
                    End With
                Catch ex As Exception
                End Try
                Return True
            Catch ex As Exception
            End Try
        End If
    End Function

#End Region

#Region "Kick strip"
    ''' <summary>
    ''' Reads the kick strip's "W" and "H" parameters into page units; a missing parameter keeps the
    ''' previous value.
    ''' </summary>
    Private Sub GetKickStripParameters()
        'get kick strip width and height
        Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = Me.m_cIZKickStripElement
        Try
            Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameterRailInner As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("W")
            If Not (cIZParameterRailInner Is Nothing) Then
                Me.m_dblKickStripWidth = cIPROUnits.ConvertUnits(Nothing, cIZParameterRailInner.Value, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
            End If
        Catch ex As Exception
        End Try
        Try
            Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameterRailInner As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("H")
            If Not (cIZParameterRailInner Is Nothing) Then
                Me.m_dblKickStripHeight = cIPROUnits.ConvertUnits(Nothing, cIZParameterRailInner.Value, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads the kick-strip model into the container and tags it with "IPROKickStripsElement". It
    ''' returns True only when the file exists and loading succeeds.
    ''' </summary>
    Private Function InsertKickStrip() As Boolean
        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups = m_cIZBaseApp
        cIZBaseAppSetups.SilentMode = True
        Dim sFolder As String = Utils.GetStairsKickStripFolder()
        Dim sFilePath As String = sFolder & Me.m_strModelKickStripName & ".ics"
        If File.Exists(sFilePath) Then
            Try
                Dim cIZRailsAss As ICApiIronCAD.IZAssembly = Me.m_cIZAssRailings
                Me.m_cIZKickStripElement = cIZRailsAss.AddChildFromExternalFile(sFilePath, False)
                Try
                    With Me.m_cIZKickStripElement.AttributeMgr
                        Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet
                        cIZAttrSet = .CreateAttributeSet("IPROKickStripsElement")
                    End With
                Catch ex As Exception
                End Try
                Return True
            Catch ex As Exception
            End Try
        End If
    End Function

#End Region

#Region "Place element"


    ''' <summary>
    ''' Places the handrail. Without a "Handrail" connector on the first post, it is placed in the
    ''' railing frame at the railing height, pulled back by the start extension. With a connector,
    ''' it takes the connector's position and the frame's rotation. Either way its Length becomes
    ''' railing length plus both extensions.
    ''' </summary>
    Private Function PlaceHandrailElement()
        'move the element according to values set
        Dim dPosX As Double
        Dim dPosY As Double
        Dim cIZSceneElement As ICApiIronCAD.IZSceneElement
        Dim cIZMtrx As ICApiIronCAD.IZMathMatrix
        ' A changed handrail model removes the old handrail so the new model is loaded below.
        If m_strPreviousHandrail <> "" Then
            If m_strPreviousHandrail <> m_strModelHandrailName Then
                'remove previous handrail
                If Not (m_cIZHandrailElement Is Nothing) Then
                    Try
                        m_cIZHandrailElement.RemoveEx(False)
                    Catch ex As Exception
                    End Try
                End If
                m_cIZHandrailElement = Nothing
            End If
        End If
        m_strPreviousHandrail = m_strModelHandrailName
        If m_cIZHandrailElement Is Nothing Then
            Me.InsertHandrail()
        End If
        ' Model file missing or failed to load: no handrail is placed.
        If m_cIZHandrailElement Is Nothing Then Exit Function

        Dim cIPROUnits As New IPROUnits(m_cIZHandrailElement)
        cIZSceneElement = m_cIZHandrailElement
        'set selection transform to part
        cIZMtrx = m_cIZMtrxPart.Copy
        'get handrail position
        If m_iHandrailPointID <= 0 Then
            ' Default placement, used when the first post has no "Handrail" connector.
            If m_bMirrored Then
                cIZMtrx.MirrorAboutZXPlane()
            End If

            'On oblique face. Handrail Y Origin. Get the connector transformation.
            Dim dYRail As Double = 0
            ' Unlike the intermediate rails, the Y offset here keeps its sign: anchor Y minus
            ' connector Y.
            If m_iRailingPointID > 0 Then
                Dim cIZConnectorMgr As ICApiIronCAD.IZConnectorMgr = Me.m_cIZRailingElement
                Dim cIZMathMtrx As ICApiIronCAD.IZMathMatrix = cIZConnectorMgr.GetConnectorTransform(Me.m_iRailingPointID)
                Dim dX As Double, dY As Double, dZ As Double
                cIZMathMtrx.GetTranslation(dX, dY, dZ)
                'get anchor transform
                Dim cIZSceneElementRailing As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingElement
                Dim cIZMathMtrxAnchor As ICApiIronCAD.IZMathMatrix = cIZSceneElementRailing.GetAnchorTransform
                Dim dXAn As Double, dYAn As Double, dZAn As Double
                cIZMathMtrxAnchor.GetTranslation(dXAn, dYAn, dZAn)
                dYRail = dYAn - dY
            End If

            'default placement
            cIZSceneElement.SetPositionTransform(cIZMtrx)
            ' The handrail origin is the frame point (-start extension, Y offset, height).
            dPosX = cIPROUnits.ConvertUnits(Nothing, -m_dblStartHandrailExtension, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            dPosY = cIPROUnits.ConvertUnits(Nothing, m_dblHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)

            Dim cIZMathPoint As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
            cIZMathPoint.X = dPosX
            cIZMathPoint.Y = dYRail
            cIZMathPoint.Z = dPosY
            cIZMathPoint.TransformBy(cIZMtrx)
            Dim cNewTran As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform
            cNewTran.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
            cIZSceneElement.SetPositionTransform(cNewTran)
            If m_bPlacementOnOblique Then
                ' For vertical placement on a slope the height is split along the tilted frame:
                ' H·cos(angle) along Z and H·sin(angle) − extension along X. For example H 1000 at
                ' 30° with extension 100 gives Z 866.03 and X 400.
                If m_bVerticalPlacement Then
                    'get rotate X/Y to place the handrail on rotate railings
                    Dim dHr As Double = m_dblHeight * Math.Cos(m_dblAngZ * Math.PI / 180)
                    Dim dXHr As Double = m_dblHeight * Math.Sin(m_dblAngZ * Math.PI / 180) - m_dblStartHandrailExtension
                    Dim dX As Double = cIPROUnits.ConvertUnits(Nothing, dHr, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    Dim dXHand As Double = cIPROUnits.ConvertUnits(Nothing, dXHr, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    'recalc the handrail
                    cIZMathPoint.X = dXHand
                    cIZMathPoint.Y = dYRail
                    cIZMathPoint.Z = dX
                    cIZMathPoint.TransformBy(cIZMtrx)
                    cNewTran = cIZSceneElement.GetPositionTransform
                    cNewTran.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
                    cIZSceneElement.SetPositionTransform(cNewTran)
                End If
            End If
        Else
            ' Connector placement: the handrail follows the "Handrail" connector of the first
            ' post.
            Dim dX As Double, dY As Double, dZ As Double
            Dim cIZConnectorMgr As ICApiIronCAD.IZConnectorMgr = Me.m_cIZRailingElement
            Dim cIZMathMtrx As ICApiIronCAD.IZMathMatrix = cIZConnectorMgr.GetConnectorTransform(m_iHandrailPointID)
            cIZMathMtrx.GetTranslation(dX, dY, dZ)
            Dim cIZSceneElement1 As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingElement
            Dim cInvMtrx As ICApiIronCAD.IZMathMatrix = cIZSceneElement1.GetTransformToGlobal
            ' The connector transform is taken to global space with the first post's transform,
            ' then into the container's space with the inverse of the container's parent
            ' transform.
            cIZMathMtrx.MultiplyBy(cInvMtrx)
            Dim cIZSceneElement2 As ICApiIronCAD.IZSceneElement = Me.m_cIZAssRailings
            Dim cInvMtrx1 As ICApiIronCAD.IZMathMatrix = cIZSceneElement2.GetTransformToParent
            cInvMtrx1.Invert()
            cIZMathMtrx.MultiplyBy(cInvMtrx1)
            cIZSceneElement.SetPositionTransform(cIZMathMtrx)

            'ROTATE HANDRAIL AUTO TO OBLIQUE PLANE
            Dim cIZMathUtility0 As ICApiIronCAD.IZMathUtility = m_cIZBaseApp
            Dim dblHdrExtention As Double = 0
            If Not Me.m_dblStartHandrailExtension = 0 Then
                dblHdrExtention = cIPROUnits.ConvertUnits(Nothing, Me.m_dblStartHandrailExtension, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            End If
            Dim dAngDeg As Double
            Dim cIZMathVector As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
            Dim cIZMathPoint As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
            ' Rotation angle and axis come from the unmirrored frame copy and the position from
            ' the connector. The mirror flag is applied only in the default branch above.
            cIZMtrx.GetRotationAngleAxis(dAngDeg, cIZMathVector)
            cIZMathMtrx.GetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
            Dim cIZMtrxHr As ICApiIronCAD.IZMathMatrix = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(dAngDeg, cIZMathPoint, cIZMathVector)
            cIZMtrxHr.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
            ' A start extension moves the handrail back along its own local X by that distance, so
            ' it overhangs the first post.
            If Not (dblHdrExtention = 0) Then
                Dim cVector As New ICApiIronCAD.ZMathVector
                cVector.X = 1
                cVector.TransformBy(cIZMtrxHr)
                Dim cVectorCalc As New ICAOCommon.ICVector4d
                cVectorCalc.SetPosition(cVector.X, cVector.Y, cVector.Z)
                cVectorCalc.Normalize()
                Dim cPtCalc As New ICAOCommon.ICVector4d
                cPtCalc.SetPosition(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
                cPtCalc.MoveAlongVector(cVectorCalc, -dblHdrExtention)
                cIZMtrxHr.SetTranslation(cPtCalc.X, cPtCalc.Y, cPtCalc.Z)
            End If
            cIZSceneElement.SetPositionTransform(cIZMtrxHr)

        End If


        'On oblique placement we must change the length of the rail
        Try
            Dim cIZParameterr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameter As ICApiIronCAD.IZParameter = cIZParameterr.GetParameterByName("Length")
            If Not (cIZParameter Is Nothing) Then
                ' Example: railing length 3000 with extensions of 100 and 150 gives a handrail
                ' Length of 3250 page units, converted to system units.
                Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, Me.m_dblLength + Me.m_dblStartHandrailExtension + Me.m_dblEndHandrailExtension, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                cIZParameter.Value = dblVal
            End If
        Catch ex As Exception
        End Try


        m_objPage.update
    End Function

    ''' <summary>
    ''' Places the kick strip along the foot of the railing in the frame, offset sideways by half
    ''' the post depth and the connector offset. Its length is stretched on slopes and its Angle is
    ''' set. Does nothing if the model cannot be loaded.
    ''' </summary>
    Private Function PlaceKickStripsElement()
        'move the element according to values set
        Dim dPosY As Double


        ' A changed kick-strip model removes the old strip so the new one is loaded.
        If m_strPreviousKickStrip <> "" Then
            If m_strPreviousKickStrip <> m_strModelKickStripName Then
                'remove previous kick strip
                If Not (m_cIZKickStripElement Is Nothing) Then
                    Try
                        m_cIZKickStripElement.RemoveEx(False)
                    Catch ex As Exception
                    End Try
                End If
                m_cIZKickStripElement = Nothing
            End If
        End If
        m_strPreviousKickStrip = m_strModelKickStripName
        If m_cIZKickStripElement Is Nothing Then
            Me.InsertKickStrip()
        End If
        If Not (Me.m_cIZKickStripElement Is Nothing) Then


            Me.GetKickStripParameters()
            Dim cIPROUnits As New IPROUnits(Me.m_cIZKickStripElement)
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement, cIZMtrx As ICApiIronCAD.IZMathMatrix
            cIZSceneElement = Me.m_cIZKickStripElement
            'set selection transform to part
            cIZMtrx = Me.m_cIZMtrxPart.Copy
            If m_bMirrored Then
                cIZMtrx.MirrorAboutZXPlane()
            End If

            'On oblique face. Kick strip Y Origin. Get the connector transformation.
            Dim dYRail As Double = 0
            If m_iRailingPointID > 0 Then
                Dim cIZConnectorMgr As ICApiIronCAD.IZConnectorMgr = Me.m_cIZRailingElement
                Dim cIZMathMtrx As ICApiIronCAD.IZMathMatrix = cIZConnectorMgr.GetConnectorTransform(Me.m_iRailingPointID)
                Dim dX As Double, dY As Double, dZ As Double
                cIZMathMtrx.GetTranslation(dX, dY, dZ)
                'get anchor transform
                Dim cIZSceneElementRailing As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingElement
                Dim cIZMathMtrxAnchor As ICApiIronCAD.IZMathMatrix = cIZSceneElementRailing.GetAnchorTransform
                Dim dXAn As Double, dYAn As Double, dZAn As Double
                cIZMathMtrxAnchor.GetTranslation(dXAn, dYAn, dZAn)
                dYRail = dYAn - dY
            End If

            'default placement

            cIZSceneElement.SetPositionTransform(cIZMtrx)
            ' The strip is offset in frame Y by minus half the post depth, plus the "Railing"
            ' connector offset when one exists.
            dPosY = cIPROUnits.ConvertUnits(Nothing, -Me.m_dblRailingLength / 2, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            Dim cIZMathPoint As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
            Dim cIZMathTMtrx As ICApiIronCAD.ZMathMatrix = New ICApiIronCAD.ZMathMatrix
            cIZMathPoint.X = 0
            cIZMathPoint.Y = dPosY + dYRail
            cIZMathPoint.Z = 0
            cIZMathPoint.TransformBy(cIZMtrx)
            Dim cNewTran As ICApiIronCAD.IZMathMatrix = cIZSceneElement.GetPositionTransform
            cNewTran.SetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
            cIZSceneElement.SetPositionTransform(cNewTran)


            Try
                Dim dblKickStripLength As Double = m_dblLength
                If m_bPlacementOnOblique Then
                    If m_bVerticalPlacement Then
                        ' With vertical placement on a slope the strip is lengthened by its height
                        ' times tan(angle); for example H 100 at 30° adds 57.74.
                        dblKickStripLength += m_dblKickStripHeight * Math.Tan(m_dblAngZ * Math.PI / 180)
                    End If
                End If

                Dim cIZParameterr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterP As ICApiIronCAD.IZParameter = cIZParameterr.GetParameterByName("Length")
                If Not (cIZParameterP Is Nothing) Then
                    Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, dblKickStripLength, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParameterP.Value = dblVal
                End If
            Catch ex As Exception
            End Try
            Try
                ' The strip's Angle is the slope, in radians, only for vertical placement on a
                ' slope, and 0 otherwise.
                Dim dblVal As Double = 0
                If m_bPlacementOnOblique Then
                    If m_bVerticalPlacement Then
                        dblVal = m_dblAngZ
                    End If
                End If
                Dim cIZParameterr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterP As ICApiIronCAD.IZParameter = cIZParameterr.GetParameterByName("Angle")
                If Not (cIZParameterP Is Nothing) Then
                    cIZParameterP.Value = dblVal * Math.PI / 180
                End If
            Catch ex As Exception
            End Try


            m_objPage.update
        End If
    End Function


#End Region

#Region "Remove elements"

    ''' <summary>
    ''' Removes the handrail if one exists; safe to call repeatedly because the reference is always
    ''' cleared.
    ''' </summary>
    Private Sub RemoveHandrailElement()
        If Not (m_cIZHandrailElement Is Nothing) Then
            Try
                m_cIZHandrailElement.RemoveEx(False)
            Catch ex As Exception
            End Try
        End If
        m_cIZHandrailElement = Nothing
    End Sub

    ''' <summary>
    ''' Removes the kick strip if one exists and always clears the reference.
    ''' </summary>
    Private Sub RemoveKickStripElement()
        If Not (m_cIZKickStripElement Is Nothing) Then
            Try
                m_cIZKickStripElement.RemoveEx(False)
            Catch ex As Exception
            End Try
        End If
        m_cIZKickStripElement = Nothing
    End Sub

    ''' <summary>
    ''' Removes every listed intermediate rail, or the single template when the list was never
    ''' built. Slots are set to Nothing but the array keeps its length, and the template reference
    ''' is cleared so the next placement loads a new rail.
    ''' </summary>
    Private Sub RemoveIntermediateRails()
        'remove intermediate rail(s)
        If Not (Me.m_cIZIntermediateRails Is Nothing) Then
            For iIdx As Integer = Me.m_cIZIntermediateRails.Length - 1 To 0 Step -1
                Dim cIZElement As ICApiIronCAD.IZElement = Me.m_cIZIntermediateRails(iIdx)
                Try
                    cIZElement.RemoveEx(False)
                Catch ex As Exception
                End Try
                Me.m_cIZIntermediateRails(iIdx) = Nothing
            Next
        Else
            If Not (m_cIZIntermediateRailElement Is Nothing) Then
                Try
                    m_cIZIntermediateRailElement.RemoveEx(False)
                Catch ex As Exception
                End Try
            End If
        End If
        m_cIZIntermediateRailElement = Nothing
    End Sub

#End Region


    ''' <summary>
    ''' Replaces the container's "IPRORailings" attribute set with the current settings;
    ''' GetAttributes reads the same keys back. Removing the old set first keeps duplicate keys out.
    ''' </summary>
    Private Sub SaveAttributes()
        'find if exists railings part
        Dim cIZElement As ICApiIronCAD.IZElement = Me.m_cIZAssRailings

        Try
            With cIZElement.AttributeMgr
                Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet = Nothing
                Try
                    cIZAttrSet = .GetAttributeSet("IPRORailings")
                    If Not (cIZAttrSet Is Nothing) Then
                        cIZAttrSet = Nothing
                        .RemoveAttributeSet("IPRORailings")
                    End If
                Catch ex As Exception
                End Try
                cIZAttrSet = .CreateAttributeSet("IPRORailings")
                If Not (cIZAttrSet Is Nothing) Then
                    'save attributes
                    cIZAttrSet.Add("Height", m_dblHeight, False)
                    cIZAttrSet.Add("Length", m_dblLength, False)
                    ' The frame is stored as text, each value followed by ";". Decimal commas are
                    ' replaced with dots so the text parses with Val, which only accepts dots,
                    ' whatever the locale.
                    Dim cIZMtrx As Object = Me.m_cIZMtrxPart.Data
                    Dim vN As String = ""
                    For iIdx As Integer = 0 To cIZMtrx.length - 1
                        vN = vN & cIZMtrx(iIdx).ToString.Replace(",", ".") & ";"
                    Next
                    cIZAttrSet.Add("PartMatrix", vN, False)

                    cIZAttrSet.Add("RailingName", m_strModelRailingName, False)
                    cIZAttrSet.Add("StartOffset", m_dblStartOffset, False)
                    cIZAttrSet.Add("EndOffset", m_dblEndOffset, False)
                    cIZAttrSet.Add("VerticalPlacement", m_bVerticalPlacement, False)
                    cIZAttrSet.Add("AngleZ", m_dblAngZ, False)
                    cIZAttrSet.Add("PlacementOnOblique", m_bPlacementOnOblique, False)
                    cIZAttrSet.Add("PlaceHandrail", m_bPlaceHandrail, False)
                    cIZAttrSet.Add("PlaceIntermediateRail", m_bPlaceIntermediateRail, False)
                    cIZAttrSet.Add("PlaceKickStrip", m_bPlaceKickStrip, False)
                    cIZAttrSet.Add("HandrailName", m_strModelHandrailName, False)
                    cIZAttrSet.Add("IntermediateRailName", m_strModelIntermediateRailName, False)
                    cIZAttrSet.Add("KickStripName", m_strModelKickStripName, False)
                    cIZAttrSet.Add("StartHandrailExtension", m_dblStartHandrailExtension, False)
                    cIZAttrSet.Add("EndHandrailExtension", m_dblEndHandrailExtension, False)
                    cIZAttrSet.Add("IsMirrored", m_bMirrored, False)
                    cIZAttrSet.Add("HandrailPointID", m_iHandrailPointID, False)
                    cIZAttrSet.Add("RailingPointID", m_iRailingPointID, False)
                    cIZAttrSet.Add("IntermediateOffset", m_dblIntermediateOffset, False)
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores the settings from the container's "IPRORailings" set and returns True when the set
    ''' exists. Values arrive as Object and are converted implicitly; a missing key gives 0, False
    ''' or Nothing. If "PartMatrix" is missing, Split throws and the function returns False with
    ''' Height and Length already loaded.
    ''' </summary>
    Private Function GetAttributes() As Boolean
        'find if exists railings part
        Dim cIZElement As ICApiIronCAD.IZElement = Me.m_cIZAssRailings

        Try
            With cIZElement.AttributeMgr
                Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet = Nothing
                cIZAttrSet = .GetAttributeSet("IPRORailings")
                If Not (cIZAttrSet Is Nothing) Then

                    m_dblHeight = GetAttributeValue(cIZAttrSet, "Height")
                    m_dblLength = GetAttributeValue(cIZAttrSet, "Length")
                    Dim sMatrix As String = GetAttributeValue(cIZAttrSet, "PartMatrix")
                    Dim vSplit As String() = sMatrix.Split(";"c)
                    ' The stored text ends with ";", so Split yields one trailing empty entry.
                    ' Bounding by Length − 2 leaves it out; for example "1;0.5;" splits into 3
                    ' parts and gives 2 values.
                    Dim matXForm(vSplit.Length - 2) As Double
                    For iIdx As Integer = 0 To vSplit.Length - 2
                        ' Val reads the dot-separated numbers written by SaveAttributes the same
                        ' way in every locale.
                        matXForm(iIdx) = Val(vSplit(iIdx))
                    Next

                    Me.m_cIZMtrxPart = New ICApiIronCAD.ZMathMatrix
                    Me.m_cIZMtrxPart.Data = matXForm
                    Me.m_strModelRailingName = GetAttributeValue(cIZAttrSet, "RailingName")
                    Me.m_dblStartOffset = GetAttributeValue(cIZAttrSet, "StartOffset")
                    Me.m_dblEndOffset = GetAttributeValue(cIZAttrSet, "EndOffset")
                    Me.m_bVerticalPlacement = GetAttributeValue(cIZAttrSet, "VerticalPlacement")
                    Me.m_dblAngZ = GetAttributeValue(cIZAttrSet, "AngleZ")
                    Me.m_bPlacementOnOblique = GetAttributeValue(cIZAttrSet, "PlacementOnOblique")
                    Me.m_bPlaceHandrail = GetAttributeValue(cIZAttrSet, "PlaceHandrail")
                    Me.m_bPlaceIntermediateRail = GetAttributeValue(cIZAttrSet, "PlaceIntermediateRail")
                    Me.m_bPlaceKickStrip = GetAttributeValue(cIZAttrSet, "PlaceKickStrip")
                    Me.m_strModelHandrailName = GetAttributeValue(cIZAttrSet, "HandrailName")
                    Me.m_strModelIntermediateRailName = GetAttributeValue(cIZAttrSet, "IntermediateRailName")
                    Me.m_strModelKickStripName = GetAttributeValue(cIZAttrSet, "KickStripName")
                    Me.m_dblStartHandrailExtension = GetAttributeValue(cIZAttrSet, "StartHandrailExtension")
                    Me.m_dblEndHandrailExtension = GetAttributeValue(cIZAttrSet, "EndHandrailExtension")
                    Me.m_bMirrored = GetAttributeValue(cIZAttrSet, "IsMirrored")
                    Me.m_iHandrailPointID = GetAttributeValue(cIZAttrSet, "HandrailPointID")
                    Me.m_iRailingPointID = GetAttributeValue(cIZAttrSet, "RailingPointID")
                    Me.m_dblIntermediateOffset = GetAttributeValue(cIZAttrSet, "IntermediateOffset")
                    Return True
                End If

            End With
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Replaces the assembly railing's "IPROAssRailings" set with height, length, frame, model
    ''' name, slope and mirror flag, then re-applies the assembly's event behaviour.
    ''' </summary>
    Private Sub SaveAssRailingAttributes()
        'find if exists railings part
        Dim cIZElement As ICApiIronCAD.IZElement = Me.m_cIZRailingAssElement

        Try
            With cIZElement.AttributeMgr
                Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet = Nothing
                Try
                    cIZAttrSet = .GetAttributeSet("IPROAssRailings")
                    If Not (cIZAttrSet Is Nothing) Then
                        cIZAttrSet = Nothing
                        .RemoveAttributeSet("IPROAssRailings")
                    End If
                Catch ex As Exception
                End Try
                cIZAttrSet = .CreateAttributeSet("IPROAssRailings")
                If Not (cIZAttrSet Is Nothing) Then
                    'save attributes
                    cIZAttrSet.Add("Height", m_dblHeight, False)
                    cIZAttrSet.Add("Length", m_dblLength, False)
                    Dim cIZMtrx As Object = Me.m_cIZMtrxPart.Data
                    Dim vN As String = ""
                    For iIdx As Integer = 0 To cIZMtrx.length - 1
                        vN = vN & cIZMtrx(iIdx).ToString.Replace(",", ".") & ";"
                    Next
                    cIZAttrSet.Add("PartMatrix", vN, False)
                    cIZAttrSet.Add("RailingName", Me.m_strModelAssRailingName, False)
                    cIZAttrSet.Add("AngleZ", m_dblAngZ, False)
                    cIZAttrSet.Add("IsMirrored", m_bMirrored, False)
                End If
                ' The behaviour is set on every save, even when the attribute set could not be
                ' created.
                Me.SetAssemblyRailingBehavior()
            End With
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Loads the assembly settings when the element carries "IPROAssRailings" and returns True. A
    ''' Nothing element, a missing set or a parse failure returns False.
    ''' </summary>
    Private Function GetAssRailingAttributes(ByVal cIZElm As ICApiIronCAD.IZElement) As Boolean
        'find if exists railings part
        Try
            With cIZElm.AttributeMgr
                Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet = Nothing
                cIZAttrSet = .GetAttributeSet("IPROAssRailings")
                If Not (cIZAttrSet Is Nothing) Then
                    m_dblHeight = GetAttributeValue(cIZAttrSet, "Height")
                    m_dblLength = GetAttributeValue(cIZAttrSet, "Length")
                    Dim sMatrix As String = GetAttributeValue(cIZAttrSet, "PartMatrix")
                    Dim vSplit As String() = sMatrix.Split(";"c)
                    Dim matXForm(vSplit.Length - 2) As Double
                    For iIdx As Integer = 0 To vSplit.Length - 2
                        matXForm(iIdx) = Val(vSplit(iIdx))
                    Next

                    Me.m_cIZMtrxPart = New ICApiIronCAD.ZMathMatrix
                    Me.m_cIZMtrxPart.Data = matXForm
                    Me.m_strModelAssRailingName = GetAttributeValue(cIZAttrSet, "RailingName")
                    Me.m_dblAngZ = GetAttributeValue(cIZAttrSet, "AngleZ")
                    Me.m_bMirrored = GetAttributeValue(cIZAttrSet, "IsMirrored")
                    Return True
                End If

            End With
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns the named attribute's value, or Nothing when the attribute is missing or the lookup
    ''' throws.
    ''' </summary>
    Private Function GetAttributeValue(ByVal cIZAttrSet As ICApiIronCAD.IZAttributeSet, ByVal strAttrName As String) As Object
        Dim vValue As Object = Nothing
        Try
            Dim cIZAttr As ICApiIronCAD.IZAttribute = cIZAttrSet(strAttrName)
            If Not (cIZAttr Is Nothing) Then
                vValue = cIZAttr.AttributeValue
            End If
        Catch ex As Exception
        End Try
        Return vValue
    End Function
    ''' <summary>
    ''' Unsigned angle in degrees, from 0 to 180, between two vectors. The cosine is rounded to 5
    ''' decimals, so nearly parallel vectors give exactly 0. A zero-length vector, or a cosine
    ''' outside [-1, 1], also gives 0. For example (1,0,0) and (0,1,0) give 90.
    ''' </summary>
    Private Function AngleBetween(ByVal cVec1 As ICApiIronCAD.IZMathVector, ByVal cVec2 As ICApiIronCAD.IZMathVector) As Double

        'return angle between 2 vectors
        If (Not IsZeroWithinTolerance(cVec1.Length) And Not IsZeroWithinTolerance(cVec2.Length)) Then
            Dim dblDot As Double = Math.Round(cVec2.Dot(cVec1) / (cVec2.Length * cVec1.Length), 5)
            If (dblDot > 1 Or dblDot < -1) Then
                Return 0
            Else
                Return Math.Acos(dblDot) * (180 / Math.PI)
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Treats any magnitude below 0.00001 as zero.
    ''' </summary>
    Private Function IsZeroWithinTolerance(ByRef Value As Double) As Boolean
        Const dTol As Double = 0.00001
        Return Math.Abs(Value) < dTol
    End Function

    ''' <summary>
    ''' Builds the red, semi-transparent preview box inside the container: a tiny extruded circle
    ''' whose size box is then set to a width of 20 mm and the stored height and length. It is named
    ''' "RailingsPreview", placed with the current frame and made the only selection. Errors leave
    ''' no preview.
    ''' </summary>
    Private Sub CreatePreviewPart()
        'get generic profile and create the part
        Try
            Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
            ' The preview width is 20 millimetres, converted to system units whatever the page
            ' unit is.
            Dim dblTiny As Double = cIPROUnits.ConvertUnits(Nothing, 20, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            Dim dblLn As Double = cIPROUnits.ConvertUnits(Nothing, m_dblLength, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            Dim dblH As Double = cIPROUnits.ConvertUnits(Nothing, m_dblHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
            Dim cProfile As ICApiIronCAD.IZProfile = Me.m_cIZAssRailings.CreateProfile
            Dim ctr(1) As Double
            Dim ctr1(1) As Double
            Dim ctr2(1) As Double
            Dim ctr3(1) As Double
            ctr(0) = 0
            ctr(1) = 0

            ctr1(0) = 0.0001
            ctr1(1) = 0

            ' The circle and extrusion only seed a solid; the size-box settings below give it its
            ' real dimensions.
            cProfile.CreateCircle(ctr, 0.0001, ICApiIronCAD.eZArcType.Z_ARC_CIRCLE)

            Dim cIZPartPreview As ICApiIronCAD.IZPart = Me.m_cIZAssRailings.CreatePart
            Dim cFeatureMgr As ICApiIronCAD.IZPartFeatureMgr = cIZPartPreview
            cFeatureMgr.CreateExtrudeFeature(ICApiIronCAD.eZOperationType.Z_UNITE, False, 0.0001, 0, 0, cProfile, ICApiIronCAD.eZFeatureProfileRelType.Z_FEATURE_PROFILE_ABSORB)


            Dim cSBox As ICApiIronCAD.IZSizeBox = cIZPartPreview

            ' Each dimension is resized from the opposite handle, so changing the length keeps the
            ' railing start fixed.
            cSBox.HeightResizeBehavior = ICApiIronCAD.eZResizeBehaviorType.Z_RESIZE_FROM_OPPOSITE_HANDLE
            cSBox.LengthResizeBehavior = ICApiIronCAD.eZResizeBehaviorType.Z_RESIZE_FROM_OPPOSITE_HANDLE
            cSBox.WidthResizeBehavior = ICApiIronCAD.eZResizeBehaviorType.Z_RESIZE_FROM_OPPOSITE_HANDLE
            cSBox.SetDisplayHandle(True, False, False, True)

            cSBox.ResizeAspectLock = ICApiIronCAD.eZResizeAspectLockType.Z_RESIZE_LOCK_NONE

            cSBox.Width = dblTiny
            cSBox.Height = dblH
            cSBox.Length = dblLn


            'setting the preview part color
            Dim cSfinish As ICApiIronCAD.IZSurfaceFinish = cIZPartPreview.SurfaceFinish
            cSfinish.Color = RGB(255, 0, 0)
            cSfinish.Transparency = 0.2
            Me.m_cIZPartPreview = cIZPartPreview
            ' DropHook finds the preview again by this exact name.
            Me.m_cIZPartPreview.Name = "RailingsPreview"

            Dim cISceneElem As ICApiIronCAD.IZSceneElement = Me.m_cIZPartPreview
            ' The preview takes the stored frame, so an edited railing's preview sits where the
            ' railing was built.
            cISceneElem.SetPositionTransform(Me.m_cIZMtrxPart)

            Dim cUtil As ICApiIronCAD.IZMathUtility = m_cIZBaseApp
            Dim cSelectionManagerPrev As ICApiIronCAD.IZSelectionMgr = m_cIZSceneDoc.SelectionMgr
            cSelectionManagerPrev.RemoveAllFromSelection()
            cSelectionManagerPrev.AddElementToSelection(Me.m_cIZPartPreview, True)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds or replaces the prebuilt railing assembly. The TriBall is switched off while elements
    ''' are swapped, a changed model replaces the old assembly, and a new assembly is created and
    ''' then the preview and container are deleted. Afterwards the TriBall is moved onto the
    ''' assembly, the settings are saved and fastener holes are optionally added.
    ''' </summary>
    Public Sub PlaceRailingAss(ByVal bApplyHoles As Boolean)
        'place the railing assembly on the faces selected

        Dim bTriballOn As Boolean = Me.m_cIZSceneDoc.IsTriballActive
        ' The TriBall is deactivated so it is not attached to an element that is about to be
        ' removed.
        If bTriballOn Then
            'Disable Triball
            Me.m_cIZSceneDoc.ActivateTriball(False, Nothing)
        End If

        ' m_strPreviousRailing is shared with the post-based path; here it tracks the assembly
        ' model name.
        If m_strPreviousRailing <> "" Then
            If m_strPreviousRailing <> m_strModelAssRailingName Then
                'remove previous railing assembly
                If Not (m_cIZRailingAssElement Is Nothing) Then
                    Try
                        m_cIZRailingAssElement.RemoveEx(False)
                    Catch ex As Exception
                    End Try
                End If
                m_cIZRailingAssElement = Nothing
            End If
        End If
        m_strPreviousRailing = m_strModelAssRailingName
        ' The preview and the dropped container are removed only when a new assembly was created,
        ' since the assembly is loaded at the top level and no longer needs them.
        If m_cIZRailingAssElement Is Nothing Then
            Me.CreateAssRailing()
            'DELETE PREVIEW
            DeletePreviewElement()
        End If
        ' The TriBall is reactivated on the new assembly so the user can keep moving it.
        If bTriballOn Then
            'Enable Triball
            Dim cIZArray As New ICApiIronCAD.ZArray
            cIZArray.AddElement(Me.m_cIZRailingAssElement)
            ' activate triball
            m_cIZSceneDoc.ActivateTriball(True, cIZArray)
        End If
        Me.SaveAssRailingAttributes()

        ' Holes are created on the assembly's tree shape only when the caller asks for them.
        If bApplyHoles Then
            Dim cTestPart = Utils.XformIZElementToTShape(Me.m_objPage, Me.m_cIZRailingAssElement)

            Dim cPlacementTest As New Fasteners.Placement
            cPlacementTest.CreateFastenersHolesOnTShape(cTestPart, True)

        End If
    End Sub

    ''' <summary>
    ''' Loads the assembly model as a child of the scene's top element, not of the container, so it
    ''' survives DeletePreviewElement. It returns True only when the file exists and loading
    ''' succeeds.
    ''' </summary>
    Private Function InsertAssRailing() As Boolean

        Dim cIZBaseAppSetups As ICApiIronCAD.IZBaseAppSetups = m_cIZBaseApp
        cIZBaseAppSetups.SilentMode = True
        Dim sFolder As String = Utils.GetStairsAssRailingsFolder()
        Dim sFilePath As String = sFolder & m_strModelAssRailingName & ".ics"
        If File.Exists(sFilePath) Then
            Try
                Dim cIPROAssembly As ICApiIronCAD.IZAssembly = m_cIZSceneDoc.GetTopElement()
                Dim cIZElement As ICApiIronCAD.IZElement = cIPROAssembly.AddChildFromExternalFile(sFilePath, False)
                Me.m_cIZRailingAssElement = cIZElement
                Return True
            Catch ex As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' Loads the assembly and sets its Height, Length and Angle parameters. It fills the dialog
    ''' grid, derives the frame from the preview turned by the slope, and positions the assembly
    ''' with that frame, mirrored when requested. It must run while the preview still exists,
    ''' because its position is taken from the preview.
    ''' </summary>
    Private Function CreateAssRailing() As Boolean
        If Me.InsertAssRailing Then
            Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = m_cIZRailingAssElement

            Try
                Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterRail As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Height")
                If Not (cIZParameterRail Is Nothing) Then
                    Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, m_dblHeight, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParameterRail.Value = dblVal
                End If
            Catch ex As Exception
            End Try
            Try
                Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterRailLength As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Length")
                If Not (cIZParameterRailLength Is Nothing) Then
                    Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, m_dblLength, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParameterRailLength.Value = dblVal
                End If
            Catch ex As Exception
            End Try

            Try
                Dim cIZParameterNr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
                Dim cIZParameterRailLength As ICApiIronCAD.IZParameter = cIZParameterNr.GetParameterByName("Angle")
                If Not (cIZParameterRailLength Is Nothing) Then
                    ' The slope is converted from page angle units to system angle units, unlike
                    ' the Angle parameters of the post-based pieces, which are written in radians
                    ' directly.
                    Dim dblVal As Object = cIPROUnits.ConvertUnits(Nothing, m_dblAngZ, IPROUnits.ICUnit.UNIT_PAGEANGLEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_ANGLE_UNITS)
                    cIZParameterRailLength.Value = dblVal
                End If
            Catch ex As Exception
            End Try

            ' The grid is filled before positioning; m_cGridParam must already be set by the
            ' dialog setup.
            Me.PopulateGridAssRailingParameter()

            Try
                If Not (m_cIZPartPreview Is Nothing) Then
                    'rotate about the preview Y axis
                    Dim cIZSceneElementPreview As ICApiIronCAD.IZSceneElement = Me.m_cIZPartPreview
                    Dim cIZMtrxPr As ICApiIronCAD.IZMathMatrix = cIZSceneElementPreview.GetTransformToGlobal

                    Dim cIZMathVectorY As ICApiIronCAD.ZMathVector = New ICApiIronCAD.ZMathVector
                    cIZMathVectorY.SetPosition(0, 1, 0)
                    cIZMathVectorY.TransformBy(cIZMtrxPr)

                    Dim cIZMathPoint As ICApiIronCAD.ZMathPoint = New ICApiIronCAD.ZMathPoint
                    cIZMtrxPr.GetTranslation(cIZMathPoint.X, cIZMathPoint.Y, cIZMathPoint.Z)
                    Dim cIZMathUtility0 As ICApiIronCAD.IZMathUtility = m_cIZBaseApp
                    ' The preview's global frame is rotated about its own Y axis through its
                    ' origin by the slope, giving the upright frame that becomes m_cIZMtrxPart.
                    Dim cIZMathMtrx1 As ICApiIronCAD.IZMathMatrix = cIZMathUtility0.CreateRotationMathMatrixAboutAxis(Me.m_dblAngZ * Math.PI / 180, cIZMathPoint, cIZMathVectorY)
                    Dim dAngRot As Double
                    cIZMathMtrx1.GetRotationAngleAxis(dAngRot, cIZMathVectorY)
                    cIZMtrxPr.MultiplyBy(cIZMathMtrx1)

                    Me.m_cIZMtrxPart = cIZMtrxPr.Copy
                Else
                End If
            Catch ex As Exception
                MessageBox.Show("C2   " & ex.Message)
            End Try

            ' The assembly's position is the frame, mirrored about the ZX plane when the flag is
            ' set, matching what MirrorAssemblyRailing applies.
            Dim cIZMtr As ICApiIronCAD.IZMathMatrix
            'update rail transform
            cIZMtr = Me.m_cIZMtrxPart.Copy
            If m_bMirrored Then
                cIZMtr.MirrorAboutZXPlane()
            End If
            cIZSceneElement.SetPositionTransform(cIZMtr)
            m_objPage.update
        End If
    End Function

    ''' <summary>
    ''' Lists the assembly's editable parameters in the grid: name, current value and notes. Height,
    ''' Length and Angle are left out (case-insensitive) because the dialog sets them separately,
    ''' and so is any parameter driven by an expression.
    ''' </summary>
    Public Sub PopulateGridAssRailingParameter()

        Dim cIZRailingAssSceneElement As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingAssElement
        Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)

        Try

            Dim cIZBaseAppOptions As ICApiIronCAD.IZBaseAppOptions
            'Determine how many digits after the comma will be shown
            cIZBaseAppOptions = Me.m_cIZBaseApp
            Dim iPrecision As Integer = cIZBaseAppOptions.General.DialogPrecision

            Me.m_cGridParam.Rows.Clear()

            Dim cIZParameterMgr As ICApiIronCAD.IZParameterMgr = cIZRailingAssSceneElement.ParameterMgr
            Dim iPos As Integer = 1
            For i As Integer = 0 To cIZParameterMgr.Count - 1
                Dim cIZParameter As ICApiIronCAD.IZParameter = cIZParameterMgr.GetParameter(i)
                ' ToLower makes the exclusion match "Height", "HEIGHT" and so on.
                If cIZParameter.Name.ToLower <> "height" And cIZParameter.Name.ToLower <> "length" And cIZParameter.Name.ToLower <> "angle" Then
                    If cIZParameter.Expression = "" Then
                        ' A row is added only when iPos reaches the current row count, so the code
                        ' works whether or not the grid keeps a trailing new-row entry.
                        If iPos >= Me.m_cGridParam.Rows.Count Then
                            Me.m_cGridParam.Rows.Add(1)
                        End If
                        If cIZParameter.Type = ICApiIronCAD.eZParamType.Z_PARAMETER_TYPE_LENGTH Then
                            Dim val As Double = cIPROUnits.ConvertUnits(Nothing, cIZParameter.Value, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
                            ' Length values are shown in page units, rounded to the dialog
                            ' precision with a dot as decimal separator; for example 12.3456 at
                            ' precision 2 shows "12.35". The row Tag holds the same text.
                            Me.m_cGridParam.Rows(iPos - 1).Cells(1).Value = Math.Round(val, iPrecision).ToString.Replace(",", ".")
                            Me.m_cGridParam.Rows(iPos - 1).Tag = Math.Round(val, iPrecision).ToString.Replace(",", ".")
                        ElseIf cIZParameter.Type = ICApiIronCAD.eZParamType.Z_PARAMETER_TYPE_SCALAR Then
                            ' Scalar parameters are shown as whole numbers; CInt rounds halves to
                            ' even.
                            Dim val As Integer = CInt(cIZParameter.Value)
                            Me.m_cGridParam.Rows(iPos - 1).Cells(1).Value = val.ToString
                            Me.m_cGridParam.Rows(iPos - 1).Tag = val
                        End If
                        Me.m_cGridParam.Rows(iPos - 1).Cells(0).Value = cIZParameter.Name
                        Me.m_cGridParam.Rows(iPos - 1).Cells(0).Style.BackColor = Color.Gainsboro
                        Me.m_cGridParam.Rows(iPos - 1).Cells(1).Style.BackColor = Color.WhiteSmoke
                        Me.m_cGridParam.Rows(iPos - 1).Cells(2).Value = cIZParameter.Notes

                        Me.m_cGridParam.Rows(iPos - 1).Cells(0).ToolTipText = cIZParameter.Notes
                        Me.m_cGridParam.Rows(iPos - 1).Cells(1).ToolTipText = cIZParameter.Notes
                        iPos += 1
                    End If
                End If
            Next
            Me.m_cGridParam.ClearSelection()
            Me.m_cGridParam.Refresh()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one assembly parameter by name and returns True when the parameter exists.
    ''' Length-type values are converted from page to system units. Any other type is rounded with
    ''' Convert.ToInt32, which rounds halves to even: 2.5 becomes 2 and 3.5 becomes 4. A missing
    ''' parameter or an error returns without a value.
    ''' </summary>
    Public Function SetRailingAssemblyParameter(ByVal strParName As String, ByVal dValue As Double)
        Try
            Dim cIPROUnits As New IPROUnits(m_cIZSceneDoc)
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingAssElement
            Dim cIZParameterMgr As ICApiIronCAD.IZParameterMgr = cIZSceneElement.ParameterMgr
            Dim cIZParameter As ICApiIronCAD.IZParameter = cIZParameterMgr.GetParameterByName(strParName)
            If Not (cIZParameter Is Nothing) Then
                If cIZParameter.Type = ICApiIronCAD.eZParamType.Z_PARAMETER_TYPE_LENGTH Then
                    Dim val As Object = cIPROUnits.ConvertUnits(Nothing, dValue, IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_SYSTEM_LENGTH_UNITS)
                    cIZParameter.Value = val
                Else
                    cIZParameter.Value = Convert.ToInt32(dValue)
                End If
                Me.m_cIZSceneDoc.Update()
                Me.m_cIZSceneDoc.Redraw()
                Return True
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Stores the mirror state and re-positions the assembly from the unmirrored frame, mirrored
    ''' about the ZX plane only when bState is True, so toggling back restores the original
    ''' position.
    ''' </summary>
    Public Function MirrorAssemblyRailing(ByVal bState As Boolean)
        Try
            Me.m_bMirrored = bState

            Dim cIZMtr As ICApiIronCAD.IZMathMatrix
            'update rail transform
            cIZMtr = Me.m_cIZMtrxPart.Copy
            If m_bMirrored Then
                cIZMtr.MirrorAboutZXPlane()
            End If
            Dim cIZSceneElement As ICApiIronCAD.IZSceneElement = Me.m_cIZRailingAssElement
            cIZSceneElement.SetPositionTransform(cIZMtr)

            Me.m_cIZSceneDoc.Update()
            Me.m_cIZSceneDoc.Redraw()
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Makes the assembly railing call this add-on again. It adds or reuses the shape's
    ''' UI-behaviour component and routes drop, double-click, pre-update and post-update to the
    ''' add-on. Update is left at the default and moving is blocked. The add-on component's class id
    ''' is set to this class.
    ''' </summary>
    Private Sub SetAssemblyRailingBehavior()
        'set update behavior
        Dim cTestPart = Utils.XformIZElementToTShape(Me.m_objPage, Me.m_cIZRailingAssElement)
        Dim cTestInstanceShape = cTestPart.instanceshape
        'set drop event
        Dim cTreeBehaviorPublicUtility As Object
        If cTestInstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            cTreeBehaviorPublicUtility = cTestInstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Add
        Else
            cTreeBehaviorPublicUtility = cTestInstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        cTreeBehaviorPublicUtility.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triDropEvent).Value = IronCADCOMInterop.EyeEventActions.triExecuteAddOn
        cTreeBehaviorPublicUtility.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triDoubleClickEvent).Value = IronCADCOMInterop.EyeEventActions.triExecuteAddOn
        cTreeBehaviorPublicUtility.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triPreUpdateEvent).Value = IronCADCOMInterop.EyeEventActions.triExecuteAddOn
        cTreeBehaviorPublicUtility.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triUpdateEvent).Value = IronCADCOMInterop.EyeEventActions.triDefault
        cTreeBehaviorPublicUtility.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triPostUpdateEvent).Value = IronCADCOMInterop.EyeEventActions.triExecuteAddOn
        cTreeBehaviorPublicUtility.Variable(IronCADCOMInterop.EyeBehaviorComponentVariables.triMoveControl).Value = IronCADCOMInterop.EyeMoveBehaviorTypes.triNoMove
        'set addon events
        Dim cTreeAddOnPopulateVariablesState As Object
        If cTestInstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triAddOn).Count = 0 Then
            cTreeAddOnPopulateVariablesState = cTestInstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triAddOn).Add
        Else
            cTreeAddOnPopulateVariablesState = cTestInstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triAddOn).Item(1)
        End If
        ' The class id matches this class's Guid attribute, so the assembly's events reach
        ' DropHook and DblClick here.
        cTreeAddOnPopulateVariablesState.Variable(IronCADCOMInterop.EyeAddOnComponentVariables.triClassID).Value = "{DAFF5B5F-66F2-4269-AE3C-0570FE9D7F53}"
    End Sub


#End Region

End Class
