' Removes or creates position-driving attachments between steel shapes in a CAD scene, working
' through both its COM shape tree and its scene-element API. RemoveAttachmentExpressions resolves
' a steel and clears the position expressions on the steel itself. It then casts rays from the
' steel's midpoint toward both ends to find touching elements, and clears the expressions on those
' that reference the steel's system path. SetAttachmentExpressions compares the connectors of
' every pair of given shapes and attaches the closest pair whose directions coincide, if they lie
' within a tolerance. Both entry points set the application, page and scene fields that the
' private helpers read, reset the shared success counter and return it.
Imports System.Math
Imports interop

Public Class IPROAttachmentsMgr
    ''' <summary>
    ''' COM application and page of the shape being processed; both entry points set them, and the
    ''' helpers use the page for unit conversion and the tree lookup.
    ''' </summary>
    Dim m_objICApp As Object
    Dim m_objPage As Object

    ''' <summary>
    ''' Scene-level application object. It is read from one COM application property, with a second
    ''' property as fallback, and is then cast to the math, document and connector interfaces.
    ''' </summary>
    Dim m_cIZBase As ICApiIronCAD.IZBaseApp
    Dim m_objTShapeSelSteel As Object
    Dim m_cIZSelSteelElm As ICApiIronCAD.IZElement
    ''' <summary>
    ''' Size box of the steel's profile shape. GetSizeBox writes its length into m_dblW1, its width
    ''' into m_dblW2 and its height into m_dblLen, so m_dblLen is the extrusion length along local Z
    ''' and is treated as millimetres when converted.
    ''' </summary>
    Dim m_dblW1 As Double
    Dim m_dblW2 As Double
    Dim m_dblLen As Double = 0.0
    ''' <summary>
    ''' Count of expressions cleared or attachments made during the current entry call. It is reset
    ''' at the start of each entry call and is also incremented inside RemoveShapeAttachExpression.
    ''' </summary>
    Dim m_iSuccessCount As Integer
    ''' <summary>
    ''' Global end points of the steel's axis, filled by GetGlobalFinalPoints.
    ''' </summary>
    Dim m_cPtStart As ICAOCommon.ICVector4d
    Dim m_cPtEnd As ICAOCommon.ICVector4d
    Dim m_cPtDir As ICAOCommon.ICVector4d

    ''' <summary>
    ''' The steel to work on when RemoveAttachmentExpressions gets Nothing: its IZ element and tree shape.
    ''' </summary>
    Public WriteOnly Property SteelIZElement() As ICApiIronCAD.IZElement
        Set(ByVal value As ICApiIronCAD.IZElement)
            m_cIZSelSteelElm = value
        End Set
    End Property
    Public WriteOnly Property SteelTShape() As Object
        Set(ByVal value As Object)
            m_objTShapeSelSteel = value
        End Set
    End Property

    ''' <summary>
    ''' Takes a shape or, when given Nothing, the instance shape of the tree shape set through
    ''' SteelTShape. It returns one for the steel itself if it had expressions, plus one for each
    ''' touching element whose expression references the steel. It returns 0 when the shape is not
    ''' recognized as a steel.
    ''' </summary>
    Public Function RemoveAttachmentExpressions(ByVal objShape As Object) As Integer

        If objShape Is Nothing Then objShape = m_objTShapeSelSteel.instanceshape
        m_objICApp = objShape.application
        m_objPage = objShape.page
        ' Each lookup is wrapped so that a missing property does not abort the call; the second
        ' lookup runs only if the first left the field empty.
        Try
            'Get the ICAD Application
            m_cIZBase = m_objICApp.ZIronCADApp
        Catch ex As Exception

        End Try
        Try
            If m_cIZBase Is Nothing Then
                m_cIZBase = m_objICApp.ZInovateApp
            End If
        Catch ex As Exception

        End Try


        m_iSuccessCount = 0
        ' The steel is re-resolved from the page tree so that its tree shape and scene element
        ' both match objShape, replacing any values set through the properties.
        m_cIZSelSteelElm = Nothing
        m_objTShapeSelSteel = XFormShapeToTreeShape(m_objPage.shape.childshapes, objShape)
        m_cIZSelSteelElm = XFormTShapeToIZElement(m_cIZBase.ActiveDoc, m_objTShapeSelSteel)

        'Check if selection is an IPRO Steel
        If (isAnIronPROSteel(m_objTShapeSelSteel.instanceshape) = True) Then

            'Check if exists "position" expression
            Dim strX As String = ""
            Dim strY As String = ""
            Dim strZ As String = ""
            Dim strRX As String = ""
            Dim strRY As String = ""
            Dim strRZ As String = ""
            Dim strRAngle As String = ""

            ' Read before any clearing, so bHasPosExpr reflects the state on entry.
            Dim bHasPosExpr As Boolean = GetShapePositionExpression(m_objTShapeSelSteel.instanceshape, strX, strY, strZ, strRX, strRY, strRZ, strRAngle)

            Dim obj As Object = GetIShapeSteel(m_objTShapeSelSteel.instanceshape)
            ' Must run before GetGlobalFinalPoints, which places the end point at m_dblLen along
            ' local Z.
            GetSizeBox(obj, m_dblW1, m_dblW2, m_dblLen)
            m_cPtStart = New ICAOCommon.ICVector4d
            m_cPtEnd = New ICAOCommon.ICVector4d
            m_cPtDir = New ICAOCommon.ICVector4d
            GetGlobalFinalPoints(m_objTShapeSelSteel.instanceshape, m_cPtStart, m_cPtEnd)

            m_cPtDir.SetPositionFromPoints(m_cPtStart.X, m_cPtEnd.X, m_cPtStart.Y, m_cPtEnd.Y, m_cPtStart.Z, m_cPtEnd.Z)
            m_cPtDir.Normalize()

            ' Midpoint of the axis. For example, start (0,0,0) and end (0,0,1000) give (0,0,500),
            ' which is converted from millimetres to inches (500 / 25.4 ≈ 19.69) before becoming a
            ' scene math point.
            Dim dMidX As Double = (m_cPtEnd.X + m_cPtStart.X) / 2
            Dim dMidY As Double = (m_cPtEnd.Y + m_cPtStart.Y) / 2
            Dim dMidZ As Double = (m_cPtEnd.Z + m_cPtStart.Z) / 2

            'Get The Connections

            Dim cPtTop() As Double = New Double(2) {}
            Dim cElmCheck() As ICApiIronCAD.IZElement = Nothing
            Dim cElmCheckLow() As ICApiIronCAD.IZElement = Nothing
            Dim cZMath As ICApiIronCAD.IZMathUtility = m_cIZBase
            Dim cUtils As New ICAOCommon.UnitUtils
            ' Length and width are converted as well: the width becomes the ray radius, and the
            ' length places the far end used by the second ray.
            Dim dblLen As Object = cUtils.ConvertUnits(m_objPage, m_dblLen, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches)
            Dim dblW2 As Object = cUtils.ConvertUnits(m_objPage, m_dblW2, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches)
            cPtTop(0) = cUtils.ConvertUnits(m_objPage, dMidX, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches)
            cPtTop(1) = cUtils.ConvertUnits(m_objPage, dMidY, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches)
            cPtTop(2) = cUtils.ConvertUnits(m_objPage, dMidZ, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches)
            Dim cPtVert As ICApiIronCAD.IZMathPoint = cZMath.CreateMathPoint(cPtTop)
            ' Two ray tests run from the same midpoint. Direction 0 is based on the element's
            ' origin and direction 1 on its far end, so elements at either end are found; each
            ' result is Nothing when nothing qualifies.
            cElmCheck = GetElementsConnected(m_cIZSelSteelElm, cPtVert, dblW2, dblLen, 0)
            cElmCheckLow = GetElementsConnected(m_cIZSelSteelElm, cPtVert, dblW2, dblLen, 1)

            ' The steel's own expressions are cleared only after both ray tests, and its current
            ' placement is kept.
            If bHasPosExpr Then
                m_iSuccessCount += 1
                Call ClearPositionExpression(m_objTShapeSelSteel.instanceshape)
            End If


            If (cElmCheck IsNot Nothing) Then
                Call RemoveShapeAttachExpression(cElmCheck, m_objTShapeSelSteel)
            End If
            If (cElmCheckLow IsNot Nothing) Then
                Call RemoveShapeAttachExpression(cElmCheckLow, m_objTShapeSelSteel)
            End If

            ' A single page update after all the edits refreshes the scene.
            m_objPage.update()


            RemoveAttachmentExpressions = m_iSuccessCount
        Else
        End If
    End Function

    ''' <summary>
    ''' For each pair (i, j) with i &lt; j, every pair is tested once: shape i is the reference and
    ''' shape j is attached to it. dToll is compared with distances in millimetres. Returns the
    ''' number of attachments made; an empty array returns 0 without touching any field.
    ''' </summary>
    Public Function SetAttachmentExpressions(ByVal objTShapes() As Object, ByVal dToll As Double) As Integer

        If (objTShapes.Length > 0 = True) Then

            m_iSuccessCount = 0

            m_objICApp = objTShapes(0).instanceshape.application
            m_objPage = objTShapes(0).instanceshape.page

            Try
                'Get the ICAD Application
                m_cIZBase = m_objICApp.ZIronCADApp
            Catch ex As Exception

            End Try
            Try
                If m_cIZBase Is Nothing Then
                    m_cIZBase = m_objICApp.ZInovateApp
                End If
            Catch ex As Exception

            End Try

            ' The reference element and its global matrix are taken from shape i before its
            ' connectors are compared with those of every later shape.
            For iCounter As Integer = 0 To objTShapes.Length - 1

                m_objTShapeSelSteel = objTShapes(iCounter)
                m_cIZSelSteelElm = XFormTShapeToIZElement(m_cIZBase.ActiveDoc, m_objTShapeSelSteel)

                'Check intersections of all previous shape
                Dim iSceneElement1 As ICApiIronCAD.IZSceneElement = m_cIZSelSteelElm
                Dim igmtxt As ICApiIronCAD.IZMathMatrix = iSceneElement1.GetTransformToGlobal
                Dim iZMath As ICApiIronCAD.IZMathUtility = m_cIZBase
                Dim iCoord1(2) As Double

                iCoord1(0) = 0
                iCoord1(1) = 0
                iCoord1(2) = 1

                For jCounter As Integer = (iCounter + 1) To objTShapes.Length - 1
                    ' Reset for each target so each pair picks its own nearest connector pair.
                    ' 10^16 exceeds any practical distance, so any qualifying pair replaces it.
                    Dim dMinDist As Double = 10 ^ 16
                    Dim iIdxMin As Integer = -1
                    Dim iIdxPt As Integer = -1
                    Dim objTshapeTAtt As Object = objTShapes(jCounter)
                    Dim cPtStart As ICAOCommon.ICVector4d

                    cPtStart = GetGlobalStartPoint(objTshapeTAtt.instanceshape)

                    Dim cElTAtt As ICApiIronCAD.IZElement = XFormTShapeToIZElement(m_cIZBase.ActiveDoc, objTshapeTAtt)
                    Dim cSceneEl2 As ICApiIronCAD.IZSceneElement = cElTAtt
                    Dim cMtxtTAtt As ICApiIronCAD.IZMathMatrix = cSceneEl2.GetTransformToGlobal

                    ' The same scene elements are cast to connector managers to enumerate their
                    ' connectors by index.
                    Dim m_cIZConnectorMgr1 As ICApiIronCAD.IZConnectorMgr = m_cIZSelSteelElm
                    Dim m_cIZConnectorMgr2 As ICApiIronCAD.IZConnectorMgr = cElTAtt
                    For i1 As Integer = 0 To m_cIZConnectorMgr1.GetConnectorsCount - 1
                        Dim cImPt1 As ICApiIronCAD.IZMathPoint = m_cIZConnectorMgr1.GetConnectorPositionByIndex(i1)
                        ' Connector position and transform are moved into global coordinates with
                        ' the element's global matrix before comparison.
                        cImPt1.TransformBy(igmtxt)

                        Dim cIMtxt As ICApiIronCAD.IZMathMatrix = m_cIZConnectorMgr1.GetConnectorTransformByIndex(i1)
                        cIMtxt.MultiplyBy(igmtxt)

                        Dim cImtic4d As ICAOCommon.ICMatrix4d = GetMatrix4dFromArray(cIMtxt.Data, m_objPage)
                        Dim cVec4D As New ICAOCommon.ICVector4d
                        Dim dAng As Double
                        ' The connector direction is its local Z axis: the unit vector (0,0,1)
                        ' rotated by the axis and angle extracted from the global connector
                        ' transform.
                        cImtic4d.GetVectorAxisAndAngle(cVec4D, dAng)
                        Dim cVecPt As New ICAOCommon.ICVector4d
                        cVecPt.SetPosition(0, 0, 1)
                        cVecPt.RotateAboutArbitraryAxis(cVec4D, dAng)

                        Dim cUtils As New ICAOCommon.UnitUtils
                        ' Positions arrive in inches and are converted to millimetres, so the
                        ' distance matches dToll.
                        Dim xP1 As Double = cUtils.ConvertUnits(m_objPage, cImPt1.X, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)
                        Dim yP1 As Double = cUtils.ConvertUnits(m_objPage, cImPt1.Y, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)
                        Dim zP1 As Double = cUtils.ConvertUnits(m_objPage, cImPt1.Z, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)


                        Dim cPosPt1 As New ICAOCommon.ICVector4d
                        cPosPt1.SetPosition(xP1, yP1, zP1)

                        For i2 As Integer = 0 To m_cIZConnectorMgr2.GetConnectorsCount - 1
                            Dim cImPt2 As ICApiIronCAD.IZMathPoint = m_cIZConnectorMgr2.GetConnectorPositionByIndex(i2)
                            cImPt2.TransformBy(cMtxtTAtt)

                            Dim cIMtxt2 As ICApiIronCAD.IZMathMatrix = m_cIZConnectorMgr2.GetConnectorTransformByIndex(i2)
                            cIMtxt2.MultiplyBy(cMtxtTAtt)

                            Dim cImtic4d2 As ICAOCommon.ICMatrix4d = GetMatrix4dFromArray(cIMtxt2.Data, m_objPage)

                            ' cVec4D and dAng are reused here, but cVecPt was already computed
                            ' from them, so the outer connector's direction is kept.
                            cImtic4d2.GetVectorAxisAndAngle(cVec4D, dAng)
                            Dim cVecPt2 As New ICAOCommon.ICVector4d
                            cVecPt2.SetPosition(0, 0, 1)
                            cVecPt2.RotateAboutArbitraryAxis(cVec4D, dAng)

                            Dim xP2 As Double = cUtils.ConvertUnits(m_objPage, cImPt2.X, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)
                            Dim yP2 As Double = cUtils.ConvertUnits(m_objPage, cImPt2.Y, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)
                            Dim zP2 As Double = cUtils.ConvertUnits(m_objPage, cImPt2.Z, ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)

                            Dim cPosPt2 As New ICAOCommon.ICVector4d
                            cPosPt2.SetPosition(xP2, yP2, zP2)

                            Dim dDist As Double = CalcPointDistance(cPosPt1, cPosPt2)

                            Dim dAngBet As Double = cVecPt2.AngleBetween(cVecPt)

                            Dim nColinear As ICAOCommon.ICVector4d.ICColinearStatus = cVecPt2.GetColinearStatus(cVecPt)

                            ' A pair qualifies only when the two connector Z axes are coincident;
                            ' among those the smallest distance wins. For example, distances of 3
                            ' mm and 0.5 mm select the 0.5 mm pair.
                            If (dDist < dMinDist And nColinear = ICAOCommon.ICVector4d.ICColinearStatus.icCLNRPall_TheVectorsAreCoincident) Then
                                dMinDist = dDist
                                iIdxMin = i1
                                iIdxPt = i2
                            End If

                        Next
                    Next

                    ' Attach only when a coincident pair was found and its distance is within
                    ' tolerance. With dToll 1, the 0.5 mm pair attaches, and a best pair at 3 mm
                    ' would not.
                    If (dMinDist <= dToll And (iIdxMin >= 0 And iIdxPt >= 0)) Then

                        m_iSuccessCount += 1
                        ' The indices are connector positions in each element's own list, with the
                        ' reference element passed first.
                        Call SetConnector.AttachElements(m_cIZSelSteelElm, cElTAtt, iIdxMin, iIdxPt)

                    End If

                Next

            Next

            SetAttachmentExpressions = m_iSuccessCount
        Else
        End If
    End Function

    Private Sub SetAttachmentExpression(ByVal objTShapeRef As Object, ByVal objTShapeToAttach As Object, ByVal iIdxPt As Integer)
        Dim iResult As Integer = getParentLevel(objTShapeRef, objTShapeToAttach)

        If (iResult = 0) Then

        ElseIf (iResult > 0) Then

        End If


    End Sub

    Private Function getParentLevel(ByVal objTShapeRef As Object, ByVal objTShapeToAttach As Object) As Integer
        getParentLevel = 0

        Dim objtTS As Object = objTShapeRef.parent

        Do
            Try
                If (Not (objtTS.instanceshape.SystemID = 0)) Then
                    getParentLevel += 1
                End If
                objtTS = objtTS.parent
            Catch ex As Exception
                Exit Do
            End Try
        Loop While (objtTS.name <> "")

        Dim iLevTSfin As Integer = 0

        objtTS = objTShapeToAttach.parent

        Do
            Try
                If (Not (objtTS.instanceshape.SystemID = 0)) Then
                    iLevTSfin += 1
                End If
                objtTS = objtTS.parent
            Catch ex As Exception
                Exit Do
            End Try
        Loop While (objtTS.name <> "")

        getParentLevel = getParentLevel - iLevTSfin

    End Function

    ''' <summary>
    ''' Maps each ray-test element back to its tree shape and clears its position expressions when
    ''' its X expression starts with "FRAME" and contains a "Parent\..." path ending in the steel's
    ''' system name. Each cleared shape adds one to m_iSuccessCount, and an exception on one element
    ''' is swallowed so the rest are still checked.
    ''' </summary>
    Private Sub RemoveShapeAttachExpression(ByVal cElms() As ICApiIronCAD.IZElement, ByVal objTShapeSteel As Object)

        Dim aSystemPath() As String = GetSystemPathName(objTShapeSteel)

        For iSyst As Integer = 0 To (cElms.Length - 1)
            Try
                Dim celm As ICApiIronCAD.IZElement = cElms(iSyst)
                Dim objTs As Object = XformIZElementToTShape(m_objPage, celm)

                If (objTs IsNot Nothing) Then

                    Dim strX As String = ""
                    Dim strY As String = ""
                    Dim strZ As String = ""
                    Dim strRX As String = ""
                    Dim strRY As String = ""
                    Dim strRZ As String = ""
                    Dim strRAngle As String = ""

                    If (GetShapePositionExpression(objTs.instanceshape, strX, strY, strZ, strRX, strRY, strRZ, strRAngle) = True) Then

                        If (strX.StartsWith("FRAME")) Then

                            For i As Integer = 0 To aSystemPath.Length - 1

                                Dim strSysPath As String = ""
                                ' Builds candidate paths from longest to shortest. For [beam, sub,
                                ' main], i=0 gives "Parent\main\sub\beam", i=1 gives
                                ' "Parent\sub\beam" and i=2 gives "Parent\beam"; the first path
                                ' found in strX clears the shape and ends the search.
                                For j As Integer = (aSystemPath.Length - 1 - i) To 0 Step -1
                                    strSysPath += "\" & aSystemPath(j)
                                Next
                                strSysPath = "Parent" & strSysPath

                                If (strX.Contains(strSysPath)) Then
                                    Call ClearPositionExpression(objTs.instanceshape)
                                    m_iSuccessCount += 1
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Returns the steel's system name followed by the system names of its ancestors, nearest
    ''' first. The walk stops at the first ancestor whose SystemID is 0, at an exception, or after a
    ''' parent with an empty name.
    ''' </summary>
    Private Function GetSystemPathName(ByVal objTShape As Object) As String()
        Dim aSystemPath(0) As String
        aSystemPath(0) = objTShape.instanceshape.systemname
        Dim objtTS As Object = objTShape.parent
        Do
            Try
                If (Not (objtTS.instanceshape.SystemID = 0)) Then
                    Array.Resize(aSystemPath, aSystemPath.Length + 1)
                    aSystemPath(aSystemPath.Length - 1) = objtTS.instanceshape.systemname
                    objtTS = objtTS.parent
                Else
                    Exit Do
                End If
            Catch ex As Exception
                Exit Do
            End Try
        Loop While (objtTS.name <> "")

        Return aSystemPath
    End Function

    ''' <summary>
    ''' Places the point at the profile shape's Z position on the steel's local axis, ignoring X and
    ''' Y, and maps it to global coordinates with the steel's global matrix.
    ''' </summary>
    Private Function GetGlobalStartPoint(ByVal objShapeSteel As Object) As ICAOCommon.ICVector4d
        Dim dblPosX As Double
        Dim dblPosY As Double
        Dim dblPosZ As Double
        Dim objIShape As Object = GetIShapeSteel(objShapeSteel)
        GetShapePosition(objIShape, dblPosX, dblPosY, dblPosZ)

        Dim cGlMtrx As ICAOCommon.ICMatrix4d = GetGlobalMtrxOfShape(objShapeSteel)
        Dim cPt As New ICAOCommon.ICVector4d
        cPt.SetPosition(0, 0, dblPosZ)
        cPt = cGlMtrx.MultiplyByPoint(cPt)

        GetGlobalStartPoint = cPt
    End Function

    Private Sub GetFinalPoints(ByVal objShape As Object, ByRef cVecStart As ICAOCommon.ICVector4d, ByRef cVecEnd As ICAOCommon.ICVector4d)

        Dim cGlMtrx As ICAOCommon.ICMatrix4d = GetMtrxOfShape(objShape)
        cVecStart.SetPosition(0, 0, 0)
        cVecEnd.SetPosition(0, 0, m_dblLen)

        cVecStart = cGlMtrx.MultiplyByPoint(cVecStart)
        cVecEnd = cGlMtrx.MultiplyByPoint(cVecEnd)

    End Sub

    ''' <summary>
    ''' The start is the local origin and the end is m_dblLen along local Z, both mapped to global
    ''' coordinates. m_dblLen must be set by GetSizeBox first; while it is 0, the end equals the
    ''' start.
    ''' </summary>
    Private Sub GetGlobalFinalPoints(ByVal objShape As Object, ByRef cVecStart As ICAOCommon.ICVector4d, ByRef cVecEnd As ICAOCommon.ICVector4d)

        Dim cGlMtrx As ICAOCommon.ICMatrix4d = GetGlobalMtrxOfShape(objShape)
        cVecStart.SetPosition(0, 0, 0)
        cVecEnd.SetPosition(0, 0, m_dblLen)

        cVecStart = cGlMtrx.MultiplyByPoint(cVecStart)
        cVecEnd = cGlMtrx.MultiplyByPoint(cVecEnd)

    End Sub

    ''' <summary>
    ''' Casts a ray from cPtInt with radius dSearchRadius and returns the distinct elements, other
    ''' than cIZElmMain, whose hit direction passes the colinearity filter, or Nothing when none do.
    ''' iDir 0 aims along the vector from the element's global origin to the point; any other value
    ''' aims from the transformed far end (0,0,dLen).
    ''' </summary>
    Private Function GetElementsConnected(ByVal cIZElmMain As ICApiIronCAD.IZElement, ByVal cPtInt As ICApiIronCAD.IZMathPoint, ByVal dSearchRadius As Double, ByVal dLen As Double, ByVal iDir As Integer) As ICApiIronCAD.IZElement()
        Dim aConnected() As ICApiIronCAD.IZElement = Nothing
        Dim m_cIZSceneElm As ICApiIronCAD.IZSceneElement = cIZElmMain
        Dim cPltEnd(2) As Double
        Dim dx As Double
        Dim dy As Double
        Dim dz As Double

        Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZBase
        Dim cMtxFin As ICApiIronCAD.IZMathMatrix = m_cIZSceneElm.GetTransformToGlobal
        cMtxFin.GetTranslation(dx, dy, dz)

        cPltEnd(0) = dx
        cPltEnd(1) = dy
        cPltEnd(2) = dz

        Dim cPStart As ICApiIronCAD.IZMathPoint = cIZMath.CreateMathPoint(cPltEnd)

        cPltEnd(0) = 0
        cPltEnd(1) = 0
        cPltEnd(2) = dLen

        Dim cPEnd As ICApiIronCAD.IZMathPoint = cIZMath.CreateMathPoint(cPltEnd)

        cPEnd.TransformBy(cMtxFin)

        ' Works on cPtInt.Copy rather than on the argument, because the caller passes the same
        ' point to both calls.
        cPtInt = cPtInt.Copy
        cPtInt.TransformBy(cMtxFin)

        If (iDir = 0) Then
            cPltEnd(0) = cPtInt.X - cPStart.X
            cPltEnd(1) = cPtInt.Y - cPStart.Y
            cPltEnd(2) = cPtInt.Z - cPStart.Z
        Else
            cPltEnd(0) = cPtInt.X - cPEnd.X
            cPltEnd(1) = cPtInt.Y - cPEnd.Y
            cPltEnd(2) = cPtInt.Z - cPEnd.Z
        End If


        'verifica che il vettore funzioni da rayTest
        Dim dbl As Double = (cPltEnd(0) ^ 2 + cPltEnd(1) ^ 2 + cPltEnd(2) ^ 2) ^ 0.5
        ' Normalizes the direction: for example, (3,0,4) has length 5 and becomes (0.6,0,0.8). A
        ' vector of near-zero length is left as it is.
        If (dbl > 0.00001) Then
            cPltEnd(0) = cPltEnd(0) * (1 / dbl)
            cPltEnd(1) = cPltEnd(1) * (1 / dbl)
            cPltEnd(2) = cPltEnd(2) * (1 / dbl)
        End If
        Dim cIVect As ICApiIronCAD.IZMathVector = cIZMath.CreateMathVector(cPltEnd)

        Dim cRayTestItem As ICApiIronCAD.ZRayTestContext = New ICApiIronCAD.ZRayTestContext
        Dim cRayResult As ICApiIronCAD.IZRayTestResult = Nothing
        Dim cRayResultEnt As ICApiIronCAD.IZRayTestEntityResult
        Dim iZDoc As ICApiIronCAD.IZSceneDocUtility = m_cIZBase.ActiveDoc

        ' Caps the number of hits at 100 and requests both entities and triangles.
        cRayTestItem.MaxHitNumber = 100
        'assegnazione alle proprietà del RayTest

        cRayTestItem.RayDirection = cIVect
        cRayTestItem.RayPoint = cPtInt
        cRayTestItem.RayRadius = dSearchRadius
        cRayTestItem.RayTestRequestTypes = ICApiIronCAD.ZRayTestRequestTypes.ZRayTestRequestTypeEntitiesAndTriangles

        Dim lSize As Long
        Dim cIZarray As ICApiIronCAD.IZArray = iZDoc.RayTest(cRayTestItem)

        If (cIZarray IsNot Nothing) Then

            ' Conteggio il numero di elementi passati da rayTEst 
            cIZarray.Count(lSize)

            ' Count fills lSize, and the results are then read by zero-based index.
            For i As Integer = 0 To lSize - 1
                cIZarray.Get(i, cRayResult)

                If (cRayResult IsNot Nothing) Then
                    cRayResultEnt = cRayResult
                    Debug.Print(cRayResult.NormalDirection.X & "  " & cRayResult.NormalDirection.Y & "   " & cRayResult.NormalDirection.Z)
                    Debug.Print(cRayResult.HitElement.Name)
                    ' Hits on the element itself are skipped.
                    If Not cIZElmMain.Id = cRayResult.HitElement.Id Then
                        ' The hit point is local to the hit element; GetGlobalCoordinates moves it
                        ' into global coordinates before the comparison.
                        Dim cPt As ICApiIronCAD.IZMathPoint = GetGlobalCoordinates(cRayResult)
                        Dim dbf As Double = ((cPt.X - cPtInt.X) ^ 2 + (cPt.Y - cPtInt.Y) ^ 2 + (cPt.Z - cPtInt.Z) ^ 2) ^ 0.5

                        If (dbf > 0.00001) Then
                            cPltEnd(0) = (cPtInt.X - cPt.X) * (1 / dbl)
                            cPltEnd(1) = (cPtInt.Y - cPt.Y) * (1 / dbl)
                            cPltEnd(2) = (cPtInt.Z - cPt.Z) * (1 / dbl)
                        End If

                        Dim cIVect2 As ICApiIronCAD.IZMathVector = cIZMath.CreateMathVector(cPltEnd)

                        Dim cVec1 As New ICAOCommon.ICVector4d
                        Dim cVec2 As New ICAOCommon.ICVector4d

                        cVec1.SetPosition(cIVect.X, cIVect.Y, cIVect.Z)
                        cVec2.SetPosition(cIVect2.X, cIVect2.Y, cIVect2.Z)
                        cVec2.Normalize()
                        Dim bStatusToAdd As Boolean = False

                        ' An element is kept when the vector back to the ray point is parallel to
                        ' the ray, or is opposite with an angle under 90 as reported by
                        ' AngleBetween.
                        If (cVec1.GetColinearStatus(cVec2) = ICAOCommon.ICVector4d.ICColinearStatus.icCLNRPall_TheVectorAreOposite) Then
                            Dim dblAng As Double = cVec1.AngleBetween(cVec2)

                            If (dblAng < 90) Then
                                bStatusToAdd = True
                            End If


                        End If
                        If (cVec1.GetColinearStatus(cVec2) = ICAOCommon.ICVector4d.ICColinearStatus.icCLNRPall_TheVectorsAreParallel) Then
                            bStatusToAdd = True

                        End If


                        If (bStatusToAdd = True) Then
                            ' A hit element is added once per Id; bToAdd becomes True when that Id
                            ' is already in the list.
                            If (aConnected Is Nothing) Then
                                Array.Resize(aConnected, 1)
                                aConnected(0) = cRayResult.HitElement
                            Else

                                Dim bToAdd As Boolean = False
                                For iRef As Integer = 0 To aConnected.Length - 1
                                    Dim cEL As ICApiIronCAD.IZElement = aConnected(iRef)
                                    If (cEL.Id = cRayResult.HitElement.Id) Then
                                        bToAdd = True
                                        Exit For
                                    End If
                                Next

                                If (bToAdd = False) Then
                                    Array.Resize(aConnected, aConnected.Length + 1)
                                    aConnected(aConnected.Length - 1) = cRayResult.HitElement
                                End If

                            End If


                        End If
                    End If
                End If
            Next

        End If


        Return aConnected
    End Function

    ''' <summary>
    ''' HitPoint is in the hit element's frame; it is transformed with that element's global matrix.
    ''' </summary>
    Private Function GetGlobalCoordinates(ByVal cZrayResult As ICApiIronCAD.IZRayTestResult) As ICApiIronCAD.IZMathPoint

        Dim m_cIZSceneElm As ICApiIronCAD.IZSceneElement = cZrayResult.HitElement
        Dim cPltEnd(2) As Double
        Dim cIZMath As ICApiIronCAD.IZMathUtility = m_cIZBase
        Dim cMtxFin As ICApiIronCAD.IZMathMatrix = m_cIZSceneElm.GetTransformToGlobal

        cPltEnd(0) = cZrayResult.HitPoint.X
        cPltEnd(1) = cZrayResult.HitPoint.Y
        cPltEnd(2) = cZrayResult.HitPoint.Z


        Dim cPStart As ICApiIronCAD.IZMathPoint = cIZMath.CreateMathPoint(cPltEnd)
        cPStart.TransformBy(cMtxFin)

        Return cPStart

    End Function

    ''' <summary>
    ''' Reads the seven position and rotation expressions of the shape's first position component
    ''' into the ByRef strings. Returns True when any of X, Y, Z or the three rotation-axis
    ''' expressions is non-empty; a rotation angle expression on its own leaves the default False.
    ''' </summary>
    Private Function GetShapePositionExpression(ByVal shape As Object, ByRef strX As String, ByRef strY As String, ByRef strZ As String, ByRef strRX As String, ByRef strRY As String, ByRef strRZ As String, ByRef strRAngle As String) As Boolean


        Dim p As Object = shape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)

        strX = p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).expression
        strY = p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).expression
        strZ = p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).expression

        strRX = p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Expression
        strRY = p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Expression
        strRZ = p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Expression
        strRAngle = p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Expression

        If (strX <> "" Or strY <> "" Or strZ <> "" Or strRX <> "" Or strRY <> "" Or strRZ <> "") Then
            GetShapePositionExpression = True
        Else

        End If

    End Function


    Private Sub SetShapePositionExpression(ByVal shape As Object, ByVal strX As String, ByVal strY As String, ByVal strZ As String, ByVal strRX As String, ByVal strRY As String, ByVal strRZ As String, ByVal strRAngle As String)


        Dim p As Object = shape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)

        If (strX <> "") Then
            p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).expression = strX
        End If

        If (strY <> "") Then
            p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).expression = strY
        End If

        If (strZ <> "") Then
            p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).expression = strZ
        End If

        If (strRX <> "") Then
            p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Expression = strRX
        End If

        If (strRY <> "") Then
            p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Expression = strRY
        End If

        If (strRZ <> "") Then
            p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Expression = strRZ
        End If

        If (strRAngle <> "") Then
            p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Expression = strRAngle
        End If
    End Sub

    ''' <summary>
    ''' Captures the current position and rotation values, clears all seven expressions, then writes
    ''' the values back, so the shape keeps its placement but is no longer driven by expressions.
    ''' The restored values are the ones read before the clearing.
    ''' </summary>
    Private Sub ClearPositionExpression(ByVal shape As Object)

        Dim p As Object

        Dim dX As Double
        Dim dY As Double
        Dim dZ As Double

        GetShapePosition(shape, dX, dY, dZ)

        Dim dRX As Double
        Dim dRY As Double
        Dim dRZ As Double
        Dim dRAngle As Double
        GetShapeRotation(shape, dRX, dRY, dRZ, dRAngle)

        p = shape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)

        p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triX).expression = ""
        p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triY).expression = ""
        p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triZ).expression = ""

        p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotX).Expression = ""
        p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotY).Expression = ""
        p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotZ).Expression = ""
        p.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotAngle).Expression = ""

        SetShapePosition(shape, dX, dY, dZ)

        SetShapeRotation(shape, dRX, dRY, dRZ, dRAngle)
    End Sub
    ''' <summary>
    ''' Walks the history shapes by 1-based index and returns the first unsuppressed extrude whose
    ''' size box height exceeds 1 in absolute value. If none matches, the last history shape
    ''' examined is returned; with an empty history the result is Nothing.
    ''' </summary>
    Private Function GetIShapeSteel(ByVal objShapeSteel As Object) As Object
        GetIShapeSteel = Nothing
        Dim nShapeHistory As Integer = objShapeSteel.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count

        For i As Integer = 1 To nShapeHistory
            GetIShapeSteel = objShapeSteel.components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
            If (GetIShapeSteel.suppressed = False And GetIShapeSteel.type = IronCADCOMInterop.EyeShapeTypes.triExtrudeShape) Then
                Dim o As Object = GetIShapeSteel.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
                Dim dHeight As Double = o.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value
                'mod 20160324 added absolute value control
                If (Abs(dHeight) > 1) Then
                    'Verify if is a IPROSTeel Beam
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Mapping is by position: length, width and height go to the first, second and third ByRef
    ''' arguments, in that order.
    ''' </summary>
    Private Sub GetSizeBox(ByVal objISHape As Object, ByRef dl As Double, ByRef dW As Double, ByRef dH As Double)
        Dim v As Object = objISHape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
        dl = v.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triLength).Value
        dW = v.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triWidth).Value
        dH = v.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value

    End Sub

    ''' <summary>
    ''' Copies a 16-element array into a 4x4 matrix row by row, so that, for example, mtx(4) lands
    ''' at (1,0). Only mtx(12) to mtx(14), the first three entries of the last row, are converted
    ''' from inches to millimetres as lengths; the other entries are copied unchanged.
    ''' </summary>
    Private Function GetMatrix4dFromArray(ByVal mtx() As Double, ByVal objPage As Object) As ICAOCommon.ICMatrix4d

        Dim cMtx(3, 3) As Double
        Dim cUtils As New ICAOCommon.UnitUtils
        Dim cMtx4d As New ICAOCommon.ICMatrix4d
        cUtils.Page = objPage


        cMtx(0, 0) = mtx(0)
        cMtx(0, 1) = mtx(1)
        cMtx(0, 2) = mtx(2)
        cMtx(0, 3) = mtx(3)

        cMtx(1, 0) = mtx(4)
        cMtx(1, 1) = mtx(5)
        cMtx(1, 2) = mtx(6)
        cMtx(1, 3) = mtx(7)

        cMtx(2, 0) = mtx(8)
        cMtx(2, 1) = mtx(9)
        cMtx(2, 2) = mtx(10)
        cMtx(2, 3) = mtx(11)

        cMtx(3, 0) = cUtils.ConvertUnits(Nothing, mtx(12), ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)
        cMtx(3, 1) = cUtils.ConvertUnits(Nothing, mtx(13), ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)
        cMtx(3, 2) = cUtils.ConvertUnits(Nothing, mtx(14), ICAOCommon.UnitUtils.ICUnit.icUnit_Inches, ICAOCommon.UnitUtils.ICUnit.icUnit_Millimeters)
        cMtx(3, 3) = mtx(15)

        cMtx4d.SetMatrix(cMtx)
        Return cMtx4d
    End Function
End Class
