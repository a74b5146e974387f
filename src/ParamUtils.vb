' Reads and writes named parameters in an IronCAD shape's parameters component, always working on
' the first such component. GetParamInShape finds a parameter by name. CreateParamHE and
' CreateParamIPN give a part a steel-section parameter set: a scalar type marker at position 1,
' then lengths in a fixed order. On a later call they read the marker back. If it matches, they
' overwrite values by position; otherwise RemoveParams empties the component and the full set is
' created again, so both branches depend on the same creation order.
Partial Friend Module ParamUtils
#Region " Get Feade Param Value"
    ''' <summary>
    ''' Scans the first parameters component from index 1 and returns the ID of the first parameter
    ''' whose name matches strParName, or -1 when the shape has no parameters component or nothing
    ''' matches. dValue and dExpression are written only on a match, so otherwise callers keep the
    ''' values they passed in.
    ''' </summary>
    Public Function GetParamInShape(ByVal objShape As Object, ByVal strParName As String, Optional ByRef dValue As Double = 0, Optional ByRef dExpression As String = "") As Long
        Dim lParamId As Long = -1
        If objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count > 0 Then
            Dim objParamsComp As Object = objShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            ''-- get a list of the parameters and their names
            Dim i As Integer
            Dim lParameterID As Long
            For i = 1 To objParamsComp.NumberOfParameters
                lParameterID = objParamsComp.GetParameterAt(i)
                ' Both names are lowered before comparing, so "h" matches a parameter named "H".
                If objParamsComp.ParameterName(lParameterID).ToString.ToLower = strParName.ToLower Then
                    dExpression = objParamsComp.ParameterExpression(lParameterID)
                    dValue = objParamsComp.ParameterValue(lParameterID)
                    lParamId = lParameterID
                    Exit For
                End If
            Next
        End If
        Return lParamId
    End Function
#End Region

#Region " Create Param list HE "
    ''' <summary>
    ''' Deletes every parameter it can from the first parameters component. A failed single deletion
    ''' is ignored and the loop goes on. A failure reaching the component, such as there being none,
    ''' ends the call quietly.
    ''' </summary>
    Private Sub RemoveParams(ByVal objPart As Object)
        Try
            Dim objParamsComp As Object = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            Dim iTot As Integer = objParamsComp.NumberOfParameters
            ' Runs from the last index down, so if positions close up after a delete, the entries
            ' still to visit keep their indices.
            For iCnt As Integer = iTot To 1 Step -1
                Try
                    Dim iParamId As Integer
                    iParamId = objParamsComp.GetParameterAt(iCnt)
                    objParamsComp.DeleteParameter(iParamId)
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gives the part the HE set: the type marker, then H, B, LRib, A, E and R at positions 1 to 7.
    ''' </summary>
    Public Sub CreateParamHE(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, _
                            ByVal dblE As Double, ByVal dblR As Double)

        Dim bGoodParam As Boolean = False
        Dim objParamsComp As Object
        Dim objParId As Object
        ' bGoodParam ends True when a fresh set must be created: there is no component yet, the
        ' component is empty, or the marker is not 1. It stays False only when the marker equals
        ' 1, which leads to the update by position.
        If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objParamsComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add()
            bGoodParam = True
        Else
            objParamsComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objParamsComp.NumberOfParameters = 0 Then
                bGoodParam = True
            Else
                objParId = objParamsComp.GetParameterAt(1)
                Dim iTypeParam As Integer
                ' The marker value is converted to Integer before the comparison with 1.
                iTypeParam = objParamsComp.ParameterValue(objParId)
                If iTypeParam <> 1 Then
                    ''rimuovo i parametri e li ricreo
                    RemoveParams(objPart)
                    bGoodParam = True
                End If
            End If
        End If
        ' An exception from any step here is caught, and the remaining steps are skipped without
        ' notice to the caller.
        Try
            If bGoodParam = True Then
                ' This creation order fixes the positions the Else branch writes to. Adding or
                ' reordering a parameter here needs the same change there.
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_HE)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)
                ' LRib is half of B, for example B = 200 gives LRib = 100. The update branch
                ' recomputes it the same way.
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "LRib", dblB / 2)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "E", dblE)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R", dblR)
            Else
                ' Updates by index, not by name, assuming positions 2 to 7 hold H, B, LRib, A, E
                ' and R as created above. The marker at position 1 is left unchanged.
                Dim objCurParId As Object
                objCurParId = objParamsComp.GetParameterAt(2)
                objParamsComp.ParameterValue(objCurParId) = dblH
                objCurParId = objParamsComp.GetParameterAt(3)
                objParamsComp.ParameterValue(objCurParId) = dblB
                objCurParId = objParamsComp.GetParameterAt(4)
                objParamsComp.ParameterValue(objCurParId) = dblB / 2
                objCurParId = objParamsComp.GetParameterAt(5)
                objParamsComp.ParameterValue(objCurParId) = dblA
                objCurParId = objParamsComp.GetParameterAt(6)
                objParamsComp.ParameterValue(objCurParId) = dblE
                objCurParId = objParamsComp.GetParameterAt(7)
                objParamsComp.ParameterValue(objCurParId) = dblR
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " Create Param IPN "
    ''' <summary>
    ''' Follows the same flow as CreateParamHE, but checks the marker against 2 and adds an R1
    ''' length at position 8, for eight parameters in all.
    ''' </summary>
    Public Sub CreateParamIPN(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double, _
                            ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double)

        Dim bGoodParam As Boolean = False
        Dim objParamsComp As Object
        Dim objParId As Object
        If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objParamsComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add()
            bGoodParam = True
        Else
            objParamsComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objParamsComp.NumberOfParameters = 0 Then
                bGoodParam = True
            Else
                objParId = objParamsComp.GetParameterAt(1)
                Dim iTypeParam As Integer
                iTypeParam = objParamsComp.ParameterValue(objParId)
                ' Any marker other than 2 causes removal, so a set with a different layout is
                ' replaced rather than overwritten by position.
                If iTypeParam <> 2 Then
                    ''rimuovo i parametri e li ricreo
                    RemoveParams(objPart)
                    bGoodParam = True
                End If
            End If
        End If
        Try
            If bGoodParam = True Then
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_IPN)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "LRib", dblB / 2)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "E", dblE)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R", dblR)
                objParamsComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R1", dblR1)
            Else
                Dim objCurParId As Object
                objCurParId = objParamsComp.GetParameterAt(2)
                objParamsComp.ParameterValue(objCurParId) = dblH
                objCurParId = objParamsComp.GetParameterAt(3)
                objParamsComp.ParameterValue(objCurParId) = dblB
                objCurParId = objParamsComp.GetParameterAt(4)
                objParamsComp.ParameterValue(objCurParId) = dblB / 2
                objCurParId = objParamsComp.GetParameterAt(5)
                objParamsComp.ParameterValue(objCurParId) = dblA
                objCurParId = objParamsComp.GetParameterAt(6)
                objParamsComp.ParameterValue(objCurParId) = dblE
                objCurParId = objParamsComp.GetParameterAt(7)
                objParamsComp.ParameterValue(objCurParId) = dblR
                ' Position 8 exists only in this layout, and this line is reached only after the
                ' marker equalled 2.
                objCurParId = objParamsComp.GetParameterAt(8)
                objParamsComp.ParameterValue(objCurParId) = dblR1
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Module
