' Shared helpers for an add-on that drives the CAD host through late-bound COM objects and the
' typed ICApiIronCAD and ICAOCommon wrappers. Registry getters read settings and folders from the
' application key, and GetLibrarySubFolder backs the library folder getters. Shape helpers edit
' the first component of a given type, and the steel classifiers all test slot 1 of the first
' variable component. Shape-to-element conversion goes from shape to tree shape, then to the tree
' shape's ID, then to the element. The selection-based converters briefly change the selection or
' the shape's name and then restore them. No fields are kept; state lives in the registry and the
' open document.
Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32
Imports IronCADCOMInterop
Imports interop
Module Utils

    ''' <summary>
    ''' Result of GetColinearStatus. 0 means the vectors are not parallel or one of them has zero
    ''' length. 1 means they point the same way and 2 means they point opposite ways. Both are
    ''' judged within a 0.0001 tolerance on the cosine of the angle.
    ''' </summary>
    Enum ICColinearStatus
        ICColinearStatus_NotColinear = 0
        ICColinearStatus_SameDirection = 1
        ICColinearStatus_OppositeDirection = 2
    End Enum
    ''' <summary>
    ''' Applies the Language value of the application key as the current thread's UI culture, so
    ''' resource lookups on this thread follow it. The formatting culture (CurrentCulture) is not
    ''' touched. Any failure, such as a culture name CultureInfo does not recognise, is swallowed
    ''' and the culture stays as it was.
    ''' </summary>
    Public Sub setActiveLanguage()
        Dim strLanguage As String = ""
        Try
            ' VB does not treat the backslash as an escape, so these key paths contain doubled and
            ' trailing separators. RegistryKey normalises repeated separators, so this reaches the
            ' same key that GetAppFolder opens level by level.
            Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\")
            If appRegKey IsNot Nothing Then
                ' Retrieve name value (directory of active laguages) 
                strLanguage = appRegKey.GetValue("Language")
            End If
            ' A missing value comes back as Nothing, and VB string comparison treats Nothing like
            ' the empty string. An absent Language therefore leaves the culture untouched instead
            ' of building the invariant culture from an empty name.
            If strLanguage <> "" Then
                Dim culture As New System.Globalization.CultureInfo(strLanguage)
                Thread.CurrentThread.CurrentUICulture = culture
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns PrefsDir with any %APPDATA% token replaced by the current user's roaming
    ''' application-data folder. Returns the empty string when the key is missing. GetValue's
    ''' default of "" keeps Contains from failing when the value is absent.
    ''' </summary>
    Public Function GetPrefsFolder() As String

        Dim appKey As Microsoft.Win32.RegistryKey, strPrefsDir As String = ""
        appKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\")
        If Not appKey Is Nothing Then
            strPrefsDir = appKey.GetValue("PrefsDir", "")
            If strPrefsDir.Contains("%APPDATA%") Then
                Dim strAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                strPrefsDir = strPrefsDir.Replace("%APPDATA%", strAppData)
            End If
        End If

        Return strPrefsDir
    End Function
    ''' <summary>
    ''' True only when the NameVersion value under HKEY_LOCAL_MACHINE ends with "PL". A missing key
    ''' leaves the flag False directly. A missing value makes EndsWith run on Nothing and throw,
    ''' which the Catch swallows, so the result is again False.
    ''' </summary>
    Public Function IsICNormalia() As Boolean
        Dim bIsNormalia As Boolean = False
        Try
            Dim appKey As Microsoft.Win32.RegistryKey, strNameVersion As String = ""
            appKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\\Prirevo\\IronPROXT\\")
            If Not appKey Is Nothing Then
                strNameVersion = appKey.GetValue("NameVersion")
                If strNameVersion.EndsWith("PL") Then
                    bIsNormalia = True
                    Exit Try
                End If
            End If
        Catch ex As Exception
            ' do nothing
        End Try

        Return bIsNormalia
    End Function
    ''' <summary>
    ''' Same lookup as IsICNormalia, but with the suffix "ICM". Both read the machine-wide key,
    ''' unlike the other getters here, which read the current user's key. One string cannot end in
    ''' both suffixes, so at most one of the two checks is True.
    ''' </summary>
    Public Function IsICMechanical() As Boolean
        Dim bIsMechanical As Boolean = False
        Try
            Dim appKey As Microsoft.Win32.RegistryKey, strNameVersion As String = ""
            appKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\\Prirevo\\IronPROXT\\")
            If Not appKey Is Nothing Then
                strNameVersion = appKey.GetValue("NameVersion")
                If strNameVersion.EndsWith("ICM") Then
                    bIsMechanical = True
                    Exit Try
                End If
            End If
        Catch ex As Exception
            ' do nothing
        End Try

        Return bIsMechanical
    End Function
    ''' <summary>
    ''' Opens Software, then each of the two subkeys in turn, and returns ApplDir. Any missing level
    ''' or value gives Nothing rather than the empty string. Callers that concatenate the result,
    ''' such as SetSurfaceFinish, then get a path that starts at "\Images\".
    ''' </summary>
    Public Function GetAppFolder() As String
        Dim appKey As Microsoft.Win32.RegistryKey, strAppDir As String = Nothing

        appKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software")
        If Not appKey Is Nothing Then
            appKey = appKey.OpenSubKey("Prirevo")
            If Not appKey Is Nothing Then
                appKey = appKey.OpenSubKey("IronPROXT")
                If Not appKey Is Nothing Then
                    strAppDir = appKey.GetValue("ApplDir")
                End If
            End If
        End If

        Return strAppDir

    End Function
    ''' <summary>
    ''' Returns NormeDir with a trailing backslash added when it lacks one, so GetLibraryDataFolder
    ''' can append a name directly; "Norme" becomes "Norme\". An empty value is returned unchanged
    ''' and an absent one comes back as Nothing. A missing key gives the empty string.
    ''' </summary>
    Public Function GetNormeFolder() As String
        Dim appKey As Microsoft.Win32.RegistryKey, strNormeDir As String = ""
        appKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\")
        If Not appKey Is Nothing Then
            strNormeDir = appKey.GetValue("NormeDir")
            If strNormeDir <> "" Then
                If Not strNormeDir.EndsWith("\") Then
                    strNormeDir = strNormeDir & "\"
                End If
            End If
        End If

        Return strNormeDir
    End Function

    Public Function GetMaterialFolder() As String
        Dim appKey As Microsoft.Win32.RegistryKey, strMaterialDir As String = ""
        appKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\")
        If Not appKey Is Nothing Then
            strMaterialDir = appKey.GetValue("MaterialDir")
        End If

        Return strMaterialDir
    End Function

    ''' <summary>
    ''' Builds a data folder from the norme folder plus the Profil subkey's "Norme Dir#&lt;id&gt;"
    ''' value. For iIDNorma = 3 the value name is "Norme Dir#3"; with NormeDir "N" and that value
    ''' "Din" the result is "N\Din". When the Profil key or the value is missing the result is the
    ''' empty string. No trailing separator is added to the combined path.
    ''' </summary>
    Public Function GetLibraryDataFolder(ByVal iIDNorma As Integer) As String
        Dim strNorme As String = GetNormeFolder()
        Dim strItemData As String = ""
        Dim strNormeName As String = Nothing

        Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\")
        If appRegKey IsNot Nothing Then
            strNormeName = appRegKey.GetValue("Norme Dir#" & iIDNorma)
            If strNormeName <> "" Then
                strItemData = strNorme & strNormeName
            Else
            End If
        Else
        End If

        Return strItemData
    End Function
    ''' <summary>
    ''' Returns the Profil subkey's "Data#&lt;id&gt;" value exactly as stored; family 12 reads
    ''' "Data#12". A missing key gives the empty string, but a missing value gives Nothing, because
    ''' the GetValue result is copied straight through.
    ''' </summary>
    Public Function GetLibraryCompFolder(ByVal iIDFamily As Integer) As String

        Dim strItem As String = ""
        Dim strDataItem As String = ""

        Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\")
        If appRegKey IsNot Nothing Then
            strDataItem = appRegKey.GetValue("Data#" & iIDFamily)
            strItem = strDataItem
        Else
        End If

        Return strItem
    End Function


    ''' <summary>
    ''' Same pattern as GetLibraryCompFolder, for the "File INI#&lt;id&gt;" value, with the same
    ''' empty-versus-Nothing results.
    ''' </summary>
    Public Function GetLibraryINIFile(ByVal iIDFamily As Integer) As String

        Dim strItem As String = ""
        Dim strDataItem As String = ""

        Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\")
        If appRegKey IsNot Nothing Then
            strDataItem = appRegKey.GetValue("File INI#" & iIDFamily)
            strItem = strDataItem
        Else
        End If

        Return strItem
    End Function

    ''' <summary>
    ''' Writes length, width and height into the shape's first sizebox component. It then sets all
    ''' three hide-handle flags to 1, turns the sizebox display off and links the length handle to
    ''' the width. The shape must already carry a sizebox component for Item(1). The sizes are
    ''' written without unit conversion.
    ''' </summary>
    Public Sub InitializeSizebox(ByVal shape As Object, ByVal lung As Double, ByVal Width As Double, ByVal alt As Double)
        Dim sbComp As Object


        sbComp = shape.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
        sbComp.Variable(EyeSizeboxComponentVariables.triLength).Value = lung
        sbComp.Variable(EyeSizeboxComponentVariables.triWidth).Value = Width
        sbComp.Variable(EyeSizeboxComponentVariables.triHeight).Value = alt
        sbComp.Variable(EyeSizeboxComponentVariables.triHideLengthHandles).Value = 1
        sbComp.Variable(EyeSizeboxComponentVariables.triHideWidthHandles).Value = 1
        sbComp.Variable(EyeSizeboxComponentVariables.triHideHeightHandles).Value = 1
        sbComp.Variable(EyeSizeboxComponentVariables.triDisplayType).Value = EyeSizeboxDisplayTypes.triNoDisplay
        sbComp.Variable(EyeSizeboxComponentVariables.triLinkHandles).Value = EyeSizeboxLinkHandles.triLinkLengthToWidth

    End Sub
    ''' <summary>
    ''' Sets the rotation values on the anchor component. GetShapeRotation and SetShapeRotation work
    ''' on the position component instead, so values written here are not the ones GetShapeRotation
    ''' reads back.
    ''' </summary>
    Public Sub SetShapeAnchorRotation(ByVal shape As Object, ByVal RotX As Double, ByVal RotY As Double, ByVal RotZ As Double, ByVal RotAngle As Double)
        Dim PosComp As Object

        PosComp = shape.Components(EyeShapeComponentTypes.triAnchor).Item(1)
        PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotX).Value = RotX
        PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotY).Value = RotY
        PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotZ).Value = RotZ
        PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Value = RotAngle

    End Sub
    ''' <summary>
    ''' Each position and anchor helper below takes the first component of its type through Item(1),
    ''' so the shape must already carry that component. Values are written as given, without unit
    ''' conversion.
    ''' </summary>
    Public Sub SetShapePosition(ByVal shape As Object, ByVal X As Double, ByVal y As Double, ByVal z As Double)
        Dim PosComp As Object

        PosComp = shape.Components(EyeShapeComponentTypes.triPosition).Item(1)
        PosComp.Variable(EyePositionAndAnchorComponentVariables.triX).Value = X
        PosComp.Variable(EyePositionAndAnchorComponentVariables.triY).Value = y
        PosComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Value = z

    End Sub
    ''' <summary>
    ''' Returns the position through the ByRef arguments; each late-bound Value is converted to
    ''' Double on assignment.
    ''' </summary>
    Public Sub GetShapePosition(ByVal shape As Object, ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        Dim PosComp As Object

        PosComp = shape.Components(EyeShapeComponentTypes.triPosition).Item(1)
        X = PosComp.Variable(EyePositionAndAnchorComponentVariables.triX).Value
        Y = PosComp.Variable(EyePositionAndAnchorComponentVariables.triY).Value
        Z = PosComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Value

    End Sub
    ''' <summary>
    ''' Reads the rotation values from the position component, the same component that
    ''' SetShapeRotation writes.
    ''' </summary>
    Public Sub GetShapeRotation(ByVal shape As Object, ByRef RotX As Double, ByRef RotY As Double, ByRef RotZ As Double, ByRef RotAngle As Double)
        Dim PosComp As Object

        PosComp = shape.Components(EyeShapeComponentTypes.triPosition).Item(1)
        RotX = PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotX).Value
        RotY = PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotY).Value
        RotZ = PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotZ).Value
        RotAngle = PosComp.Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Value

    End Sub
    Public Sub SetShapeRotation(ByVal shape As Object, ByVal RotX As Double, ByVal RotY As Double, ByVal RotZ As Double, ByVal RotAngle As Double)
        Dim posComp As Object

        posComp = shape.Components(EyeShapeComponentTypes.triPosition).Item(1)
        posComp.Variable(EyePositionAndAnchorComponentVariables.triRotX).Value = RotX
        posComp.Variable(EyePositionAndAnchorComponentVariables.triRotY).Value = RotY
        posComp.Variable(EyePositionAndAnchorComponentVariables.triRotZ).Value = RotZ
        posComp.Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Value = RotAngle
    End Sub

    ''' <summary>
    ''' Writes the anchor's X, Y and Z together. The single-axis setters below change one coordinate
    ''' and leave the other two as they are.
    ''' </summary>
    Public Sub SetShapeAnchorPosition(ByVal shape As Object, ByVal X As Double, ByVal y As Double, ByVal z As Double)
        Dim anchComp As Object

        anchComp = shape.Components(EyeShapeComponentTypes.triAnchor).Item(1)
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triX).Value = X
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triY).Value = y
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Value = z

    End Sub

    Public Sub SetShapeAnchorPositionX(ByVal shape As Object, ByVal x As Double)
        Dim anchComp As Object

        anchComp = shape.Components(EyeShapeComponentTypes.triAnchor).Item(1)
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triX).Value = x

    End Sub

    Public Sub SetShapeAnchorPositionY(ByVal shape As Object, ByVal y As Double)
        Dim anchComp As Object

        anchComp = shape.Components(EyeShapeComponentTypes.triAnchor).Item(1)
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triY).Value = y

    End Sub

    Public Sub SetShapeAnchorPositionZ(ByVal shape As Object, ByVal z As Double)
        Dim anchComp As Object

        anchComp = shape.Components(EyeShapeComponentTypes.triAnchor).Item(1)
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Value = z

    End Sub

    ''' <summary>
    ''' Reads the anchor's coordinates into the ByRef arguments, matching what
    ''' SetShapeAnchorPosition writes.
    ''' </summary>
    Public Sub GetShapeAnchorPosition(ByVal shape As Object, ByRef X As Double, ByRef y As Double, ByRef z As Double)
        Dim anchComp As Object

        anchComp = shape.Components(EyeShapeComponentTypes.triAnchor).Item(1)
        X = anchComp.Variable(EyePositionAndAnchorComponentVariables.triX).Value
        y = anchComp.Variable(EyePositionAndAnchorComponentVariables.triY).Value
        z = anchComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Value

    End Sub
    ''' <summary>
    ''' Locks X, Y and all four rotation values of the position component. The Z lock is set to
    ''' False explicitly, so Z ends up unlocked even if it was locked before.
    ''' ClearShapeExpressionPosition, reached through UnlockPosition, clears every one of these
    ''' locks again.
    ''' </summary>
    Public Sub SetLockPosition(ByVal shape As Object)
        Dim anchComp As Object

        anchComp = shape.Components(EyeShapeComponentTypes.triPosition).Item(1)
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triX).Lock = True
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triY).Lock = True
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotX).Lock = True
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotY).Lock = True
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotZ).Lock = True
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Lock = True
    End Sub

    'Funzione che trasforma i millimetri in centimetri
    Public Function PageUnitsToCent(ByVal objPage As Object, ByVal dblValue As Double) As Double
        ' Converts with ICAOCommon.UnitUtils from unit code 7 to unit code 2 for the given page.
        ' Code 7 is also the target of ConvertMMtoScene, InchesToPageUnits and ConvertToSceneUnit,
        ' and the source of ConvertFromPageUnitToUnit.
        Dim cUnitsUtils As New ICAOCommon.UnitUtils
        Dim x As Double

        x = cUnitsUtils.ConvertUnits(objPage, dblValue, 7, 2)
        PageUnitsToCent = x
        cUnitsUtils = Nothing

    End Function
    ''' <summary>
    ''' Converts from unit code 4 to unit code 7, the same target code that ConvertMMtoScene and
    ''' ConvertToSceneUnit use.
    ''' </summary>
    Public Function InchesToPageUnits(ByVal objPage As Object, ByVal dblValue As Double) As Double
        Dim cUnitsUtils As New ICAOCommon.UnitUtils, dblTmp As Double

        dblTmp = cUnitsUtils.ConvertUnits(objPage, dblValue, 4, 7)
        InchesToPageUnits = dblTmp
    End Function

    'Funzione che resetta le propriet del finish
    Public Sub ResetSurfaceFinish(ByVal objShape As Object)
        ' Hands the shape to an ICSurfaceFinish wrapper and lets AssignDefaults reset its finish
        ' properties.
        Dim cICSurfaceFinish As New ICAOCommon.ICSurfaceFinish

        cICSurfaceFinish.Shape = objShape
        cICSurfaceFinish.AssignDefaults()
        cICSurfaceFinish = Nothing

    End Sub

    ''' <summary>
    ''' Returns the smaller root O of O² − 2A·O + (B/2)² = 0, divided by B, where A = (L² + H²)/(2H)
    ''' and B = √(L² + H²). For H = 1 and L = 1: A = 1, B ≈ 1.4142, O = (2 − √2)/2 ≈ 0.2929, and the
    ''' ratio is ≈ 0.2071. The discriminant 4A² − B² equals B²·L²/H², so it is never negative for a
    ''' nonzero height. A zero height divides by zero in A.
    ''' </summary>
    Public Function GetEllipticalRatio(ByVal dblHeight As Double, ByVal dblLength As Double) As Double

        'Calculating axis
        Dim dblA As Double
        Dim dblB As Double

        Dim dblOpa As Double
        Dim dblOpb As Double
        Dim dblOpc As Double
        Dim dblOX2 As Double

        Dim dblO As Double
        Dim dblEllipticalRatio As Double

        dblA = (((dblLength ^ 2) + (dblHeight ^ 2)) / (2 * dblHeight))
        dblB = (((dblHeight ^ 2) + (dblLength ^ 2)) ^ 0.5)

        'X2 der Op = 0 per trovare O
        dblOpa = 1
        ' Coefficients of the quadratic: a = 1, b = −2A, c = (B/2)².
        dblOpb = -2 * dblA
        dblOpc = (dblB / 2) ^ 2
        ' Takes the minus branch of the quadratic formula, which gives the smaller of the two
        ' roots.
        dblOX2 = ((-dblOpb) - (((dblOpb ^ 2 - (4 * dblOpa * dblOpc)) ^ 0.5))) / (2 * dblOpa)

        'Ore Rapporto lunghezza / altezza (X Y)
        dblO = dblOX2
        dblEllipticalRatio = dblO / dblB
        GetEllipticalRatio = dblEllipticalRatio

    End Function

    ''' <summary>
    ''' Finds the document element whose ID equals the tree shape's tsid. The document is cast to
    ''' IZSceneDoc and then to IZSceneDocUtility, and GetElementById does the lookup. Any failure is
    ''' swallowed and Nothing is returned; this covers a cast the document does not support and an
    ''' object without tsid.
    ''' </summary>
    Public Function XFormTShapeToIZElement(ByVal cIZDoc As ICApiIronCAD.IZDoc, ByVal objTShape As Object) As ICApiIronCAD.IZElement
        Dim cIZElem As ICApiIronCAD.IZElement = Nothing

        Try
            Dim cIZSceneDoc As ICApiIronCAD.IZSceneDoc
            Dim cIZSceneDocUtil As ICApiIronCAD.IZSceneDocUtility
            Dim lID As Long

            cIZSceneDoc = cIZDoc

            lID = objTShape.tsid
            cIZSceneDocUtil = cIZSceneDoc
            cIZElem = cIZSceneDocUtil.GetElementById(lID)

        Catch ex As Exception

        End Try

        Return cIZElem

    End Function

    ''' <summary>
    ''' Reverse of XFormTShapeToIZElement. Takes the element's Id and searches the page's root child
    ''' shapes for a tree shape with that TSID, descending into group shapes only. Returns Nothing
    ''' when nothing matches.
    ''' </summary>
    Public Function XformIZElementToTShape(ByVal objPage As Object, ByVal cIZElem As ICApiIronCAD.IZElement) As Object
        Dim lID As Long
        Dim objTShape As Object

        lID = cIZElem.Id
        objTShape = findTShapeInScene(objPage.shape.ChildShapes, lID)
        XformIZElementToTShape = objTShape
    End Function
    ''' <summary>
    ''' Depth-first search of a 1-based child-shape collection for the first entry whose TSID equals
    ''' lID. Only entries whose instance shape is a group are searched recursively, so tree shapes
    ''' inside compound shapes are not reached. XFormShapeToTreeShape, by contrast, also descends
    ''' into compounds. A Nothing collection returns Nothing.
    ''' </summary>
    Public Function findTShapeInScene(ByVal pChildShapes As Object, ByVal lID As Long) As Object
        Dim pShape As Object
        Dim lIndex As Long

        pShape = Nothing
        If Not pChildShapes Is Nothing Then
            For lIndex = 1 To pChildShapes.Count
                If pChildShapes.Item(lIndex).TSID = lID Then
                    pShape = pChildShapes.Item(lIndex)
                    Exit For
                Else
                    If Not pShape Is Nothing Then
                        Exit For
                    End If

                    If pChildShapes.Item(lIndex).InstanceShape.Type = EyeShapeTypes.triGroupShape Then
                        ' A match found inside a nested group ends the whole search at the check
                        ' that follows.
                        pShape = findTShapeInScene(pChildShapes.Item(lIndex).ChildShapes, lID)
                    End If
                    If Not pShape Is Nothing Then
                        Exit For
                    End If
                End If
            Next
        End If

        Return pShape
    End Function
    ''' <summary>
    ''' Finds the tree shape for an element through the selection. It saves the current selection
    ''' and selects the element alone. It then updates and redraws the document so the page's
    ''' SelectedItems reflects the change. After taking the first selected tree shape, it clears the
    ''' selection and re-adds the saved elements. Update and Redraw must run before SelectedItems is
    ''' read. Any exception is swallowed.
    ''' </summary>
    Public Function XformIZElementToTShapeUsingSelection(ByVal objPage As Object, ByVal cIZElem As ICApiIronCAD.IZElement) As Object
        Dim cIZSceneDoc As ICApiIronCAD.IZSceneDoc
        Dim objTShape As Object = Nothing
        Dim cIZArray As ICApiIronCAD.IZArray = Nothing
        Dim cIZElementSelezionato As ICApiIronCAD.IZElement = Nothing
        Dim lCountSelectionElem As Long
        Dim objSelection As Object

        cIZSceneDoc = cIZElem.OwningDoc
        Try

            Dim cIZSelMgr As ICApiIronCAD.IZSelectionMgr
            cIZSelMgr = cIZSceneDoc.SelectionMgr
            If Not cIZSelMgr Is Nothing Then
                cIZArray = cIZSelMgr.GetSelectedElementsZArray()
            End If


            ' Clearing first makes the element the only selected item, so item 1 of the page
            ' selection is this element's tree shape.
            cIZSelMgr.RemoveAllFromSelection()
            cIZSelMgr.AddElementToSelection(cIZElem, True)
            cIZSceneDoc.Update()
            cIZSceneDoc.Redraw()

            ' The page selection is filtered to tree shapes; only the first one is used.
            objSelection = objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape)
            If objSelection.Count > 0 Then
                objTShape = objSelection.item(1)
            End If

            cIZSelMgr.RemoveAllFromSelection()
            ' IZArray reports its size through a ByRef argument and is read with the 0-based Get,
            ' unlike the 1-based page collections.
            cIZArray.Count(lCountSelectionElem)
            If lCountSelectionElem > 0 Then
                For icontelem As Integer = 0 To CInt(lCountSelectionElem - 1)
                    cIZArray.Get(icontelem, cIZElementSelezionato)
                    cIZSelMgr.AddElementToSelection(cIZElementSelezionato, True)
                Next
            End If

        Catch ex As Exception

        End Try

        Return objTShape

    End Function

    'Funzione che restituisce alla scene un elemento
    Public Function XformShapeToIZElement(ByVal objShape As Object) As ICApiIronCAD.IZElement
        'Set the TreeShape of a selection
        Dim cIZElem As ICApiIronCAD.IZElement = Nothing
        ' Maps a shape to its scene element in two steps. First, XFormShapeToTreeShape finds the
        ' tree shape under the active page whose InstanceShape is this object. Its tsid is then
        ' looked up in the host's active document, trying ZIronCADApp first and ZInovateApp
        ' second. Returns Nothing when no tree shape is found, when neither host object exists, or
        ' when the ID is not positive.
        Dim objTreeShape = XFormShapeToTreeShape(objShape.application.activepage.shape.childshapes, objShape)
        If Not objTreeShape Is Nothing Then
            Dim cIZDoc As Object
            Dim cIZBaseApp As ICApiIronCAD.IZBaseApp
            Dim cIZScenedoc As ICApiIronCAD.IZSceneDoc
            Dim cIZSceneDocUtil As ICApiIronCAD.IZSceneDocUtility
            Dim llID As Long

            llID = objTreeShape.tsid
            ' From here to the end, a failing statement is skipped and execution continues with
            ' the next one. A failed lookup therefore leaves cIZElem at Nothing.
            On Error Resume Next
            cIZDoc = objShape.Application.ZIronCADApp
            If cIZDoc Is Nothing Then
                cIZDoc = objShape.Application.ZInovateApp
            End If

            If cIZDoc Is Nothing Then
                ' Exit Function returns the implicit function-name variable, which was never
                ' assigned, so the caller gets Nothing.
                Exit Function
            End If
            cIZBaseApp = cIZDoc

            cIZScenedoc = cIZBaseApp.ActiveDoc
            cIZSceneDocUtil = cIZScenedoc

            If llID > 0 Then
                cIZElem = cIZSceneDocUtil.GetElementById(llID)

            End If

        End If
        Return cIZElem

    End Function
    'Funzione che resituisce all'IPRO lo shape
    Public Function XFormShapeToTreeShape(ByVal pChildShapes As Object, ByVal pShape As Object) As Object
        ' Depth-first search for the tree shape whose InstanceShape is the same object as pShape,
        ' compared by reference with Is. It descends into both group and compound shapes. Returns
        ' the first match in 1-based collection order, or Nothing for a Nothing collection or no
        ' match.
        Dim pTreeShape As Object
        Dim lIndex As Long

        pTreeShape = Nothing
        If Not pChildShapes Is Nothing Then
            For lIndex = 1 To pChildShapes.Count
                If pChildShapes.Item(lIndex).InstanceShape Is pShape Then
                    pTreeShape = pChildShapes.Item(lIndex)
                    Exit For
                Else
                    If Not pTreeShape Is Nothing Then
                        Exit For
                    End If

                    If pChildShapes.Item(lIndex).InstanceShape.Type = EyeShapeTypes.triGroupShape Or _
                            pChildShapes.Item(lIndex).InstanceShape.Type = EyeShapeTypes.triCompoundShape Then
                        pTreeShape = XFormShapeToTreeShape(pChildShapes.Item(lIndex).ChildShapes, pShape)
                        If Not pTreeShape Is Nothing Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        Return pTreeShape
    End Function

    'Funzione che resituisce all'IPRO lo shape
    Public Function XFormShapeToTreeShapeBYSelection(ByVal objShape As Object) As Object
        ' Finds the tree shape through the page selection. The shape is renamed to a fresh GUID so
        ' the path built by GetShapePathName names it uniquely. That path is selected with
        ' select-only, and the old name is put back before the first selected tree shape is read.
        ' An empty selection makes Item(1) throw, and the Catch then leaves the result Nothing.
        Dim objTreeShape As Object = Nothing
        Dim strNome As String

        strNome = objShape.name

        objShape.name = System.Guid.NewGuid.ToString

        Dim strPathToShape As String = GetShapePathName(objShape)
        objShape.application.activepage.SelectItem(strPathToShape, EyeSelectActionType.triSelectOnly)

        objShape.name = strNome

        Try
            objTreeShape = objShape.application.activepage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).Item(1)

        Catch ex As Exception

        End Try

        Return objTreeShape

    End Function

    'Funzione che restituisce la Path dello shape
    Public Function GetShapePathName(ByVal objShape As Object) As String
        ' Builds the selection path of a shape by walking up through GetShapeParent and prepending
        ' each ancestor's name, joined with vbCr. The walk stops at the first ancestor that is
        ' Nothing or has SystemID ≤ 0, and that ancestor's name is left out. Example: "Bolt" under
        ' "Frame" (SystemID 5), under a parent with SystemID 0, gives "Frame" & vbCr & "Bolt".
        Dim objSceneUtil As New ICAOCommon.SceneUtils
        Dim objShapeBk As Object
        Dim lSystemID As Long
        Dim strShapeName As String

        strShapeName = objShape.name
        objShapeBk = objShape
        Do
            lSystemID = 0
            objShapeBk = objSceneUtil.GetShapeParent(objShapeBk)
            If Not objShapeBk Is Nothing Then
                lSystemID = objShapeBk.SystemID
                If lSystemID > 0 Then
                    strShapeName = objShapeBk.Name & vbCr & strShapeName
                End If
            End If
        Loop Until lSystemID <= 0

        GetShapePathName = strShapeName
        objSceneUtil = Nothing

    End Function

    ''' <summary>
    ''' Derives a Long from the current local time's ticks (100-nanosecond units) divided by 60. The
    ''' implicit conversion rounds the Double quotient to a whole number. Calls less than about 60
    ''' ticks apart can return the same value.
    ''' </summary>
    Public Function GenerateUniqueID() As Long
        Dim lUniqueID As Long

        lUniqueID = System.DateTime.Now.Ticks() / 60

        GenerateUniqueID = lUniqueID

    End Function

    ''' <summary>
    ''' Returns number slot 2 of the shape's first variable component, converted to Long, or −1 when
    ''' the shape has no variable component.
    ''' </summary>
    Public Function GetUniqueIDOfComponent(ByVal objShape As Object) As Long
        Dim lID As Long = -1
        If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then
            Dim objComp As Object, lPipeID As Long

            objComp = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            lPipeID = objComp.variable(EyeVariableComponentVariables.triNumber, 2).Value
            lID = lPipeID
        Else

        End If

        GetUniqueIDOfComponent = lID

    End Function

    ''' <summary>
    ''' Converts from unit code 1 to unit code 11. GetMatrix4dFromArray converts translations out of
    ''' code 11 into code 7.
    ''' </summary>
    Public Function GetValueInSystemUnits(ByRef objPage As Object, ByVal Value As Double) As Double
        Dim cUnitsUtils As New ICAOCommon.UnitUtils, dblSystemValue As Double

        dblSystemValue = cUnitsUtils.ConvertUnits(objPage, Value, 1, 11)
        GetValueInSystemUnits = dblSystemValue
        cUnitsUtils = Nothing

    End Function

    ''' <summary>
    ''' Starts from the shape's sizebox-to-parent transform. It climbs with GetShapeParent while the
    ''' current shape's SystemID is nonzero, multiplying the accumulated matrix by each ancestor's
    ''' sizebox-to-parent transform from nearest to farthest. One ICShape wrapper is reused by
    ''' reassigning its Shape. The last factor comes from the first ancestor with SystemID 0, after
    ''' which the loop ends.
    ''' </summary>
    Public Function GetGlobalMtrxOfShape(ByVal objShape As Object) As ICAOCommon.ICMatrix4d
        Dim cICShapeInDesign As New ICAOCommon.ICShape
        Dim mat4d As ICAOCommon.ICMatrix4d, FatherMat4d As ICAOCommon.ICMatrix4d
        Dim objSceneUtil As New ICAOCommon.SceneUtils
        Dim FatherShape As Object

        cICShapeInDesign.Shape = objShape
        mat4d = cICShapeInDesign.SizeboxToParentTransform

        FatherShape = objShape

        Do
            If FatherShape.SystemID <> 0 Then
                FatherShape = objSceneUtil.GetShapeParent(FatherShape)
                cICShapeInDesign.Shape = FatherShape
            End If

            FatherMat4d = cICShapeInDesign.SizeboxToParentTransform
            mat4d.MultiplySelfByMatrix(FatherMat4d)

        Loop While FatherShape.SystemID <> 0
        'Now, cMat4d is in system-level local data space
        'Cleanup, dereference objects and get outta here

        objSceneUtil = Nothing
        cICShapeInDesign = Nothing
        GetGlobalMtrxOfShape = mat4d

    End Function

    ''' <summary>
    ''' Same climb as GetGlobalMtrxOfShape, but the starting factor is the shape's
    ''' PositionTransform. The ancestor factors are still their sizebox-to-parent transforms.
    ''' </summary>
    Public Function GetGlobalMtrxOfShapePos(ByVal objShape As Object) As ICAOCommon.ICMatrix4d
        Dim cICShapeInDesign As New ICAOCommon.ICShape
        Dim mat4d As ICAOCommon.ICMatrix4d, FatherMat4d As ICAOCommon.ICMatrix4d
        Dim objSceneUtil As New ICAOCommon.SceneUtils
        Dim FatherShape As Object

        cICShapeInDesign.Shape = objShape
        mat4d = cICShapeInDesign.PositionTransform

        FatherShape = objShape

        Do
            If FatherShape.SystemID <> 0 Then
                FatherShape = objSceneUtil.GetShapeParent(FatherShape)
                cICShapeInDesign.Shape = FatherShape
            End If

            FatherMat4d = cICShapeInDesign.SizeboxToParentTransform
            mat4d.MultiplySelfByMatrix(FatherMat4d)

        Loop While FatherShape.SystemID <> 0
        'Now, cMat4d is in system-level local data space
        'Cleanup, dereference objects and get outta here

        objSceneUtil = Nothing
        cICShapeInDesign = Nothing
        GetGlobalMtrxOfShapePos = mat4d


    End Function


    ''' <summary>
    ''' Returns the shape's own AnchorTransform through an ICShape wrapper, without combining any
    ''' parent transforms.
    ''' </summary>
    Public Function GetAnchorMtrx(ByVal shape As Object) As ICAOCommon.ICMatrix4d
        Dim cICShapeInDesign As New ICAOCommon.ICShape
        Dim mtrx4d As ICAOCommon.ICMatrix4d
        cICShapeInDesign.Shape = shape
        mtrx4d = cICShapeInDesign.AnchorTransform
        cICShapeInDesign = Nothing
        GetAnchorMtrx = mtrx4d

    End Function
    ''' <summary>
    ''' Returns only the shape's own sizebox-to-parent transform, the first factor that
    ''' GetGlobalMtrxOfShape starts from.
    ''' </summary>
    Public Function GetMtrxOfShape(ByVal objShape As Object) As ICAOCommon.ICMatrix4d
        Dim cICShapeInDesign As New ICAOCommon.ICShape
        Dim mat4d As ICAOCommon.ICMatrix4d

        cICShapeInDesign.Shape = objShape
        mat4d = cICShapeInDesign.SizeboxToParentTransform
        GetMtrxOfShape = mat4d

    End Function


    ''' <summary>
    ''' Creates an interactor on the active document's selection manager and immediately starts and
    ''' stops it. The host object is taken from ZIronCADApp, else from ZInovateApp. On Error Resume
    ''' Next stays in force until the final On Error GoTo 0. Nothing happens when neither host
    ''' object exists, or when the document or selection manager is Nothing.
    ''' </summary>
    Public Sub ResetInteractor(ByVal objPage As Object)
        Dim objIronApp As Object

        On Error Resume Next
        objIronApp = objPage.Application.ZIronCADApp
        If objIronApp Is Nothing Then
            objIronApp = objPage.Application.ZInovateApp
        End If

        If objIronApp Is Nothing Then
            Exit Sub
        End If

        Dim cIZBaseApp As ICApiIronCAD.IZBaseApp, cIZSceneDoc As ICApiIronCAD.IZSceneDoc

        cIZBaseApp = objIronApp
        cIZSceneDoc = cIZBaseApp.ActiveDoc

        If Not cIZSceneDoc Is Nothing Then
            Dim cIZSelMgr As ICApiIronCAD.IZSelectionMgr
            cIZSelMgr = cIZSceneDoc.SelectionMgr
            If Not cIZSelMgr Is Nothing Then
                Dim cIZInteractor As ICApiIronCAD.IZInteractor
                cIZInteractor = cIZSelMgr.CreateInteractor()
                If Not cIZInteractor Is Nothing Then
                    cIZInteractor.Start()
                    cIZInteractor.Stop()
                    cIZInteractor = Nothing
                    cIZSceneDoc = Nothing

                End If
            End If
        End If
        On Error GoTo 0
    End Sub
    'Function that retrieves the l dimension of the component
    'The check on the extrude type is needed: if the profile shape is used, it can have different types of sizebox, depending on the number of points it has
    Public Function getSizeboxLenghtOfComponent(ByVal objComp As Object) As Double

        ' Scans the history shapes in order. Returns the sizebox height, sign kept, of the first
        ' unsuppressed extrude whose height exceeds 1 in absolute value, or 0 when none qualifies.
        ' The threshold is compared without unit conversion. GetIShapeSteels, by contrast,
        ' compares against ConvertMMtoScene of 1.
        Dim dblX As Double = 0
        Dim objComponent As Object = Nothing

        ' Shapes.count is evaluated once, when the For loop starts.
        For i As Integer = 1 To objComp.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
            objComponent = objComp.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)

            If (objComponent.suppressed = False) And (objComponent.type = EyeShapeTypes.triExtrudeShape) Then

                Dim objSizebox As Object = objComponent.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                Dim dblSizeboxLength As Double = objSizebox.Variable(EyeSizeboxComponentVariables.triHeight).Value
                If Math.Abs(dblSizeboxLength) > 1 Then
                    dblX = dblSizeboxLength
                    Exit For
                End If
            End If
        Next
        Return dblX
    End Function
    ''' <summary>
    ''' Sets the pre-update and update events to the default action on the shape's first UI behavior
    ''' component, if there is one. It does the same for the first UI behavior component of each
    ''' entry in the collection from Links(True). EnableUpdateEvent restores the add-on action only
    ''' on the shape itself.
    ''' </summary>
    Public Sub DisableUpdateEvent(ByVal objShape As Object)
        Dim colSteps As Object
        Dim lIndex As Long
        If objShape.Components(EyeShapeComponentTypes.triUIBehavior).Count > 0 Then
            Dim objIBComp As Object
            objIBComp = objShape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
            objIBComp.Variable(EyeBehaviorComponentVariables.triPreUpdateEvent).Value = EyeEventActions.triDefault
            objIBComp.Variable(EyeBehaviorComponentVariables.triUpdateEvent).Value = EyeEventActions.triDefault
        End If

        colSteps = objShape.Links(True)
        If Not colSteps Is Nothing Then
            If colSteps.Count > 0 Then
                For lIndex = 1 To colSteps.Count
                    If colSteps.Item(lIndex).Components(EyeShapeComponentTypes.triUIBehavior).Count > 0 Then
                        Dim objIBComp As Object
                        objIBComp = colSteps.Item(lIndex).Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
                        objIBComp.Variable(EyeBehaviorComponentVariables.triPreUpdateEvent).Value = EyeEventActions.triDefault
                        objIBComp.Variable(EyeBehaviorComponentVariables.triUpdateEvent).Value = EyeEventActions.triDefault
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets both events of this shape back to the add-on action. A shape without a UI behavior
    ''' component is left unchanged, and linked shapes are not touched.
    ''' </summary>
    Public Sub EnableUpdateEvent(ByVal objShape As Object)
        'enable update and pre-update events
        If objShape.Components(EyeShapeComponentTypes.triUIBehavior).Count > 0 Then
            Dim objIBComp As Object
            objIBComp = objShape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
            objIBComp.Variable(EyeBehaviorComponentVariables.triPreUpdateEvent).Value = EyeEventActions.triExecuteAddOn
            objIBComp.Variable(EyeBehaviorComponentVariables.triUpdateEvent).Value = EyeEventActions.triExecuteAddOn
        End If
    End Sub


    ''' <summary>
    ''' Routes double-click, pre-update and update events to an add-on, sets the move control to
    ''' no-move, and writes the class ID into the add-on component. Each component is created when
    ''' missing and otherwise the first one is reused, so repeated calls add no components.
    ''' </summary>
    Public Sub SetShapeBehavior(ByVal objShape As Object, ByVal strClassID As String)
        Dim objComp As Object

        If objShape.Components(EyeShapeComponentTypes.triUIBehavior).Count = 0 Then
            objComp = objShape.Components(EyeShapeComponentTypes.triUIBehavior).Add
        Else
            objComp = objShape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
        End If
        objComp.Variable(EyeBehaviorComponentVariables.triDoubleClickEvent).Value = EyeEventActions.triExecuteAddOn
        objComp.Variable(EyeBehaviorComponentVariables.triPreUpdateEvent).Value = EyeEventActions.triExecuteAddOn
        objComp.Variable(EyeBehaviorComponentVariables.triUpdateEvent).Value = EyeEventActions.triExecuteAddOn
        objComp.Variable(EyeBehaviorComponentVariables.triMoveControl).Value = EyeMoveBehaviorTypes.triNoMove
        Dim objEComp As Object
        If objShape.Components(EyeShapeComponentTypes.triAddOn).Count = 0 Then
            objEComp = objShape.Components(EyeShapeComponentTypes.triAddOn).Add
        Else
            objEComp = objShape.Components(EyeShapeComponentTypes.triAddOn).Item(1)
        End If

        objEComp.Variable(EyeAddOnComponentVariables.triClassID).Value = strClassID
    End Sub

    ''' <summary>
    ''' Removes the first UI behavior component and the first add-on component when present. A shape
    ''' with more than one of either keeps the rest.
    ''' </summary>
    Public Sub ResetShapeBehavior(ByVal objShape As Object)
        Dim objICShape As Object
        Dim objComp As Object

        If objShape.Components(EyeShapeComponentTypes.triUIBehavior).Count > 0 Then
            objComp = objShape.Components(EyeShapeComponentTypes.triUIBehavior).Item(1)
            objShape.Components(EyeShapeComponentTypes.triUIBehavior).remove(objComp)
        End If
        If objShape.Components(EyeShapeComponentTypes.triAddOn).Count > 0 Then
            objICShape = objShape.Components(EyeShapeComponentTypes.triAddOn).Item(1)
            objShape.Components(EyeShapeComponentTypes.triAddOn).remove(objICShape)
        End If
    End Sub


    ''' <summary>
    ''' Rewrites name slots 0 and 1 of the first variable component to fixed values, slot 1 becoming
    ''' "Steel". A slot 22 that starts with "Profilati" is replaced by a fixed value. Afterwards the
    ''' steel classifiers below accept a compound shape treated this way. The behavior and add-on
    ''' components are then removed and rebuilt with a fixed class ID, even for shapes without a
    ''' variable component.
    ''' </summary>
    Public Sub UpdateOldestCompToNew(ByVal objShape As Object)
        If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then
            Dim objComp As Object
            Dim strName As String

            objComp = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            objComp.Variable(EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
            objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel"
            strName = objComp.Variable(EyeVariableComponentVariables.triName, 22).Value
            If strName <> "" Then
                If strName.StartsWith("Profilati") Then
                    objComp.Variable(EyeVariableComponentVariables.triName, 22).Value = "Profilati.IPROSteels"
                End If
            End If
        End If

        ResetShapeBehavior(objShape)
        SetShapeBehavior(objShape, "{30CA9B16-C04C-11D4-8586-00E08110F9CF}")
    End Sub

    ''' <summary>
    ''' Resizes the output to one element more than the input's upper bound and fills converted
    ''' entries with ConvertMMtoScene.
    ''' </summary>
    Public Sub ConvertArrayFromMMToScene(ByVal objPage As Object, ByVal dblFromArray() As Double, ByRef dblToArray() As Double)
        Dim lIndex As Long, dblFromL As Long, dblToL As Long

        dblFromL = LBound(dblFromArray, 1)
        dblToL = UBound(dblFromArray, 1)
        ReDim dblToArray(0 To dblToL + 1)

        dblFromL = 1
        For lIndex = dblFromL To (dblToL - 1)
            dblToArray(lIndex) = ConvertMMtoScene(objPage, dblFromArray(lIndex))
        Next

    End Sub

    ''' <summary>
    ''' Converts with unit codes 1 to 7 through a fresh UnitUtils instance;
    ''' ConvertArrayFromMMToScene and GetIShapeSteels both rely on it.
    ''' </summary>
    Public Function ConvertMMtoScene(ByVal objPage As Object, ByVal value As Double) As Double
        Dim cUnitsUtils As New ICAOCommon.UnitUtils, dblSceneValue As Double

        dblSceneValue = cUnitsUtils.ConvertUnits(objPage, value, 1, 7) 'Pagina, mm, unitless, scene)
        ConvertMMtoScene = dblSceneValue
        cUnitsUtils = Nothing

    End Function

    ''' <summary>
    ''' XFormShapeToTreeShapeBYSelection already selects the shape while finding its tree shape.
    ''' This method then selects that tree shape object again on the shape's page and updates the
    ''' page. Nothing happens when no tree shape is found.
    ''' </summary>
    Public Sub SelectShapeInScene(ByVal objShape As Object)
        Dim objTreeShape As Object

        objTreeShape = XFormShapeToTreeShapeBYSelection(objShape)
        If Not objTreeShape Is Nothing Then
            objShape.Page.SelectItem(objTreeShape, EyeSelectActionType.triSelectOnly)
            objShape.Page.Update()

        End If

    End Sub

    ''' <summary>
    ''' True for a compound shape whose first variable component has name slot 1 starting with
    ''' "Profil", equal to "Steel", or equal to "CustomSteel". Any other shape type, or a compound
    ''' without a variable component, gives False.
    ''' </summary>
    Public Function isAnIronPROSteel(ByVal objShape As Object) As Boolean
        Dim bIronPROSteel As Boolean = False
        If objShape.Type = EyeShapeTypes.triCompoundShape Then
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objComp As Object
                objComp = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") Then
                    bIronPROSteel = True
                Else
                    If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Then
                        bIronPROSteel = True
                    Else
                        If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "CustomSteel" Then
                            bIronPROSteel = True
                        End If
                    End If
                End If
            Else

            End If
        Else

        End If

        Return bIronPROSteel

    End Function

    ''' <summary>
    ''' Same test as isAnIronPROSteel, except that "CustomSteel" is not accepted.
    ''' </summary>
    Public Function isIPROSteel(ByVal objShape As Object) As Boolean
        Dim bIronPROSteel As Boolean = False
        If objShape.Type = EyeShapeTypes.triCompoundShape Then
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objComp As Object
                objComp = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") Then
                    bIronPROSteel = True
                Else
                    If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Then
                        bIronPROSteel = True
                    Else
                    End If
                End If
            Else

            End If
        Else

        End If

        Return bIronPROSteel

    End Function
    ''' <summary>
    ''' CustomSteel parts count as centred. For "Steel" or "Profil…" parts, the section type in
    ''' number slot 1 decides: 1, 2, 7 to 12 and 16 give True. Types 3 to 6, 13 to 15 and 17 to 19
    ''' give False, and so does any number outside 1 to 19, because no Case matches and the flag
    ''' keeps its initial False.
    ''' </summary>
    Public Function isOriginInTheMiddle(ByVal objShape As Object) As Boolean
        ' Function that tells if a part has the originin the middle for the dimension of the section
        Dim bOriginInTheMiddle As Boolean = False

        If objShape.Type = EyeShapeTypes.triCompoundShape Then
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objComp As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "CustomSteel" Then
                    bOriginInTheMiddle = True
                Else
                    If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Or _
                            objComp.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") Then

                        Select Case CInt(objComp.Variable(EyeVariableComponentVariables.triNumber, 1).Value)
                            Case 1 'CC IPE
                                bOriginInTheMiddle = True
                            Case 2 'CC HEA
                                bOriginInTheMiddle = True
                            Case 3
                                bOriginInTheMiddle = False
                            Case 4
                                bOriginInTheMiddle = False
                            Case 5
                                bOriginInTheMiddle = False
                            Case 6
                                bOriginInTheMiddle = False
                            Case 7 'CC UPN
                                bOriginInTheMiddle = True
                            Case 8
                                bOriginInTheMiddle = True
                            Case 9
                                bOriginInTheMiddle = True
                            Case 10
                                bOriginInTheMiddle = True
                            Case 11
                                bOriginInTheMiddle = True
                            Case 12
                                bOriginInTheMiddle = True
                            Case 13
                                bOriginInTheMiddle = False
                            Case 14
                                bOriginInTheMiddle = False
                            Case 15
                                bOriginInTheMiddle = False
                            Case 16
                                bOriginInTheMiddle = True
                            Case 17
                                bOriginInTheMiddle = False
                            Case 18
                                bOriginInTheMiddle = False
                            Case 19
                                bOriginInTheMiddle = False
                        End Select
                    End If
                End If
            End If
        End If

        Return bOriginInTheMiddle

    End Function

    ''' <summary>
    ''' True only for section types 4, 5 and 6 in number slot 1 of a "Steel" or "Profil…" compound.
    ''' Every other type, CustomSteel parts and non-compound shapes give False.
    ''' </summary>
    Public Function IsSteelAngular(ByVal objShape As Object) As Boolean
        Dim bIsSteelAngular As Boolean = False

        If objShape.Type = EyeShapeTypes.triCompoundShape Then
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objComp As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Or _
                        objComp.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") Then

                    Select Case CInt(objComp.Variable(EyeVariableComponentVariables.triNumber, 1).Value)
                        Case 1 'CC IPE
                            bIsSteelAngular = False
                        Case 2 'CC HEA
                            bIsSteelAngular = False
                        Case 3
                            bIsSteelAngular = False
                        Case 4
                            bIsSteelAngular = True
                        Case 5
                            bIsSteelAngular = True
                        Case 6
                            bIsSteelAngular = True
                        Case 7 'CC UPN
                            bIsSteelAngular = False
                        Case 8
                            bIsSteelAngular = False
                        Case 9
                            bIsSteelAngular = False
                        Case 10
                            bIsSteelAngular = False
                        Case 11
                            bIsSteelAngular = False
                        Case 12
                            bIsSteelAngular = False
                        Case 13
                            bIsSteelAngular = False
                        Case 14
                            bIsSteelAngular = False
                        Case 15
                            bIsSteelAngular = False
                        Case 16
                            bIsSteelAngular = False
                        Case 17
                            bIsSteelAngular = False
                        Case 18
                            bIsSteelAngular = False
                        Case 19
                            bIsSteelAngular = False
                    End Select
                End If
            Else

            End If
        Else

        End If

        Return bIsSteelAngular

    End Function

    ''' <summary>
    ''' Returns number slot 1, the section type the other classifiers switch on, for a "Steel" or
    ''' "Profil…" compound. Returns −1 for everything else, including CustomSteel parts.
    ''' isIPROTubeSteel compares this result with 7.
    ''' </summary>
    Public Function GetSteelType(ByVal objShape As Object) As Integer
        Dim iSteelType As Integer = -1

        If objShape.Type = EyeShapeTypes.triCompoundShape Then
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objComp As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Or _
                        objComp.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") Then
                    Dim i As Integer
                    i = objComp.Variable(EyeVariableComponentVariables.triNumber, 1).Value
                    iSteelType = i

                Else

                End If
            Else

            End If
        Else

        End If

        Return iSteelType

    End Function

    ''' <summary>
    ''' True for section types 1, 2 and 19 of a "Steel" or "Profil…" compound.
    ''' </summary>
    Public Function isIPROWindSteel(ByVal objShape As Object) As Boolean
        Dim bIsWindSteel As Boolean = False

        If objShape.Type = EyeShapeTypes.triCompoundShape Then
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objComp As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "Steel" Or _
                        objComp.Variable(EyeVariableComponentVariables.triName, 1).Value.ToString.StartsWith("Profil") Then

                    Dim iSteelType As Integer
                    iSteelType = objComp.Variable(EyeVariableComponentVariables.triNumber, 1).Value
                    If iSteelType = 1 Or iSteelType = 2 Or iSteelType = 19 Then
                        bIsWindSteel = True
                    Else
                    End If
                Else
                End If
            Else

            End If
        Else

        End If

        Return bIsWindSteel

    End Function


    ''' <summary>
    ''' True when name slot 1 of a compound's first variable component equals "CustomSteel", the
    ''' same value that isOriginInTheMiddle treats as centred.
    ''' </summary>
    Public Function isIPROCustomSteel(ByVal objShape As Object) As Boolean
        Dim bIsWindSteel As Boolean = False

        If objShape.Type = EyeShapeTypes.triCompoundShape Then
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objComp As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objComp.Variable(EyeVariableComponentVariables.triName, 1).Value = "CustomSteel" Then
                    bIsWindSteel = True
                Else
                    ' per ora non trattiamo pezzi non standard
                End If
            Else

            End If
        Else

        End If

        Return bIsWindSteel

    End Function


    ''' <summary>
    ''' Euclidean distance between two points given as coordinates. For (0, 0, 0) and (3, 4, 12) the
    ''' squared differences sum to 9 + 16 + 144 = 169, giving 13. The ICVector4d overload below does
    ''' the same with X, Y and Z only.
    ''' </summary>
    Public Function CalcPointDistance(ByVal dblX1 As Double, ByVal dblY1 As Double, ByVal dblZ1 As Double, ByVal dblX2 As Double, ByVal dblY2 As Double, ByVal dblZ2 As Double) As Double
        Dim a As Double, b As Double, c As Double, diag As Double

        a = dblX1 - dblX2
        b = dblY1 - dblY2
        c = dblZ1 - dblZ2

        diag = System.Math.Sqrt(a ^ 2 + b ^ 2 + c ^ 2)

        CalcPointDistance = diag

    End Function

    Public Function CalcPointDistance(ByVal cVec1 As ICAOCommon.ICVector4d, ByVal cVec2 As ICAOCommon.ICVector4d) As Double
        Dim at As Double, bt As Double, ct As Double

        Dim diag As Double

        at = cVec1.X - cVec2.X
        bt = cVec1.Y - cVec2.Y
        ct = cVec1.Z - cVec2.Z

        diag = System.Math.Sqrt(at ^ 2 + bt ^ 2 + ct ^ 2)

        CalcPointDistance = diag

    End Function

    ''' <summary>
    ''' Deletes each shape in the part's history whose first variable component has name slot 0
    ''' equal to "PROJoinTarget" and number slot 5 equal to 1 or 2. The loop runs from the last
    ''' index down to 1, so a deletion only shifts indexes already visited. A Nothing part does
    ''' nothing, and history shapes without a variable component are skipped.
    ''' </summary>
    Public Sub removeJTAttach(ByVal objShapeSteel As Object)
        Dim objShape As Object, objComp As Object, objPair As Object
        Dim lNumbtp As Integer, lID As Long, lIndexTP As Integer
        Dim objSceneUtil As New ICAOCommon.SceneUtils

        If Not objShapeSteel Is Nothing Then
            lNumbtp = objShapeSteel.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Count
            For lIndexTP = lNumbtp To 1 Step -1
                objShape = objShapeSteel.Components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(lIndexTP)

                objComp = objShape
                If objComp.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then
                    objPair = objComp.Components(EyeShapeComponentTypes.triVariable).Item(1)

                    If objPair.Variable(EyeVariableComponentVariables.triName, 0).Value = "PROJoinTarget" Then
                        lID = objPair.Variable(EyeVariableComponentVariables.triNumber, 5).Value
                        If lID = 1 Or lID = 2 Then
                            objSceneUtil.DeleteShape(objComp)
                        End If
                    End If
                End If
            Next
        End If

        objSceneUtil = Nothing

    End Sub

    ''' <summary>
    ''' Reads the StartCutAngle label from the Profil\Names subkey. It falls back to "Start Cut
    ''' Angle" when the key or value is missing or empty. The three getters below follow the same
    ''' pattern with their own value names and defaults.
    ''' </summary>
    Public Function GetStartCutAngleName() As String
        Dim strStartCutAngleName As String = ""
        Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\Names")
        If appRegKey IsNot Nothing Then
            strStartCutAngleName = appRegKey.GetValue("StartCutAngle")
        End If

        If strStartCutAngleName = "" Then
            strStartCutAngleName = "Start Cut Angle"
        End If

        GetStartCutAngleName = strStartCutAngleName
    End Function
    Public Function GetEndCutAngleName() As String
        Dim strEndCutAngleName As String = ""
        Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\Names")
        If appRegKey IsNot Nothing Then
            strEndCutAngleName = appRegKey.GetValue("EndCutAngle")
        End If

        If strEndCutAngleName = "" Then
            strEndCutAngleName = "End Cut Angle"
        End If

        GetEndCutAngleName = strEndCutAngleName
    End Function
    Public Function GetStartOrientationCutAngleName() As String
        Dim strStartOrientationCutAngleName As String = ""
        Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\Names")
        If appRegKey IsNot Nothing Then
            strStartOrientationCutAngleName = appRegKey.GetValue("StartOrientationCutAngle")
        End If

        If strStartOrientationCutAngleName = "" Then
            strStartOrientationCutAngleName = "Start Orientation Cut Angle"
        End If

        GetStartOrientationCutAngleName = strStartOrientationCutAngleName
    End Function
    Public Function GetEndOrientationCutAngleName() As String
        Dim strEndOrientationCutAngleName As String = ""
        Dim appRegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\Profil\\Names")
        If appRegKey IsNot Nothing Then
            strEndOrientationCutAngleName = appRegKey.GetValue("EndOrientationCutAngle")
        End If

        If strEndOrientationCutAngleName = "" Then
            strEndOrientationCutAngleName = "End Orientation Cut Angle"
        End If

        GetEndOrientationCutAngleName = strEndOrientationCutAngleName
    End Function

    ''' <summary>
    ''' Converts each numeric string from iUnit to unit code 7 and stores the result as text. Val
    ''' accepts only a period as the decimal point, while ToString follows the current culture.
    ''' Commas are therefore replaced with periods so the text stays readable by Val: 12.5 written
    ''' as "12,5" becomes "12.5". The output is one element longer than the input's upper bound.
    ''' </summary>
    Public Sub ConverArrayToSceneUnit(ByVal objPage As Object, ByVal strFromArray() As String, ByRef strToArray() As String, ByVal iUnit As ICAOCommon.UnitUtils.ICUnit)
        Dim lIndex As Long, dblFromL As Long, dblToL As Long
        Dim str As String
        dblFromL = LBound(strFromArray, 1)
        dblToL = UBound(strFromArray, 1)
        ReDim strToArray(0 To dblToL + 1)

        dblFromL = 1
        For lIndex = dblFromL To (dblToL - 1)
            str = ConvertToSceneUnit(objPage, Val(strFromArray(lIndex)), iUnit).ToString
            strToArray(lIndex) = str.Replace(",", ".")
        Next

    End Sub

    ''' <summary>
    ''' Builds an ICMatrix4d from 16 values laid out row by row, taking element (r, c) from mtx(4·r
    ''' + c). Rows 0 to 2 and element 15 are copied unchanged. The first three entries of row 3 are
    ''' converted from unit code 11 to unit code 7 with a Nothing page argument. The array needs at
    ''' least 16 values.
    ''' </summary>
    Public Function GetMatrix4dFromArray(ByVal mtx As Double(), ByVal objPage As Object) As ICAOCommon.ICMatrix4d
        Dim dblArray(3, 3) As Double

        Dim cUnit As New ICAOCommon.UnitUtils
        Dim cICMatrix4d As New ICAOCommon.ICMatrix4d


        cUnit.Page = objPage

        'scale and rotation will come in as unitless - no change

        dblArray(0, 0) = mtx(0)
        dblArray(0, 1) = mtx(1)
        dblArray(0, 2) = mtx(2)
        dblArray(0, 3) = mtx(3)
        dblArray(1, 0) = mtx(4)
        dblArray(1, 1) = mtx(5)
        dblArray(1, 2) = mtx(6)
        dblArray(1, 3) = mtx(7)
        dblArray(2, 0) = mtx(8)
        dblArray(2, 1) = mtx(9)
        dblArray(2, 2) = mtx(10)
        dblArray(2, 3) = mtx(11)

        'Here is the corner point in the TreeShape
        dblArray(3, 0) = cUnit.ConvertUnits(Nothing, mtx(12), 11, 7)
        dblArray(3, 1) = cUnit.ConvertUnits(Nothing, mtx(13), 11, 7)
        dblArray(3, 2) = cUnit.ConvertUnits(Nothing, mtx(14), 11, 7)

        dblArray(3, 3) = mtx(15)
        cICMatrix4d.SetMatrix(dblArray)
        GetMatrix4dFromArray = cICMatrix4d

    End Function

    'Funzione che trasforma un valore in millimetri in un valore di scene units
    Public Function ConvertToSceneUnit(ByVal objPage As Object, ByVal value As Double, ByVal iUnit As ICAOCommon.UnitUtils.ICUnit) As Double
        ' Converts a value from iUnit to unit code 7. ConvertFromPageUnitToUnit makes the same
        ' call with the codes swapped, and ConvertFromUnitToUnit takes both codes from the caller.
        Dim cUnitsUtils As New ICAOCommon.UnitUtils, dblSceneValue As Double

        dblSceneValue = cUnitsUtils.ConvertUnits(objPage, value, iUnit, 7)
        ConvertToSceneUnit = dblSceneValue
        cUnitsUtils = Nothing

    End Function
    'Funzione che trasforma un valore in SenceUnit in un valore di millimetri
    Public Function ConvertFromPageUnitToUnit(ByVal objPage As Object, ByVal value As Double, ByVal iUnit As ICAOCommon.UnitUtils.ICUnit) As Double
        Dim cUnitsUtils As New ICAOCommon.UnitUtils, dblSceneValue As Double

        dblSceneValue = cUnitsUtils.ConvertUnits(objPage, value, 7, iUnit)
        ConvertFromPageUnitToUnit = dblSceneValue
        cUnitsUtils = Nothing

    End Function
    'Funzione che trasforma un valore da unita generica a unita generica
    Public Function ConvertFromUnitToUnit(ByVal objPage As Object, ByVal value As Double, ByVal iFromUnit As ICAOCommon.UnitUtils.ICUnit, ByVal iToUnit As ICAOCommon.UnitUtils.ICUnit) As Double
        Dim cUnitsUtils As New ICAOCommon.UnitUtils, dblSceneValue As Double

        dblSceneValue = cUnitsUtils.ConvertUnits(objPage, value, iFromUnit, iToUnit)
        ConvertFromUnitToUnit = dblSceneValue
        cUnitsUtils = Nothing

    End Function


    ''' <summary>
    ''' Collects the extrusions that make up a steel part. First it takes every extrude in the
    ''' history whose name starts with "_", suppressed or not. Only when there are none does it scan
    ''' again for the first unsuppressed extrude whose sizebox height exceeds the threshold below,
    ''' and returns just that one. An empty list means neither pass found anything.
    ''' </summary>
    Public Function GetIShapeSteels(ByVal objSteelPart As Object) As ArrayList

        Dim ArraypExtrusions As New ArrayList
        Dim pExtrusion As Object = Nothing

        For i As Integer = 1 To objSteelPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
            pExtrusion = objSteelPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)

            If pExtrusion.type = EyeShapeTypes.triExtrudeShape Then
                If pExtrusion.name.ToString.StartsWith("_") Then
                    ArraypExtrusions.Add(pExtrusion)
                End If
            End If
        Next

        If ArraypExtrusions.Count = 0 Then
            For i As Integer = 1 To objSteelPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
                pExtrusion = objSteelPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
                'Solo i pezzi non soppressi
                If pExtrusion.suppressed = False And pExtrusion.type = EyeShapeTypes.triExtrudeShape Then
                    Dim objSizebox As Object = pExtrusion.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                    Dim dblSizeboxHeight As Double = objSizebox.Variable(EyeSizeboxComponentVariables.triHeight).Value
                    ' The threshold is ConvertMMtoScene(page, 1), so it follows the page's unit
                    ' settings.
                    If dblSizeboxHeight > CDbl(ConvertMMtoScene(objSteelPart.page, 1)) Then
                        ArraypExtrusions.Add(pExtrusion)
                        Exit For
                    End If
                End If
            Next

        End If

        Return ArraypExtrusions
    End Function
    ''' <summary>
    ''' Returns the position component's mirror value converted to Long; ClearMirroredState sets it
    ''' back to 0.
    ''' </summary>
    Public Function isShapeMirrored(ByVal ctShape As Object) As Long
        Dim pPosComp As Object

        pPosComp = ctShape.Components(EyeShapeComponentTypes.triPosition).Item(1)
        isShapeMirrored = pPosComp.Variable(EyePositionAndAnchorComponentVariables.triMirror).Value

    End Function

    ''' <summary>
    ''' Clears the lock on all seven position and rotation values, first on the first anchor
    ''' component and then on the first position component.
    ''' </summary>
    Public Sub ClearShapeExpressionPosition(ByVal shape As Object)
        Dim anchComp As Object

        anchComp = shape.Components(EyeShapeComponentTypes.triAnchor).Item(1)
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triX).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triY).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotX).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotY).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotZ).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Lock = False

        anchComp = shape.Components(EyeShapeComponentTypes.triPosition).Item(1)
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triX).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triY).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triZ).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotX).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotY).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotZ).Lock = False
        anchComp.Variable(EyePositionAndAnchorComponentVariables.triRotAngle).Lock = False

    End Sub
    ' Function that set the betaStrings to the component
    Public Sub SetCustomDataFileData(ByVal objShape As Object, ByVal strData() As String)
        ' Stores the strings in name slot 125 of the first variable component, creating that
        ' component if needed. Every element is followed by "|", so {"a", "b"} becomes "a|b|". A
        ' Nothing or empty array stores the empty string. Elements that themselves contain "|"
        ' split apart when read back.
        Dim objComp As Object
        If objShape.Components(EyeShapeComponentTypes.triVariable).Count = 0 Then
            objComp = objShape.Components(EyeShapeComponentTypes.triVariable).Add
        Else
            objComp = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
        End If
        Dim strBuffer As String = ""
        If Not strData Is Nothing Then
            If strData.Length > 0 Then
                For i As Integer = 0 To strData.Length - 1
                    strBuffer &= strData(i) & "|"
                Next
            End If
        End If

        objComp.Variable(EyeVariableComponentVariables.triName, 125).Value = strBuffer
    End Sub
    ''' <summary>
    ''' Splits name slot 125 on "|". Because SetCustomDataFileData ends each element with "|",
    ''' "a|b|" comes back as {"a", "b", ""}, with a trailing empty element. An empty slot, or a
    ''' shape without a variable component, returns Nothing.
    ''' </summary>
    Public Function GetCustomDataFileData(ByVal objShape As Object) As String()
        Dim composta As Object
        Dim val() As String = Nothing

        If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then
            composta = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            Dim strText As String = composta.Variable(EyeVariableComponentVariables.triName, 125).Value
            If strText <> "" Then
                val = strText.Split("|"c)
            End If
        End If
        Return val
    End Function

    ''' <summary>
    ''' Applies a finish in order of preference: a texture file of that name in the application's
    ''' Images folder, then strTexture as a file path, then a colour written "R,G,B" or "R,G,B,T".
    ''' In the colour case the texture is removed and the colour set. T is divided by 100 for the
    ''' transparency, so "255,0,0,50" gives red at 0.5. The part is regenerated after each applied
    ''' change.
    ''' </summary>
    Public Sub SetSurfaceFinish(ByVal cIZPart As ICApiIronCAD.IZPart, ByVal strTexture As String)
        Dim strAppFolder As String = GetAppFolder()

        '0. prima cerco la Texture nella cartella images di appfolder

        If My.Computer.FileSystem.FileExists(strAppFolder & "\Images\" & strTexture) = True Then
            Dim cIZSurfFin As ICApiIronCAD.ZSurfaceFinish
            cIZSurfFin = cIZPart.SurfaceFinish
            cIZSurfFin.CreateTexture(strAppFolder & "\Images\" & strTexture)
            cIZPart.Regenerate()

        ' ho lpassato la texture direttamente
        ElseIf My.Computer.FileSystem.FileExists(strTexture) = True Then
            Dim cIZSurfFin As ICApiIronCAD.ZSurfaceFinish
            cIZSurfFin = cIZPart.SurfaceFinish
            cIZSurfFin.CreateTexture(strTexture)
            cIZPart.Regenerate()
        Else


            ' per ultimo provo a pensare che mi abbia passato RGB Color
            Dim aStr() As String
            aStr = Split(strTexture, ",")
            Dim lNBerssss As Integer
            lNBerssss = UBound(aStr)
            ' UBound is one less than the number of parts, so > 1 means at least three parts;
            ' otherwise nothing changes. Val turns parts that are not numbers into 0.
            If lNBerssss > 1 Then
                Dim lRed As Integer = Val(aStr(0))
                Dim lGreen As Integer = Val(aStr(1))
                Dim lBlue As Integer = Val(aStr(2))

                Dim cIZSurfFin As ICApiIronCAD.ZSurfaceFinish
                cIZSurfFin = cIZPart.SurfaceFinish
                cIZSurfFin.RemoveTexture()
                cIZSurfFin.Color = RGB(lRed, lGreen, lBlue)
                If aStr.Length > 3 Then
                    Try
                        Dim lTransp As Integer = Val(aStr(3))
                        cIZSurfFin.Transparency = lTransp / 100
                    Catch ex As Exception

                    End Try

                End If

                cIZPart.Regenerate()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Sets the colour to RGB(192, 192, 192) and the transparency to 1, then regenerates the part;
    ''' any failure is swallowed. The texture is left in place, unlike in the colour path of
    ''' SetSurfaceFinish.
    ''' </summary>
    Public Sub RemoveSurfaceFinish(ByVal cIZPart As ICApiIronCAD.IZPart)
        Try
            Dim cIZSurfFin As ICApiIronCAD.ZSurfaceFinish
            cIZSurfFin = cIZPart.SurfaceFinish
            cIZSurfFin.Color = RGB(192, 192, 192)
            cIZSurfFin.Transparency = 1
            cIZPart.Regenerate()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Compares directions through the cosine of the angle (dot product over the product of
    ''' lengths), computed on copies of both vectors. For (1, 0, 0) and (−2, 0, 0) the dot product
    ''' is −2 and the lengths multiply to 2. The cosine of −1 gives OppositeDirection. A zero-length
    ''' vector yields cosine 0 and so NotColinear.
    ''' </summary>
    Public Function GetColinearStatus(ByVal cVector1 As ICApiIronCAD.IZMathVector, ByVal cVector2 As ICApiIronCAD.IZMathVector) As ICColinearStatus

        Dim rCosTheta As Double

        Dim cVectorTemp1 As ICApiIronCAD.IZMathVector = cVector1.Copy()
        Dim cVectorTemp2 As ICApiIronCAD.IZMathVector = cVector2.Copy()

        If (cVectorTemp1.Length * cVectorTemp2.Length) <> 0 Then
            rCosTheta = (cVectorTemp1.Dot(cVectorTemp2) / (cVectorTemp1.Length * cVectorTemp2.Length))
        Else
            rCosTheta = 0
        End If


        If IsZeroWithinTolerance(rCosTheta - 1) Then
            GetColinearStatus = ICColinearStatus.ICColinearStatus_SameDirection
        ElseIf IsZeroWithinTolerance(rCosTheta + 1) Then
            GetColinearStatus = ICColinearStatus.ICColinearStatus_OppositeDirection
        Else
            GetColinearStatus = ICColinearStatus.ICColinearStatus_NotColinear
        End If

        cVectorTemp1 = Nothing
        cVectorTemp2 = Nothing

    End Function

    ''' <summary>
    ''' Absolute tolerance of 0.0001, used for both cosine tests in GetColinearStatus.
    ''' </summary>
    Private Function IsZeroWithinTolerance(ByVal Value As Double) As Boolean
        IsZeroWithinTolerance = Math.Abs(Value) < 0.0001
    End Function
    'Funzione che sposta un punto di una certa distanza lungo una direzione
    Public Sub MovePointAlongVector(ByRef OrgPoint As ICApiIronCAD.IZMathPoint, ByVal DirVector As ICApiIronCAD.IZMathVector, ByVal Distance As Double)
        ' Moves the point in place by scaling the direction with Distance over its length. For
        ' direction (0, 3, 4), length 5, and Distance 10, k = 2 and the point moves by (0, 6, 8).
        ' A negative Distance moves it backwards. A zero-length direction makes the coordinates
        ' NaN.
        Dim cdbl_Modd As Double
        cdbl_Modd = ((DirVector.X ^ 2 + DirVector.Y ^ 2 + DirVector.Z ^ 2) ^ 0.5)
        Dim dblK As Double
        Dim dblDx As Double
        Dim dblDy As Double
        Dim dblDz As Double


        dblK = Distance / cdbl_Modd
        dblDx = DirVector.X * dblK
        dblDy = DirVector.Y * dblK
        dblDz = DirVector.Z * dblK

        OrgPoint.X = OrgPoint.X + dblDx
        OrgPoint.Y = OrgPoint.Y + dblDy
        OrgPoint.Z = OrgPoint.Z + dblDz

    End Sub

    ''' <summary>
    ''' Undoes SetLockPosition: unlocks the position and rotation values of the shape.
    ''' </summary>
    Public Sub UnlockPosition(ByVal shape As Object)
        ClearShapeExpressionPosition(shape)
    End Sub

    ''' <summary>
    ''' Puts the position component's mirror back to 0, so a following mirror starts from an unmirrored shape.
    ''' </summary>
    Public Sub ClearMirroredState(ByVal shape As Object)
        shape.Components(EyeShapeComponentTypes.triPosition).Item(1).Variable(EyePositionAndAnchorComponentVariables.triMirror).Value = 0
    End Sub

    ''' <summary>
    ''' The library folder (registry value IPROLibraryDir), ending in a separator.
    ''' </summary>
    Public Function GetLibraryFolder() As String
        Return GetLibrarySubFolder("", "")
    End Function

    ''' <summary>
    ''' Each stairs getter reads its own registry value first. Otherwise it falls back to the
    ''' library folder plus a fixed subfolder, through GetLibrarySubFolder.
    ''' </summary>
    Public Function GetStairsLateralFolder() As String
        Return GetLibrarySubFolder("IPROSteelLateralDir", "SteelStairs\Laterals\")
    End Function

    Public Function GetStairsStepsFolder() As String
        Return GetLibrarySubFolder("IPROSteelStepDir", "SteelStairs\Steps\")
    End Function

    Public Function GetStairsLandingFolder() As String
        Return GetLibrarySubFolder("IPROSteelLandingDir", "SteelStairs\Landings\")
    End Function

    Public Function GetStairsAssRailingsFolder() As String
        Return GetLibrarySubFolder("IPROSteelAssRailingDir", "SteelStairs\AssRailings\")
    End Function

    Public Function GetStairsRailingsFolder() As String
        Return GetLibrarySubFolder("IPROSteelRailingDir", "SteelStairs\Railings\")
    End Function

    Public Function GetStairsInterRailFolder() As String
        Return GetLibrarySubFolder("IPROSteelInterRailsDir", "SteelStairs\IntermediateRails\")
    End Function

    Public Function GetStairsHandrailFolder() As String
        Return GetLibrarySubFolder("IPROSteelHandrailDir", "SteelStairs\Handrails\")
    End Function

    Public Function GetStairsKickStripFolder() As String
        Return GetLibrarySubFolder("IPROSteelKickStripDir", "SteelStairs\KickStrips\")
    End Function

    ''' <summary>
    ''' Cap and rib folders have no registry value of their own, so they are always the library
    ''' folder plus a fixed subfolder.
    ''' </summary>
    Public Function GetSteelCapLibFolder() As String
        Return GetLibrarySubFolder("", "SteelCaps\")
    End Function

    Public Function GetSteelRibLibFolder() As String
        Return GetLibrarySubFolder("", "SteelRibs\")
    End Function

    ''' <summary>
    ''' The section types as dlgSteelLibCap names them: the hollow sections, which can take an internal cap.
    ''' </summary>
    Public Enum SteelType
        TubeProfil = IPROSteels.SteelTypes.PROF_TYPE_TUBO
        RectHollowProfil = IPROSteels.SteelTypes.PROF_TYPE_CAVRETT
    End Enum

    Public Class IPROSteelLib
        ''' <summary>
        ''' The section types dlgSteelLibRib offers the rib placement for: the I sections, where the rib
        ''' stands on one side of the web or, turned, on the other.
        ''' </summary>
        Public Enum eSupportLibElement
            elRib = IPROSteels.SteelTypes.PROF_TYPE_HE
            elCrushRib = IPROSteels.SteelTypes.PROF_TYPE_IPN
        End Enum
    End Class

    ''' <summary>
    ''' Reads a folder as dlgSteelStairsDir writes it: the value strValueName of the application key, else the
    ''' library folder (IPROLibraryDir) followed by strSubFolder. The result ends in a separator.
    ''' </summary>
    Private Function GetLibrarySubFolder(ByVal strValueName As String, ByVal strSubFolder As String) As String
        ' Example: with no IPROSteelStepDir value and IPROLibraryDir "Lib", GetStairsStepsFolder
        ' returns "Lib\SteelStairs\Steps\". If IPROLibraryDir is empty too, the result is the bare
        ' relative subfolder. If the subfolder is also empty, the result is the empty string.
        Dim strFolder As String = ""
        Dim appKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\\Prirevo\\IronPROXT\\")
        If appKey IsNot Nothing Then
            If strValueName <> "" Then strFolder = CStr(appKey.GetValue(strValueName))
            If strFolder = "" Then
                strFolder = CStr(appKey.GetValue("IPROLibraryDir"))
                ' The separator is added only to a non-empty library folder, so an empty one does
                ' not produce a leading backslash.
                If strFolder <> "" AndAlso Not strFolder.EndsWith("\") Then strFolder &= "\"
                strFolder &= strSubFolder
            End If
            appKey.Close()
        End If
        ' A folder read directly from strValueName may lack the trailing separator, which is added
        ' here so callers can append file names.
        If strFolder <> "" AndAlso Not strFolder.EndsWith("\") Then strFolder &= "\"
        Return strFolder
    End Function

    ''' <summary>
    ''' True when GetSteelType reports section type 7. CustomSteel and non-steel shapes get −1 from
    ''' it and so give False.
    ''' </summary>
    Public Function isIPROTubeSteel(ByVal objShape As Object) As Boolean
        Return GetSteelType(objShape) = 7
    End Function

    ''' <summary>
    ''' Same search as findTShapeInScene under another name: groups are descended into, compounds
    ''' are not.
    ''' </summary>
    Public Function findTShapeInChildren(ByVal pChildShapes As Object, ByVal lID As Long) As Object
        Return findTShapeInScene(pChildShapes, lID)
    End Function

    ''' <summary>
    ''' Starts the instance-shape search from the child shapes of the active page's root shape.
    ''' </summary>
    Public Function XFormShapeToTreeShape(ByVal pShape As Object) As Object
        Return XFormShapeToTreeShape(pShape.application.activepage.shape.childshapes, pShape)
    End Function
End Module
