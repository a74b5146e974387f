' Builds cutting bodies and applies end cuts to steel members in an IronCAD scene, then tags the
' results so they can be found later. CreateSurface makes a square planar surface under the steel
' element's parent assembly. It uses the API directly when available; otherwise it loads an
' external .ics file and resizes it with SetSurfaceSBox. ApplyCut moves that surface with a matrix
' and subtracts it from the steel part, and SetCutAttribute stamps the resulting feature with the
' end index and the task id in m_strTaksID. The remaining helpers work on automation shape
' objects: fixing placement, tagging cut shapes, saving and restoring part colour, and
' intersecting a ray with a plane.
Imports IronCAD = IronCADCOMInterop
Imports System.IO
Imports interop
Imports interop.ICApiIronCAD
Imports ICAOCommon
Imports IPROForms

Partial Public Class IPRONewTrimExtend

#Region "Definizioni Private"
#End Region

#Region "Funzioni Surface Creator"
    ''' <summary>
    ''' Returns a dSize by dSize surface part added to the steel element's parent assembly, or
    ''' Nothing when both creation routes fail. The file route runs only if the API route did not
    ''' produce a surface.
    ''' </summary>
    Private Function CreateSurface(ByVal cIZSteelElm As IZElement, ByVal dSize As Double) As IZElement

        Dim cIZSurf As IZElement = Nothing

        ' Val reads the leading number of the version string, so "21.5" passes, while a
        ' non-numeric string gives 0 and goes straight to the file route.
        If Val(m_cIZBaseApp.ApiVersion) >= 21 Then
            Dim cIZAssembly As IZAssembly
            cIZAssembly = cIZSteelElm.GetParent

            Dim cIZEnvelope As IZPart
            cIZEnvelope = cIZAssembly.CreatePart()

            Dim cIZEnvSrfMgr As IZPartFeatureMgr
            cIZEnvSrfMgr = cIZEnvelope

            cIZEnvelope.KernelType = eZKernelType.Z_KERNEL_PARASOLID

            ' The arrays start at zero, so the surface frame sits at the part origin with its
            ' normal along Z and its X direction along X. The surface therefore lies in the XY
            ' plane until ApplyCut repositions it.
            Dim uOrgin(2) As Double

            Dim uZAxis(2) As Double
            uZAxis(2) = 1.0

            Dim uXAxis(2) As Double
            uXAxis(0) = 1.0

            cIZEnvSrfMgr.CreateRectangularSurface(uOrgin, uZAxis, uXAxis, dSize, dSize)
            cIZEnvelope.Update()
            cIZEnvelope.Regenerate()

            cIZSurf = cIZEnvelope
        End If

        ' Silent mode is switched on for the load and is not switched back off here.
        If cIZSurf Is Nothing Then
            Dim cIZBaseAppSetups As IZBaseAppSetups
            cIZBaseAppSetups = m_cIZBaseApp
            cIZBaseAppSetups.SilentMode = True

            Dim sLibFolder As String = Utils.GetLibraryFolder

            ' The folder is joined to the file name with no separator added, so GetLibraryFolder
            ' must return a path ending in one.
            Dim sIcsFile As String = sLibFolder + "SurfCut.ics"
            If File.Exists(sIcsFile) = True Then

                ' SetSurfaceSBox catches its own errors, so an exception here can only come from
                ' GetParent or the file load. In that case cIZSurf stays Nothing.
                Try
                    Dim cIZAssembly As IZAssembly
                    cIZAssembly = cIZSteelElm.GetParent

                    cIZSurf = cIZAssembly.AddChildFromExternalFile(sIcsFile, False)
                    SetSurfaceSBox(cIZSurf, dSize)
                Catch ex As Exception

                End Try
            End If

        End If

        Return cIZSurf
    End Function

    ''' <summary>
    ''' Sets width and length on the loaded part's size box and updates it. It then does the same on
    ''' the first child and updates the parent again. Errors are swallowed, so a failure on the
    ''' child still leaves the outer resize in place.
    ''' </summary>
    Private Sub SetSurfaceSBox(ByVal cIZSurf As IZElement, ByVal dVal As Double)
        Try
            Dim cIZBox As IZSizeBox
            cIZBox = cIZSurf
            cIZBox.Width = dVal
            cIZBox.Length = dVal

            Dim cIZPart As IZPart
            cIZPart = cIZSurf
            cIZPart.Update()

            Dim cIZChld As Object
            cIZChld = cIZSurf.GetChildren

            If Not cIZChld Is Nothing Then
                Dim cIZC As IZElement
                cIZC = cIZChld(0)

                cIZBox = cIZC
                cIZBox.Width = dVal
                cIZBox.Length = dVal

                cIZPart = cIZSurf
                cIZPart.Update()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Places cIZSurf relative to its parent with cIZMtrx, subtracts it from the steel part, and
    ''' tags the resulting boolean feature. Returns that feature, or Nothing if any step throws.
    ''' Both elements must be parts, because they are cast to IZPart for the boolean.
    ''' </summary>
    Private Function ApplyCut(ByVal cIZSteelElm As IZElement, ByVal cIZSurf As IZElement, ByVal cIZMtrx As IZMathMatrix, ByVal iEndIndex As Integer) As IZElement
        Dim cIZCutFeature As IZElement = Nothing

        Try
            Dim cIZSceneElement As IZSceneElement
            cIZSceneElement = cIZSurf
            cIZSceneElement.SetTransformToParent(cIZMtrx)

            Dim cIZBoolean1, cIZBoolean2 As IZPart
            cIZBoolean1 = cIZSteelElm
            cIZBoolean2 = cIZSurf

            cIZCutFeature = cIZBoolean1.Boolean(cIZBoolean2, eZOperationType.Z_SUBTRACT)

            ' Tagging comes after the boolean because the attributes belong to the new feature,
            ' not to the surface.
            SetCutAttribute(cIZCutFeature, iEndIndex)

        Catch ex As Exception

        End Try

        Return cIZCutFeature
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object: True when tagging completes, and
    ''' Nothing when an exception is caught.
    ''' </summary>
    Private Function SetCutAttribute(ByVal cIZCutFeature As IZElement, ByVal iEndIndex As Integer)
        Try
            cIZCutFeature.Name = "EndCut"
            Dim cIZAttributeMgr As IZAttributeMgr
            cIZAttributeMgr = cIZCutFeature.AttributeMgr

            Dim cIZCutSteelAttributeSet As IZAttributeSet
            cIZCutSteelAttributeSet = Nothing

            ' Any existing "IPROCutSteel" set is removed so re-tagging a feature starts from a
            ' fresh set. The inner Try lets creation go ahead even when the lookup throws.
            Try
                cIZCutSteelAttributeSet = cIZAttributeMgr.GetAttributeSet("IPROCutSteel")

                If cIZCutSteelAttributeSet Is Nothing = False Then
                    cIZCutSteelAttributeSet = Nothing
                    cIZAttributeMgr.RemoveAttributeSet("IPROCutSteel")
                End If
            Catch ex As Exception

            End Try

            cIZCutSteelAttributeSet = cIZAttributeMgr.CreateAttributeSet("IPROCutSteel")
            If cIZCutSteelAttributeSet Is Nothing = False Then
                cIZCutSteelAttributeSet.Add("EndIndex", iEndIndex, False)
                cIZCutSteelAttributeSet.Add("TaskID", m_strTaksID, False)
            End If
            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Removes connectors from one end of the steel element. For end 0 it removes those named
    ''' "IPROSteels_N (B…" and then the connector at index 0. For end 1 it removes those named
    ''' "IPROSteels_N (T…" and then the end connector. Any other iEnd value changes nothing.
    ''' </summary>
    Private Sub RemoveConnectors(ByVal cIZSteelElm As IZElement, ByVal iEnd As Integer)

        Dim cIZConnMgr As IZConnectorMgr
        cIZConnMgr = cIZSteelElm

        ' Rimuovo i giunti variablii

        If iEnd = 0 Then
            Dim i As Integer
            ' Walking down from the last index means each removal shifts only entries that have
            ' already been checked.
            For i = cIZConnMgr.GetConnectorsCount - 1 To 0 Step -1
                Dim strConnName As String = cIZConnMgr.GetConnectorNameByIndex(i)
                If strConnName.StartsWith("IPROSteels_N (B") = True Then
                    cIZConnMgr.RemoveConnectorByIndex(i)
                End If
            Next

            Dim iConnId As Integer
            iConnId = cIZConnMgr.GetConnectorIdByIndex(0)

            cIZConnMgr.RemoveConnector(iConnId)
        End If

        If iEnd = 1 Then
            Dim i As Integer
            ' Example: with [start, end, "IPROSteels_N (T1)"], this loop drops index 2, the count
            ' becomes 2, and the connector at index 1 is removed below.
            For i = cIZConnMgr.GetConnectorsCount - 1 To 0 Step -1
                Dim strConnName As String = cIZConnMgr.GetConnectorNameByIndex(i)
                If strConnName.StartsWith("IPROSteels_N (T") = True Then
                    cIZConnMgr.RemoveConnectorByIndex(i)
                End If
            Next

            Dim iConnId As Integer
            ' The end connector follows the start connector at index 1. Once end 0's connectors
            ' have been removed, it is the only connector left.
            Dim iEndConnIndex As Integer = 1
            If cIZConnMgr.GetConnectorsCount = 1 Then iEndConnIndex = 0
            iConnId = cIZConnMgr.GetConnectorIdByIndex(iEndConnIndex)

            cIZConnMgr.RemoveConnector(iConnId)
        End If

    End Sub
#End Region

#Region "Metodi di modifica dell'espressione della posizione dello Shape per inserimento tagli"
    ''' <summary>
    ''' Reads the shape's current position and rotation first, then blanks every position and
    ''' rotation expression, then writes the saved values back. The shape keeps its placement as
    ''' fixed numbers that no longer follow expressions. Component collections here are indexed from
    ''' 1.
    ''' </summary>
    Private Sub ClearPositionExpression(ByVal [shape] As Object)
        Dim dX, dY, dZ As Double
        Utils.GetShapePosition([shape], dX, dY, dZ)
        Dim dRotX, dRotY, dRotZ, dRotAngle As Double
        Utils.GetShapeRotation([shape], dRotX, dRotY, dRotZ, dRotAngle)
        Dim triPosition As Object = [shape].Components(IronCAD.EyeShapeComponentTypes.triPosition).Item(1)
        ' Removes X,Y,Z expressions:
        triPosition.Variable(IronCAD.EyePositionAndAnchorComponentVariables.triX).expression = ""
        triPosition.Variable(IronCAD.EyePositionAndAnchorComponentVariables.triY).expression = ""
        triPosition.Variable(IronCAD.EyePositionAndAnchorComponentVariables.triZ).expression = ""
        ' Removes RotX, RotY, RotZ and RotParam expressions:
        triPosition.Variable(IronCAD.EyePositionAndAnchorComponentVariables.triRotX).Expression = ""
        triPosition.Variable(IronCAD.EyePositionAndAnchorComponentVariables.triRotY).Expression = ""
        triPosition.Variable(IronCAD.EyePositionAndAnchorComponentVariables.triRotZ).Expression = ""
        triPosition.Variable(IronCAD.EyePositionAndAnchorComponentVariables.triRotAngle).Expression = ""
        'reset position and rot:
        Utils.SetShapePosition(shape, dX, dY, dZ)
        Utils.SetShapeRotation(shape, dRotX, dRotY, dRotZ, dRotAngle)
    End Sub
#End Region


    ''' <summary>
    ''' Tags the instance of the shape's last child, taking Count as the 1-based index of the most
    ''' recently added child. The tag is a new variable component holding "IronPRO", "EndTaperCut",
    ''' 0, the end index and the task id, and the instance is renamed "EndCut".
    ''' </summary>
    Private Sub SetCutVariable(ByVal objTShapeSteel As Object, ByVal iIndexEnd As Integer)
        Dim objTVariableTShape As Object
        objTVariableTShape = objTShapeSteel.childshapes.item(objTShapeSteel.childshapes.count)
        Dim objTInstTVariableTShape As Object
        objTInstTVariableTShape = objTVariableTShape.instanceshape
        Dim objTVariableTShapeVar As Object
        objTVariableTShapeVar = objTInstTVariableTShape.Components(IronCAD.EyeShapeComponentTypes.triVariable).Add()
        objTVariableTShapeVar.Variable(IronCAD.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objTVariableTShapeVar.Variable(IronCAD.EyeVariableComponentVariables.triName, 1).Value = "EndTaperCut"
        objTVariableTShapeVar.Variable(IronCAD.EyeVariableComponentVariables.triNumber, 1).Value = 0
        objTVariableTShapeVar.Variable(IronCAD.EyeVariableComponentVariables.triNumber, 2).Value = iIndexEnd
        objTVariableTShapeVar.Variable(IronCAD.EyeVariableComponentVariables.triName, 3).Value = m_strTaksID
        objTInstTVariableTShape.Name = "EndCut"
    End Sub

    ''' <summary>
    ''' The old colour is saved as text in name slot 5 only when it differs from iColor. Example: a
    ''' part coloured 255 highlighted with 65280 saves "255". A second call with 65280 leaves "255"
    ''' intact, so ResetPartColor can still restore the original.
    ''' </summary>
    Private Sub SetPartColor(ByVal objPart As Object, ByVal iColor As Integer)
        Dim objPartSteelFinish As Object
        objPartSteelFinish = objPart.Components(IronCAD.EyeShapeComponentTypes.triShapeFinish).item(1)
        Dim objPartSteelFinishSurf As Object
        objPartSteelFinishSurf = objPartSteelFinish.SurfaceFinish
        Dim objPartSteelVar As Object
        objPartSteelVar = objPart.Components(IronCAD.EyeShapeComponentTypes.triVariable).Item(1)
        If iColor <> objPartSteelFinishSurf.SurfaceColor Then
            objPartSteelVar.Variable(IronCAD.EyeVariableComponentVariables.triName, 5).Value = objPartSteelFinishSurf.SurfaceColor.ToString
        End If
        objPartSteelFinishSurf.SurfaceColor = iColor
        objPart.update
        objPart.page.update
    End Sub

    Private Sub ResetPartColor(ByVal objPart As Object)
        Try
            Dim objPartSteelFinish As Object
            objPartSteelFinish = objPart.Components(IronCAD.EyeShapeComponentTypes.triShapeFinish).item(1)
            Dim objPartSteelFinishSurf As Object
            objPartSteelFinishSurf = objPartSteelFinish.SurfaceFinish
            Dim objPartSteelVar As Object
            objPartSteelVar = objPart.Components(IronCAD.EyeShapeComponentTypes.triVariable).Item(1)
            ' If slot 5 holds no number, colours are left unchanged; any saved number, 0 (black)
            ' included, is restored. The slot is cleared, so a second reset does nothing.
            Dim strOldColor As String = CStr(objPartSteelVar.Variable(IronCAD.EyeVariableComponentVariables.triName, 5).Value)
            Dim OldColor As Integer = Val(strOldColor)
            objPartSteelVar.Variable(IronCAD.EyeVariableComponentVariables.triName, 5).Value = ""

            If IsNumeric(strOldColor) Then
                objPartSteelFinishSurf.SurfaceColor = OldColor
            End If

            'resetta colore anche alle finiture degli inserti
            Dim objLinks As Object
            ' The restored colour is also applied to every linked part's finish, indexed 1 to
            ' Count, with Count read once before the loop.
            objLinks = objPart.Links
            If Not (objLinks Is Nothing) Then
                Dim i As Integer = 1
                Dim iNumLinks As Integer = objLinks.Count
                Do While (i <= iNumLinks)
                    Dim objLinkPart As Object 'iplink
                    objLinkPart = objLinks.Item(i)

                    objPartSteelFinish = objLinkPart.Components(IronCAD.EyeShapeComponentTypes.triShapeFinish).item(1)
                    objPartSteelFinishSurf = objPartSteelFinish.SurfaceFinish

                    If IsNumeric(strOldColor) Then
                        objPartSteelFinishSurf.SurfaceColor = OldColor
                    End If
                    objLinkPart.update
                    i = i + 1
                Loop
            End If

            objPart.update
            objPart.page.update
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Treats the plane as the set of points p with n·p = d, where d = n·posPlane. It solves posRay
    ''' + u·vecRay for u = (d − n·posRay)/(n·vecRay). Example: normal (0,0,1) through (0,0,5) and a
    ''' ray from (1,2,0) along (0,0,2) give u = 2.5 and the point (1,2,5).
    ''' </summary>
    Private Function FindRayPlaneIntersection(ByVal posRay As ICVector4d, ByVal vecRay As ICVector4d, ByVal posPlane As ICVector4d, ByVal vecPlane As ICVector4d) As ICVector4d
        Dim dDot As Double
        Dim dD As Double
        Dim dU As Double
        Dim posIntersection As ICVector4d = Nothing

        dDot = vecPlane.Dot(vecRay)

        ' Se non c'è intersezione torna NULL
        If Math.Abs(dDot) > 0.00001 Then
            posIntersection = New ICVector4d
            dD = (vecPlane.X * posPlane.X) + (vecPlane.Y * posPlane.Y) + (vecPlane.Z * posPlane.Z)
            dU = -(vecPlane.Dot(posRay) - dD) / dDot
            posIntersection.SetPosition(posRay.X + (vecRay.X * dU), posRay.Y + (vecRay.Y * dU), posRay.Z + (vecRay.Z * dU))
        End If

        Return posIntersection
    End Function

#Region "Taglio Sagoma"
    ''' <summary>
    ''' Builds a cut shape from the reference and target steels and drops its position expressions.
    ''' It places the shape with the matrix from setDrillPositionNew, makes its sweep subtractive,
    ''' and tags it the same way as SetCutVariable, but with "EndCut" and iType in number slot 2.
    ''' </summary>
    Private Sub AddFinalCutToWindSteelNew(ByVal objSteelToCut As Object, ByVal objRefSteel As Object, ByVal iType As Object)

        Dim objProfile As Object
        Dim objShape As Object
        objProfile = GetIShapeSteel(objRefSteel)

        objShape = CreateCutWindShape(objRefSteel, objSteelToCut)
        ' Expressions are cleared before the transform below, so the shape's placement comes from
        ' the matrix alone.
        Call Utils.ClearShapeExpressionPosition(objShape)
        Dim cIZMatr As ICApiIronCAD.IZMathMatrix
        cIZMatr = setDrillPositionNew(objSteelToCut, objProfile)
        Dim cIZElmCut As ICApiIronCAD.IZElement
        cIZElmCut = Utils.XformShapeToIZElement(objShape)
        Dim cIZCSelms As ICApiIronCAD.IZSceneElement
        cIZCSelms = cIZElmCut
        cIZCSelms.SetPositionTransform(cIZMatr)

        objShape.Components(IronCAD.EyeShapeComponentTypes.triSweep).Item(1).Variable(IronCAD.EyeSolidComponentVariables.triOperationType) = IronCAD.EyeShapeOperationTypes.triSubtract

        Dim objTVariableTShape As Object
        objTVariableTShape = objShape.Components(IronCAD.EyeShapeComponentTypes.triVariable).Add()
        objTVariableTShape.Variable(IronCAD.EyeVariableComponentVariables.triName, 0).Value = "IronPRO"
        objTVariableTShape.Variable(IronCAD.EyeVariableComponentVariables.triName, 1).Value = "EndCut"
        objTVariableTShape.Variable(IronCAD.EyeVariableComponentVariables.triNumber, 1).Value = 0
        objTVariableTShape.Variable(IronCAD.EyeVariableComponentVariables.triNumber, 2).Value = iType
        objTVariableTShape.Variable(IronCAD.EyeVariableComponentVariables.triName, 3).Value = m_strTaksID
        objShape.Name = "EndCut"

    End Sub
#End Region


End Class
