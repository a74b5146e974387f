' Geometry and history helpers for trimming and extending steel members. Vector helpers find where
' two member axes cross and a point offset from the plane of the two axes. Matrix helpers build a
' plane matrix whose Z axis lies along a given normal at a point converted to meters, and
' re-express a matrix in the steel's parent assemblies. History helpers scan a steel's history
' shapes for variable components tagged "EndTaperCut" or "EndCut" with a cut-type number, to
' collect or delete them. Unit conversion and matrix creation depend on the m_objPage and
' m_cIZBaseApp fields already being set.
Imports ICADApi = Interop.ICApiIronCAD
Imports ICAD = Interop.IRONCAD
Imports DRAW = Interop.ICApiDrawIronCAD
Imports inc = IRONCADCOMInterop
Imports System.Math
Imports IPRODialogMgr.IPROCrossSectionsDlg
Imports System.Linq
Imports System.Windows.Forms
Imports IPROLibraryData

Partial Public Class IPRONewTrimExtend

#Region " Private Methods "

    ''' <summary>
    ''' Create Crop Plane
    ''' </summary>
    ''' <returns>ResultO</returns>
    ''' <remarks></remarks>
    Private Function CalcNormal(ByVal cStart1 As ICAOCommon.ICVector4d, ByVal cEnd1 As ICAOCommon.ICVector4d, ByVal cStart2 As ICAOCommon.ICVector4d, ByVal cEnd2 As ICAOCommon.ICVector4d, ByVal cIntersection As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        ' Returns a point, not a direction: the intersection moved 10 units along the unit cross
        ' product of the two line directions, so it lies off the plane that holds both lines. The
        ' lines must not be parallel, or the cross product has no usable direction.
        Dim cDirection1 As New ICAOCommon.ICVector4d
        Dim cDirection2 As New ICAOCommon.ICVector4d

        ' The arguments pair start and end per axis (X1, X2, Y1, Y2, Z1, Z2), so the vector runs
        ' from start to end.
        cDirection1.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        cDirection1.Normalize()

        cDirection2.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        cDirection2.Normalize()

        Dim cNormal As ICAOCommon.ICVector4d = cDirection1.Cross(cDirection2)
        cNormal.Normalize()

        Dim cCutPlanePoint As New ICAOCommon.ICVector4d
        cCutPlanePoint.Copy(cIntersection)
        ' The side is set by direction1 × direction2; swapping the two lines would put the point
        ' 10 units on the opposite side.
        cCutPlanePoint.MoveAlongVector(cNormal, 10)

        Return cCutPlanePoint

    End Function

    ''' <summary>
    ''' Get intersection of two line
    ''' </summary>
    ''' <param name="cStart1"></param>
    ''' <param name="cEnd1"></param>
    ''' <param name="cStart2"></param>
    ''' <param name="cEnd2"></param>
    ''' <returns>ResultO</returns>
    ''' <remarks></remarks>
    Private Function CalcIntersection(ByVal cStart1 As ICAOCommon.ICVector4d, ByVal cEnd1 As ICAOCommon.ICVector4d, ByVal cStart2 As ICAOCommon.ICVector4d, ByVal cEnd2 As ICAOCommon.ICVector4d) As ICAOCommon.ICVector4d

        ' Solves the crossing in a local frame where both lines are flat in XY, then maps the 2D
        ' result back to world space.
        Dim cDirection1 As New ICAOCommon.ICVector4d
        Dim cDirection2 As New ICAOCommon.ICVector4d

        cDirection1.SetPositionFromPoints(cStart1.X, cEnd1.X, cStart1.Y, cEnd1.Y, cStart1.Z, cEnd1.Z)
        cDirection1.Normalize()

        cDirection2.SetPositionFromPoints(cStart2.X, cEnd2.X, cStart2.Y, cEnd2.Y, cStart2.Z, cEnd2.Z)
        cDirection2.Normalize()

        Dim cVecSource As New ICAOCommon.ICVector4d
        Dim cVecDest As New ICAOCommon.ICVector4d

        cVecSource.SetPosition(0, 0, 0)
        cVecDest.SetPosition(0, 0, 1)

        ' The common normal of both directions becomes the local Z axis, so in the local frame
        ' each line keeps a constant Z.
        Dim cNormal1 As ICAOCommon.ICVector4d = cDirection1.Cross(cDirection2)
        cNormal1.Normalize()

        Dim cAxis As New ICAOCommon.ICVector4d

        Dim dAngle As Double
        Dim cMtx As New ICAOCommon.ICMatrix4d

        ' Maps the origin and the Z axis onto cStart2 and the normal. Its inverse, applied below,
        ' moves cStart2 to the origin and the normal onto Z.
        cMtx.SetRotationFromPtAndVecToPtAndVec(cVecSource, cVecDest, cStart2, cNormal1)
        cMtx.GetVectorAxisAndAngle(cAxis, dAngle)

        Dim cStartI1 As New ICAOCommon.ICVector4d
        Dim cStartI2 As New ICAOCommon.ICVector4d
        Dim cEndI1 As New ICAOCommon.ICVector4d
        Dim cEndI2 As New ICAOCommon.ICVector4d

        cStartI1.Copy(cStart1)
        cStartI2.Copy(cStart2)
        cEndI1.Copy(cEnd1)
        cEndI2.Copy(cEnd2)

        ' From here cMtx holds the world-to-local transform until it is inverted again below.
        cMtx.Invert()
        cStartI1 = cMtx.MultiplyByPoint(cStartI1)
        cStartI2 = cMtx.MultiplyByPoint(cStartI2)
        cEndI1 = cMtx.MultiplyByPoint(cEndI1)
        cEndI2 = cMtx.MultiplyByPoint(cEndI2)

        ' d is the 2D cross product of the two directions and is zero when they are parallel. na
        ' and nb are the numerators of the line parameters. Example: line1 (0,0)-(2,0) and line2
        ' (1,-1)-(1,1) give d = 0*0 - 2*2 = -4, na = 2*(-1) - 0*1 = -2 and nb = 0*(-1) - 2*1 = -2.
        Dim d As Double = ((cEndI1.Y - cStartI1.Y) * (cEndI2.X - cStartI2.X)) - ((cEndI1.X - cStartI1.X) * (cEndI2.Y - cStartI2.Y))
        Dim na As Double = ((cEndI1.X - cStartI1.X) * (cStartI2.Y - cStartI1.Y)) - ((cEndI1.Y - cStartI1.Y) * (cStartI2.X - cStartI1.X))
        Dim nb As Double = ((cEndI2.X - cStartI2.X) * (cStartI2.Y - cStartI1.Y)) - ((cEndI2.Y - cStartI2.Y) * (cStartI2.X - cStartI1.X))

        ' Coincident and parallel lines both give Nothing, so callers must test the result before
        ' use.
        If d = 0 Then
            If na = 0 AndAlso nb = 0 Then
                ' the 2 lines are coincidents
                CalcIntersection = Nothing
            Else
                ' the 2 lines are parallels
                CalcIntersection = Nothing
            End If
        Else
            Try

                ' With the formulas above, ua is the parameter along line2 and ub the parameter
                ' along line1. In the example both are 0.5.
                Dim ua As Double = na / d
                Dim ub As Double = nb / d

                Dim cIntersection As New ICAOCommon.ICVector4d

                ' Example: X = 1 + 0.5*0 = 1 and Y = -1 + 0.5*2 = 0, so the crossing is (1,0),
                ' halfway along both lines.
                cIntersection.X = cStartI2.X + ua * (cEndI2.X - cStartI2.X)
                cIntersection.Y = cStartI2.Y + ua * (cEndI2.Y - cStartI2.Y)
                ' Z comes from line1's start. For skew lines the result is the crossing of their
                ' projections, placed at line1's height in the local frame.
                cIntersection.Z = cStartI1.Z

                ' Inverting a second time restores the local-to-world matrix, which maps the
                ' crossing back to model space.
                cMtx.Invert()
                cIntersection = cMtx.MultiplyByPoint(cIntersection)

                CalcIntersection = cIntersection

            Catch ex As Exception

                CalcIntersection = Nothing

            End Try
        End If

    End Function

    ''' <summary>
    ''' Get start and end point of given i-shape
    ''' </summary>
    ''' <param name="objShapeSteel"></param>
    ''' <param name="cVecStart"></param>
    ''' <param name="cVecEnd"></param>
    ''' <remarks></remarks>
    Private Sub GetFinalPoints(ByVal objShapeSteel As Object, ByRef cVecStart As ICAOCommon.ICVector4d, ByRef cVecEnd As ICAOCommon.ICVector4d)

        ' Start and end come from the bounding-box faces of the shape's element. The caller's
        ' vectors are filled through SetPosition, so they must already exist.
        Dim cIZElm As ICADApi.IZElement = Utils.XformShapeToIZElement(objShapeSteel)

        Dim cFaces As New IPROSteelSizeboxFaces(cIZElm)
        cFaces.CalculateBoundingBoxFaces()

        cVecStart.SetPosition(cFaces.SteelStart.X, cFaces.SteelStart.Y, cFaces.SteelStart.Z)
        cVecEnd.SetPosition(cFaces.SteelEnd.X, cFaces.SteelEnd.Y, cFaces.SteelEnd.Z)

    End Sub

    ''' <summary>
    ''' Find the Start History Shape 
    ''' </summary>
    ''' <param name="objShapeSteel"></param>
    ''' <remarks></remarks>
    Private Function GetIShapeSteel(ByVal objShapeSteel As Object) As Object

        ' Returns the first unsuppressed extrude in history order whose size-box height has a
        ' magnitude greater than 1. If none qualifies, the last history shape examined is
        ' returned. An empty history returns Nothing.
        GetIShapeSteel = Nothing

        Dim iHistoryShapesCount As Integer = objShapeSteel.components(inc.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count

        For i As Integer = 1 To iHistoryShapesCount

            Dim objRefineShape = objShapeSteel.components(inc.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)

            ' Assigned before the test, so the result holds the latest shape even when the loop
            ' ends without Exit For.
            GetIShapeSteel = objRefineShape

            If GetIShapeSteel.suppressed = False And GetIShapeSteel.type = inc.EyeShapeTypes.triExtrudeShape Then

                Dim objSizeBox As Object = GetIShapeSteel.Components(inc.EyeShapeComponentTypes.triSizeBox).Item(1)

                Dim dHeight As Double = CDbl(objSizeBox.Variable(inc.EyeSizeboxComponentVariables.triHeight).Value)

                If System.Math.Abs(dHeight) > 1 Then
                    Exit For
                End If

            End If
        Next

    End Function

    ''' <summary>
    ''' Remove taperEnd cut 
    ''' </summary>
    ''' <param name="objSteels"></param>
    ''' <remarks></remarks>
    Public Sub RemoveEndCut(ByVal objSteels As Object, ByVal iCutType As Integer)

        ' Deletes history shapes tagged for cut type iCutType, then resets the start or end taper
        ' reshape.
        Dim utilObj As New ICAOCommon.SceneUtils()
        Dim objShape As Object = Nothing

        Dim iHistoryShapesCount As Integer = objSteels.components(inc.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count

        ' Walks backward so that deleting a shape does not shift the indexes of shapes still to be
        ' visited.
        For i As Integer = iHistoryShapesCount To 1 Step -1

            Dim objRefineShape = objSteels.components(inc.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)

            objShape = objRefineShape

            If objShape.Components(inc.EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objVariable As Object = objShape.Components(inc.EyeShapeComponentTypes.triVariable).Item(1)

                ' Slot 1 of the variable component holds the tag name and slot 2 the cut-type
                ' number. Both must match for the shape to count as this cut.
                If ((objVariable.Variable(inc.EyeVariableComponentVariables.triName, 1).Value = "EndTaperCut") And (objVariable.Variable(inc.EyeVariableComponentVariables.triNumber, 2).Value = iCutType)) Then

                    ' A taper cut whose slot 3 equals m_strTaksID is kept, unless m_strTaksID is
                    ' empty, in which case every matching taper cut is deleted.
                    If objVariable.Variable(inc.EyeVariableComponentVariables.triName, 3).Value <> m_strTaksID Or m_strTaksID = "" Then
                        utilObj.DeleteShape(objShape)
                    End If
                End If

                ' Plain end cuts are deleted whatever their task ID.
                If objVariable.Variable(inc.EyeVariableComponentVariables.triName, 1).Value = "EndCut" And objVariable.Variable(inc.EyeVariableComponentVariables.triNumber, 2).Value = iCutType Then

                    utilObj.DeleteShape(objShape)
                End If
            End If


        Next i


        ' For an Integer, Nothing is 0, so cut type 0 resets the start taper and any other value
        ' resets the end taper.
        If iCutType = Nothing Then
            SetStartTaperReshape(objSteels, Nothing, Nothing)
        Else
            SetEndTaperReshape(objSteels, Nothing, Nothing)
        End If

        utilObj = Nothing

    End Sub
    ''' <summary>
    ''' Find start/end taperEnd cut.
    ''' </summary>
    ''' <param name="objSteels"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetEndCuts(ByVal objSteels As Object, ByVal iCutType As Integer) As Object()
        ' Nothing for an Integer is 0, so counting starts at the first slot.
        Dim iCounter As Integer = Nothing
        ' Stays Nothing when no shape matches, so callers get Nothing rather than an empty array.
        Dim aEndCuts() As Object = Nothing
        Dim objShape As Object = Nothing
        Dim iHistoryShapesCount As Integer = objSteels.components(inc.EyeShapeComponentTypes.triHistory).Item(1).Shapes.count

        ' Matches are collected in history order, and the array grows by one element for each
        ' match.
        For i As Integer = 1 To iHistoryShapesCount


            Dim objRefineShape = objSteels.components(inc.EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)

            objShape = objRefineShape


            If objShape.Components(inc.EyeShapeComponentTypes.triVariable).Count > 0 Then

                Dim objVariable As Object = objShape.Components(inc.EyeShapeComponentTypes.triVariable).Item(1)

                If ((objVariable.Variable(inc.EyeVariableComponentVariables.triName, 1).Value = "EndTaperCut") And (objVariable.Variable(inc.EyeVariableComponentVariables.triNumber, 2).Value = iCutType)) Then

                    Array.Resize(aEndCuts, iCounter + 1)
                    aEndCuts(iCounter) = objShape
                    iCounter += 1
                End If

                If objVariable.Variable(inc.EyeVariableComponentVariables.triName, 1).Value = "EndCut" And objVariable.Variable(inc.EyeVariableComponentVariables.triNumber, 2).Value = iCutType Then

                    Array.Resize(aEndCuts, iCounter + 1)
                    aEndCuts(iCounter) = objShape
                    iCounter += 1
                End If
            End If
        Next i

        GetEndCuts = aEndCuts
    End Function

    ''' <summary>
    ''' Calculate plane IZMatrix
    ''' </summary>
    ''' <param name="cP1">Point 1</param>
    ''' <param name="cP2">Point 2</param>
    ''' <param name="cP3">Point 3</param>
    ''' <returns>Matrix</returns>
    ''' <remarks></remarks>
    Private Function CalcCutPlaneIZMatrix(ByVal cP1 As ICAOCommon.ICVector4d, ByVal cP2 As ICAOCommon.ICVector4d, ByVal cP3 As ICAOCommon.ICVector4d) As ICADApi.IZMathMatrix

        ' a, b and c are the components of (P1−P2)×(P1−P3), the plane normal, left unnormalized.
        ' Example: P1 (0,0,0), P2 (1,0,0) and P3 (0,1,0) give a = 0, b = 0 and c = (−1)(−1) − 0 =
        ' 1, so the normal is (0,0,1).
        Dim a As Double = (cP1.Y - cP2.Y) * (cP1.Z - cP3.Z) - (cP1.Z - cP2.Z) * (cP1.Y - cP3.Y)
        Dim b As Double = (cP1.Z - cP2.Z) * (cP1.X - cP3.X) - (cP1.X - cP2.X) * (cP1.Z - cP3.Z)
        Dim c As Double = (cP1.X - cP2.X) * (cP1.Y - cP3.Y) - (cP1.Y - cP2.Y) * (cP1.X - cP3.X)

        Dim cPlaneCenter As ICADApi.ZMathPoint = New ICADApi.ZMathPoint
        Dim cPlaneCenterZ As ICADApi.ZMathPoint = New ICADApi.ZMathPoint

        Dim cPlaneDirectionZ As ICADApi.ZMathVector = New ICADApi.ZMathVector
        Dim cPlaneDirection As ICADApi.ZMathVector = New ICADApi.ZMathVector

        cPlaneDirectionZ.X = 0.0
        cPlaneDirectionZ.Y = 0.0
        cPlaneDirectionZ.Z = 1.0

        cPlaneDirection.X = a
        cPlaneDirection.Y = b
        cPlaneDirection.Z = c

        Dim cUnUtils As New ICAOCommon.UnitUtils

        ' Converts each coordinate of P1 to meters with the page's unit settings. The matrix is
        ' built in meters.
        Dim dX As Double = cUnUtils.ConvertUnits(m_objPage, cP1.X, ICAOCommon.UnitUtils.ICUnit.cICUAngleRadians, ICAOCommon.UnitUtils.ICUnit.cICUDistanceMeters)
        Dim dY As Double = cUnUtils.ConvertUnits(m_objPage, cP1.Y, ICAOCommon.UnitUtils.ICUnit.cICUAngleRadians, ICAOCommon.UnitUtils.ICUnit.cICUDistanceMeters)
        Dim dZ As Double = cUnUtils.ConvertUnits(m_objPage, cP1.Z, ICAOCommon.UnitUtils.ICUnit.cICUAngleRadians, ICAOCommon.UnitUtils.ICUnit.cICUDistanceMeters)

        cPlaneCenterZ.X = dX
        cPlaneCenterZ.Y = dY
        cPlaneCenterZ.Z = dZ

        Dim cIZMathUtil As ICADApi.IZMathUtility
        Dim cIZBaseApp As ICADApi.IZBaseApp
        cIZBaseApp = m_cIZBaseApp
        ' Assigning the base application to an IZMathUtility variable gets the math-utility
        ' interface it also implements.
        cIZMathUtil = cIZBaseApp
        Dim cIZMathMatrix As ICADApi.IZMathMatrix

        ' Maps the constructed source point and the +Z vector onto P1 and the normal, so the
        ' plane's local Z axis follows the normal.
        cIZMathMatrix = cIZMathUtil.CreateMathMatrixTransformPointVectorTo(cPlaneCenter, cPlaneDirectionZ, cPlaneCenterZ, cPlaneDirection)
        ' Sets the translation explicitly so the plane origin sits exactly at P1 in meters.
        cIZMathMatrix.SetTranslation(dX, dY, dZ)

        CalcCutPlaneIZMatrix = cIZMathMatrix

    End Function

    ''' <summary>
    ''' Walks from the steel's direct parent up through each enclosing assembly. Then, starting from
    ''' the outermost element, it multiplies a copy of the matrix by the inverse of each element's
    ''' transform-to-parent, turning a global matrix into one relative to the steel's parent.
    ''' </summary>
    Private Function TransformGlobalIZMatrixToSteelParent(ByVal cIZSteelElm As ICADApi.IZElement, ByVal cIZMatrix As ICADApi.IZMathMatrix) As ICADApi.IZMathMatrix

        Dim cManipMatrix As ICADApi.IZMathMatrix
        cManipMatrix = cIZMatrix.Copy
        Dim iCount As Integer
        Dim aIZElements() As ICADApi.IZElement
        Dim cIZElement As ICADApi.IZElement
        ReDim aIZElements(0)
        cIZElement = cIZSteelElm.GetParent
        ' The direct parent is always recorded, even when it is not an assembly.
        aIZElements(0) = cIZElement

        Do

            ' Climbing stops at the first non-assembly ancestor, or when GetParent returns Nothing
            ' at the top of the scene.
            If cIZElement.Type = ICADApi.eZElementType.Z_ELEMENT_ASSEMBLY Then

                cIZElement = cIZElement.GetParent
                If cIZElement IsNot Nothing Then

                    Array.Resize(aIZElements, aIZElements.Length + 1)
                    aIZElements(aIZElements.Length - 1) = cIZElement

                Else

                    Exit Do

                End If

            Else

                Exit Do

            End If

        Loop While cIZElement.Type = ICADApi.eZElementType.Z_ELEMENT_ASSEMBLY

        Dim aIZSceneElm As ICADApi.IZSceneElement

        ' Outermost first: matrix products depend on order, and each inverse peels off one level
        ' of nesting.
        For iCount = aIZElements.Length - 1 To 0 Step -1

            ' Each element is read through its IZSceneElement interface to reach
            ' GetTransformToParent.
            aIZSceneElm = aIZElements(iCount)
            Dim cIZMathMatrix As ICADApi.IZMathMatrix
            cIZMathMatrix = aIZSceneElm.GetTransformToParent
            cIZMathMatrix.Invert()
            cManipMatrix.MultiplyBy(cIZMathMatrix)

        Next

        TransformGlobalIZMatrixToSteelParent = cManipMatrix

    End Function

    ''' <summary>
    ''' Get Plane IZMatrix
    ''' </summary>
    ''' <param name="cPtIntersection">Intersection point</param>
    ''' <param name="cFaceDir">Steel Plane vector</param>
    ''' <returns>Matrix</returns>
    ''' <remarks></remarks>
    Private Function GetIZMatrixOfPlane(ByVal cPtIntersection As ICAOCommon.ICVector4d, ByVal cFaceDir As ICAOCommon.ICVector4d) As ICADApi.IZMathMatrix

        ' Builds the plane matrix like CalcCutPlaneIZMatrix, but takes the normal directly instead
        ' of deriving it from three points.
        Dim cPlaneCenter As ICADApi.ZMathPoint = New ICADApi.ZMathPoint
        Dim cPlaneCenterZ As ICADApi.ZMathPoint = New ICADApi.ZMathPoint

        Dim cPlaneDirectionZ As ICADApi.ZMathVector = New ICADApi.ZMathVector
        Dim cPlaneDirection As ICADApi.ZMathVector = New ICADApi.ZMathVector

        cPlaneDirectionZ.X = 0.0
        cPlaneDirectionZ.Y = 0.0
        cPlaneDirectionZ.Z = 1.0

        cPlaneDirection.X = cFaceDir.X
        cPlaneDirection.Y = cFaceDir.Y
        cPlaneDirection.Z = cFaceDir.Z

        Dim cUnUtils As New ICAOCommon.UnitUtils

        ' The intersection point is converted to meters before it is used as the translation.
        Dim dX As Double = cUnUtils.ConvertUnits(m_objPage, cPtIntersection.X, ICAOCommon.UnitUtils.ICUnit.cICUAngleRadians, ICAOCommon.UnitUtils.ICUnit.cICUDistanceMeters)
        Dim dY As Double = cUnUtils.ConvertUnits(m_objPage, cPtIntersection.Y, ICAOCommon.UnitUtils.ICUnit.cICUAngleRadians, ICAOCommon.UnitUtils.ICUnit.cICUDistanceMeters)
        Dim dZ As Double = cUnUtils.ConvertUnits(m_objPage, cPtIntersection.Z, ICAOCommon.UnitUtils.ICUnit.cICUAngleRadians, ICAOCommon.UnitUtils.ICUnit.cICUDistanceMeters)

        cPlaneCenterZ.X = dX
        cPlaneCenterZ.Y = dY
        cPlaneCenterZ.Z = dZ

        Dim cIZMathUtil As ICADApi.IZMathUtility
        Dim cIZBaseApp As ICADApi.IZBaseApp
        cIZBaseApp = m_cIZBaseApp
        cIZMathUtil = cIZBaseApp
        Dim cIZMathMatrix As ICADApi.IZMathMatrix

        ' The source point is the freshly constructed ZMathPoint, and the +Z vector is turned onto
        ' cFaceDir.
        cIZMathMatrix = cIZMathUtil.CreateMathMatrixTransformPointVectorTo(cPlaneCenter, cPlaneDirectionZ, cPlaneCenterZ, cPlaneDirection)
        cIZMathMatrix.SetTranslation(dX, dY, dZ)

        GetIZMatrixOfPlane = cIZMathMatrix

    End Function


#End Region


End Class
