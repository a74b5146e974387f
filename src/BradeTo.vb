' Reads and writes the taper settings of an IronCAD part's extrude shape, and creates, places or
' removes the part's connectors. getTaperReshapeInfo and setTaperReshapeInfo use the same search
' for the taper shape, then convert between the sweep's draft variables and the class fields
' m_dStartTaperAngle, m_dEndTaperAngle, m_iStartTaperOrientation and m_iEndTaperOrientation.
' CreateAttachPoints uses those angles to decide which side connectors should exist, then calls
' UpdateConnectors to set their transforms. UpdateConnectors treats the connectors at index 0 and
' 1 as start and end, so they must be created before any side connectors. When m_bCreateConnectors
' is off, attachment expressions and every connector are removed instead.
Imports System.Math

Partial Public Class IPROSteels

#Region "Private Methods"

    'Get the taper reshape info from the extrude shape
    Private Sub getTaperReshapeInfo(ByVal objPart As Object)
        ' objTaperShape is cleared at the end of each iteration that doesn't exit, so after the
        ' loop it holds a shape only if Exit For fired.
        Dim objTaperShape As Object = Nothing

        If Not objPart Is Nothing Then
            Dim lCount As Integer = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
            For l = 1 To lCount
                objTaperShape = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(l)
                ' VB's And is not short-circuit, so both the suppressed flag and the type are read
                ' for every history shape.
                If objTaperShape.suppressed = False And objTaperShape.type = IronCADCOMInterop.EyeShapeTypes.triExtrudeShape Then
                    Dim objSizeBox As Object = objTaperShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
                    Dim dHeight As Double = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value
                    ' Only an extrude whose size box height is strictly greater than 1 qualifies,
                    ' so a height of exactly 1 is skipped and the search goes on.
                    If dHeight > 1 Then Exit For
                End If
                objTaperShape = Nothing
            Next

            ' objTaperShape stays Nothing when no shape in the history matches.
            If objTaperShape Is Nothing Then Exit Sub

            ' The draft angles and orientations are variables of the shape's first sweep
            ' component.
            Dim objTaperSweep As Object = objTaperShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
            Dim iStartDraftPlane As Integer
            Dim iEndDraftPlane As Integer
            ' Top draft maps to the end and bottom draft to the start. Abs stores only the
            ' magnitude, so a stored -5 reads as 5.
            Me.m_dEndTaperAngle = Abs(objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneTop).Value)
            Me.m_dStartTaperAngle = Abs(objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneBottom).Value)
            iEndDraftPlane = objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientTop).Value
            iStartDraftPlane = objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientBottom).Value

            ' Maps draft plane degrees to an index from 0 to 3, so 180 becomes 2. Any other value
            ' leaves the field as it was.
            Select Case iStartDraftPlane
                Case 0
                    Me.m_iStartTaperOrientation = 0
                Case 90
                    Me.m_iStartTaperOrientation = 1
                Case 180
                    Me.m_iStartTaperOrientation = 2
                Case 270
                    Me.m_iStartTaperOrientation = 3
            End Select
            Select Case iEndDraftPlane
                Case 0
                    Me.m_iEndTaperOrientation = 0
                Case 90
                    Me.m_iEndTaperOrientation = 1
                Case 180
                    Me.m_iEndTaperOrientation = 2
                Case 270
                    Me.m_iEndTaperOrientation = 3
            End Select
        End If
    End Sub

    'Set the taper info on the extrude taper shape
    Private Sub setTaperReshapeInfo(ByVal objPart As Object)
        ' The search must stay the same as in getTaperReshapeInfo, or the values read and written
        ' would belong to different shapes.
        Dim objTaperShape As Object = Nothing

        If Not objPart Is Nothing Then
            Dim lCount As Integer = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
            For l = 1 To lCount
                objTaperShape = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triHistory).Item(1).Shapes.Item(l)
                If objTaperShape.suppressed = False And objTaperShape.type = IronCADCOMInterop.EyeShapeTypes.triExtrudeShape Then
                    Dim objSizeBox As Object = objTaperShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSizeBox).Item(1)
                    Dim dHeight As Double = objSizeBox.Variable(IronCADCOMInterop.EyeSizeboxComponentVariables.triHeight).Value
                    If dHeight > 1 Then Exit For
                End If
                objTaperShape = Nothing
            Next

            ' Nothing is written when no unsuppressed extrude taller than 1 exists.
            If objTaperShape Is Nothing Then Exit Sub

            Dim objTaperSweep As Object = objTaperShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triSweep).Item(1)
            Dim iStartDraftPlane As Integer
            Dim iEndDraftPlane As Integer

            ' Converts the index back to degrees, so 3 becomes 270. An index outside 0 to 3 leaves
            ' the local at 0 degrees.
            Select Case Me.m_iStartTaperOrientation
                Case 0
                    iStartDraftPlane = 0
                Case 1
                    iStartDraftPlane = 90
                Case 2
                    iStartDraftPlane = 180
                Case 3
                    iStartDraftPlane = 270
            End Select

            Select Case Me.m_iEndTaperOrientation
                Case 0
                    iEndDraftPlane = 0
                Case 1
                    iEndDraftPlane = 90
                Case 2
                    iEndDraftPlane = 180
                Case 3
                    iEndDraftPlane = 270
            End Select

            ' Angles are written negated, so a stored 5 becomes -5. Reading that back through Abs
            ' gives 5 again, so the round trip keeps only the magnitude.
            objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneTop).Value = -Me.m_dEndTaperAngle
            objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneBottom).Value = -Me.m_dStartTaperAngle
            objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientTop).Value = iEndDraftPlane
            objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triDraftPlaneOrientBottom).Value = iStartDraftPlane
            ' Both face-extreme flags are set to 1 on every write, whatever their earlier value.
            objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triFaceExtremeForBottomTaper).Value = 1
            objTaperSweep.Variable(IronCADCOMInterop.EyeSolidComponentVariables.triFaceExtremeForTopTaper).Value = 1
        End If
    End Sub

    'Get the previous Length of the section 
    Private Function getPreviousLenInCustomData() As Double
        Dim cIZCustomPropMgr As interop.ICApiIronCAD.IZCustomPropMgr

        ' The property manager is created outside the Try, so a failure here reaches the caller.
        cIZCustomPropMgr = m_cIZElement.CreateCustomPropMgr(True)
        Try
            Dim varCustomLength As Object = Nothing
            ' Any failure in the lookup or in CDbl, such as a missing property or a non-numeric
            ' value, is swallowed, and the function returns its default of 0.
            varCustomLength = cIZCustomPropMgr.GetValueByName(My.Resources.CUSTOM_LENGTH)
            getPreviousLenInCustomData = CDbl(varCustomLength)
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Create the reference connectors for IPROSteels
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateAttachPoints()

        ' The element is resolved lazily from the shape part and then kept in m_cIZElement for
        ' later calls.
        If m_cIZElement Is Nothing Then m_cIZElement = Utils.XformShapeToIZElement(m_objShapePart)
        If m_bCreateConnectors Then

            'Get the connector collection
            Dim objIZConnectorMgr As interop.ICApiIronCAD.IZConnectorMgr = CType(m_cIZElement, interop.ICApiIronCAD.IZConnectorMgr)
            Dim objIZMathUtility As interop.ICApiIronCAD.IZMathUtility = CType(m_cIZElement.Application, interop.ICApiIronCAD.IZMathUtility)

            'Create the start and end connectors when they are missing.
            Dim connIZMathMatrix As interop.ICApiIronCAD.ZMathMatrix

            ' Every new connector gets the same 16-element matrix. Its real transform is set
            ' afterwards in UpdateConnectors.
            Dim dMatrix() As Double = New Double(15) {}

            ' Two connectors are added whenever fewer than two exist, so a part that already has
            ' one ends up with three. Creation order makes the first the start and the second the
            ' end for UpdateConnectors.
            If objIZConnectorMgr.GetConnectorsCount < 2 Then

                connIZMathMatrix = objIZMathUtility.CreateMathMatrix(dMatrix)
                objIZConnectorMgr.CreateConnector(interop.ICApiIronCAD.eZConnectorType.Z_CONNECTOR_AXES, "IPROSteels_N", connIZMathMatrix)

                connIZMathMatrix = objIZMathUtility.CreateMathMatrix(dMatrix)
                objIZConnectorMgr.CreateConnector(interop.ICApiIronCAD.eZConnectorType.Z_CONNECTOR_AXES, "IPROSteels_N", connIZMathMatrix)

            End If
            ' Side connectors B1 to B4 exist only while the start face has no taper. Each one is
            ' created only if no connector name begins with "IPROSteels_N (B" plus that number.
            If m_dStartTaperAngle = 0 Then
                ' Each of B1 to B4 is checked on its own, so only the missing ones are added.
                For i = 1 To 4

                    If Not ConnectorExist(objIZConnectorMgr, "B" & CStr(i)) Then
                        connIZMathMatrix = objIZMathUtility.CreateMathMatrix(dMatrix)
                        objIZConnectorMgr.CreateConnector(interop.ICApiIronCAD.eZConnectorType.Z_CONNECTOR_AXES, "IPROSteels_N (B" & i & ")", connIZMathMatrix)
                    End If
                Next
            End If

            ' Top side connectors T1 to T4 follow the same rule, depending on the end taper angle.
            If m_dEndTaperAngle = 0 Then
                For i = 1 To 4

                    If Not ConnectorExist(objIZConnectorMgr, "T" & CStr(i)) Then
                        connIZMathMatrix = objIZMathUtility.CreateMathMatrix(dMatrix)
                        objIZConnectorMgr.CreateConnector(interop.ICApiIronCAD.eZConnectorType.Z_CONNECTOR_AXES, "IPROSteels_N (T" & i & ")", connIZMathMatrix)
                    End If
                Next
            End If

            ' Sets the transforms and also deletes side connectors on any face that now has a
            ' taper.
            UpdateConnectors()
        Else
            Dim ldwNumConnector As Integer
            Dim objIZConnectorMgr As interop.ICApiIronCAD.IZConnectorMgr = CType(m_cIZElement, interop.ICApiIronCAD.IZConnectorMgr)

            ldwNumConnector = objIZConnectorMgr.GetConnectorsCount
            If ldwNumConnector > 0 Then

                Dim objAttachMgr As New IPROAttachmentsMgr

                Try
                    ' Attachment expressions are removed before the connectors, and any error here
                    ' is ignored so the removal still runs.
                    objAttachMgr.RemoveAttachmentExpressions(m_objShapePart)
                Catch ex As Exception
                End Try
                ' The loop counts down only to repeat once per connector found at the start. Each
                ' pass removes whatever is currently at index 0, and failures are skipped.
                For i = objIZConnectorMgr.GetConnectorsCount - 1 To 0 Step -1
                    Try
                        objIZConnectorMgr.RemoveConnectorByIndex(0)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If

        ' The part is updated on both branches so the connector changes take effect.
        m_objShapePart.update()
    End Sub

    Private Sub UpdateConnectors()

        ' The part is refreshed before any connector matrix is computed.
        m_objShapePart.update()

        If m_cIZElement Is Nothing Then m_cIZElement = Utils.XformShapeToIZElement(m_objShapePart)

        Dim objIZConnectorMgr As interop.ICApiIronCAD.IZConnectorMgr = CType(m_cIZElement, interop.ICApiIronCAD.IZConnectorMgr)
        Dim objIZMathUtility As interop.ICApiIronCAD.IZMathUtility = CType(m_cIZElement.Application, interop.ICApiIronCAD.IZMathUtility)
        Dim connIZMathMatrix As interop.ICApiIronCAD.ZMathMatrix
        Dim ldwConnectorID As Integer

        'Start
        connIZMathMatrix = getStartPointMatrix()
        ' Assumes at least two connectors, with the start at index 0 and the end at index 1.
        ' CreateAttachPoints ensures this before calling.
        ldwConnectorID = objIZConnectorMgr.GetConnectorIdByIndex(0)
        objIZConnectorMgr.SetConnectorTransform(ldwConnectorID, connIZMathMatrix)

        'End
        connIZMathMatrix = getEndPointMatrix()
        ldwConnectorID = objIZConnectorMgr.GetConnectorIdByIndex(1)
        objIZConnectorMgr.SetConnectorTransform(ldwConnectorID, connIZMathMatrix)

        If m_dStartTaperAngle = 0 Then
            ' Bottom side connectors are numbered in index order, not by the digit in their name.
            ' If "(B3" is the first one found, it gets getBottomLatMatrix(1).
            Dim iCountBottom As Integer = 1
            For i = 0 To objIZConnectorMgr.GetConnectorsCount - 1
                Dim sConnectorName As String = objIZConnectorMgr.GetConnectorNameByIndex(i)
                If sConnectorName.StartsWith("IPROSteels_N (B") Then
                    ldwConnectorID = objIZConnectorMgr.GetConnectorIdByIndex(i)
                    connIZMathMatrix = getBottomLatMatrix(iCountBottom)
                    objIZConnectorMgr.SetConnectorTransform(ldwConnectorID, connIZMathMatrix)
                    iCountBottom += 1
                End If
            Next
        Else
            ' Removal runs backward so that deleting index i doesn't shift the connectors still to
            ' be checked.
            For i = objIZConnectorMgr.GetConnectorsCount - 1 To 0 Step -1
                Dim sConnectorName As String = objIZConnectorMgr.GetConnectorNameByIndex(i)
                If sConnectorName.StartsWith("IPROSteels_N (B") Then
                    objIZConnectorMgr.RemoveConnectorByIndex(i)
                End If
            Next
        End If

        If m_dEndTaperAngle = 0 Then
            ' Top side connectors are numbered in index order, just like the bottom ones.
            Dim iCountTop As Integer = 1
            For i = 0 To objIZConnectorMgr.GetConnectorsCount - 1
                Dim sConnectorName As String = objIZConnectorMgr.GetConnectorNameByIndex(i)
                If sConnectorName.StartsWith("IPROSteels_N (T") Then
                    ldwConnectorID = objIZConnectorMgr.GetConnectorIdByIndex(i)
                    connIZMathMatrix = getTopLatMatrix(iCountTop)
                    objIZConnectorMgr.SetConnectorTransform(ldwConnectorID, connIZMathMatrix)
                    iCountTop += 1
                End If
            Next
        Else
            ' Backward removal again keeps the remaining indices valid while tapered-end
            ' connectors are deleted.
            For i = objIZConnectorMgr.GetConnectorsCount - 1 To 0 Step -1
                Dim sConnectorName As String = objIZConnectorMgr.GetConnectorNameByIndex(i)
                If sConnectorName.StartsWith("IPROSteels_N (T") Then
                    objIZConnectorMgr.RemoveConnectorByIndex(i)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' The match is a prefix test on "IPROSteels_N (" followed by strNameToSearch. An empty manager
    ''' returns False.
    ''' </summary>
    Private Function ConnectorExist(ByVal cIZConnMgr As interop.ICApiIronCAD.IZConnectorMgr, ByVal strNameToSearch As String) As Boolean

        ' The search stops at the first name with the prefix. Because the test is StartsWith, a
        ' search for "B1" would also match a name such as "IPROSteels_N (B12".
        Dim Found As Boolean = False
        For i = 0 To cIZConnMgr.GetConnectorsCount - 1
            Dim sConnectorName As String = cIZConnMgr.GetConnectorNameByIndex(i)
            If sConnectorName.StartsWith("IPROSteels_N (" & strNameToSearch) Then
                Found = True
                Exit For
            End If
        Next
        Return Found

    End Function


#End Region

End Class
