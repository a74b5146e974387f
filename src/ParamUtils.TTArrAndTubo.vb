' Creates or updates the parameter set that stores the cross-section data of a profile part, for a
' T section, a second T variant with extra radii and a tube. Each routine follows the same path.
' It first takes the part's first parameters component, adding one if there is none. It then reads
' the first parameter as the section type. If that type does not match the routine's own value, it
' clears the part with RemoveParams and rebuilds the full list. Otherwise it overwrites the
' existing values by position, so the creation order fixes the index that each later update writes
' to.
Partial Module ParamUtils


    '********************************************************************************************************************
    '***** Creazione parametrici Profilati *******************
    '********************************************************************************************************************
    Public Sub CreateParamT(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblE As Double, ByVal dblR As Double)

        ' True when the parameter list must be built from scratch, not updated in place by index.
        Dim bNewComp As Boolean = False
        Dim objModelComp As Object
        Dim objParameter As Object
        Dim iTipoSec As Integer

        ' A part with no parameters component gets a new one, which starts empty and so must be
        ' filled.
        If (objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0) Then
            objModelComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add
            bNewComp = True
        Else
            ' Only the first component is used; the collection is indexed from 1.
            objModelComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            ' A component that exists but holds no parameters is filled like a new one.
            If objModelComp.NumberOfParameters = 0 Then
                bNewComp = True
            Else
                ' Parameter 1 always holds the section type written by the create branch, so
                ' reading it tells which profile the part currently describes.
                objParameter = objModelComp.GetParameterAt(1)
                iTipoSec = objModelComp.ParameterValue(objParameter)
                ' Any stored type other than 5 means the parameters belong to another section,
                ' whose list and positions differ. Those parameters are removed before recreating,
                ' so that mismatched indexes are never overwritten.
                If iTipoSec <> 5 Then
                    'canc parametrici e procedo
                    RemoveParams(objPart)
                    bNewComp = True
                End If
            End If
        End If

        ' Any exception raised while creating or setting parameters is caught and dropped, so the
        ' caller gets no signal that the values were not stored.
        Try
            If bNewComp = True Then

                ' The creation order sets the positions used by the update branch: type 1, A 2, B
                ' 3, LRib 4, E 5, R 6.
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_T)

                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)

                'Length LRib impostata A/2
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "LRib", dblA / 2)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "E", dblE)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R", dblR)

            Else
                ' The update writes by position, matching the creation order, and leaves the type
                ' at position 1 untouched. LRib at position 4 is recomputed from A, so for A = 100
                ' it becomes 50.
                objParameter = objModelComp.GetParameterAt(2)
                objModelComp.ParameterValue(objParameter) = dblA
                objParameter = objModelComp.GetParameterAt(3)
                objModelComp.ParameterValue(objParameter) = dblB
                objParameter = objModelComp.GetParameterAt(4)
                objModelComp.ParameterValue(objParameter) = dblA / 2
                objParameter = objModelComp.GetParameterAt(5)
                objModelComp.ParameterValue(objParameter) = dblE
                objParameter = objModelComp.GetParameterAt(6)
                objModelComp.ParameterValue(objParameter) = dblR
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Same flow as CreateParamT, but it expects stored type 6, derives LRib from B instead of A,
    ''' and adds R1, R2 and F.
    ''' </summary>
    Public Sub CreateParamTArr(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblE As Double, ByVal dblR As Double, _
                                ByVal dblR1 As Double, ByVal dblR2 As Double, ByVal dblF As Double)

        Dim bNewComp As Boolean = False
        Dim objModelComp As Object
        Dim objParameter As Object
        Dim iTipoSec As Integer

        If (objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0) Then
            objModelComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add
            bNewComp = True
        Else
            objModelComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objModelComp.NumberOfParameters = 0 Then
                bNewComp = True
            Else
                objParameter = objModelComp.GetParameterAt(1)
                iTipoSec = objModelComp.ParameterValue(objParameter)
                ' A stored type other than 6 triggers removal and a full rebuild of the
                ' nine-parameter list.
                If iTipoSec <> 6 Then
                    'canc parametrici e procedo
                    RemoveParams(objPart)
                    bNewComp = True
                End If
            End If
        End If

        Try
            If bNewComp = True Then

                ' Positions fixed here: type 1, A 2, B 3, LRib 4, E 5, R 6, R1 7, R2 8, F 9.
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_TARR)

                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "A", dblA)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)
                'Length LRib impostata B/2
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "LRib", dblB / 2)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "E", dblE)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R", dblR)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R1", dblR1)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "R2", dblR2)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "F", dblF)

            Else
                ' Positions 2 to 9 are rewritten in creation order. LRib at 4 takes B / 2, so B =
                ' 80 gives 40 whatever A is.
                objParameter = objModelComp.GetParameterAt(2)
                objModelComp.ParameterValue(objParameter) = dblA
                objParameter = objModelComp.GetParameterAt(3)
                objModelComp.ParameterValue(objParameter) = dblB
                objParameter = objModelComp.GetParameterAt(4)
                objModelComp.ParameterValue(objParameter) = dblB / 2
                objParameter = objModelComp.GetParameterAt(5)
                objModelComp.ParameterValue(objParameter) = dblE
                objParameter = objModelComp.GetParameterAt(6)
                objModelComp.ParameterValue(objParameter) = dblR
                objParameter = objModelComp.GetParameterAt(7)
                objModelComp.ParameterValue(objParameter) = dblR1
                objParameter = objModelComp.GetParameterAt(8)
                objModelComp.ParameterValue(objParameter) = dblR2
                objParameter = objModelComp.GetParameterAt(9)
                objModelComp.ParameterValue(objParameter) = dblF
            End If
        Catch ex As Exception
        End Try

    End Sub
    '********************************************************************************************************************
    'Creazione parametrici Profilati
    '********************************************************************************************************************
    Public Sub CreateParamTubo(ByVal objPart As Object, ByVal dblD As Double, ByVal dblS As Double)

        ' Tube variant of the same flow, with only two dimensions stored after the type.
        Dim bNewComp As Boolean = False
        Dim objModelComp As Object
        Dim objParameter As Object
        Dim iTipoSec As Integer

        If (objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0) Then
            objModelComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add
            bNewComp = True
        Else
            objModelComp = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objModelComp.NumberOfParameters = 0 Then
                bNewComp = True
            Else
                objParameter = objModelComp.GetParameterAt(1)
                iTipoSec = objModelComp.ParameterValue(objParameter)
                ' A stored type other than 7 causes the earlier parameters to be removed and the
                ' tube list to be recreated.
                If iTipoSec <> 7 Then
                    'canc parametrici e procedo
                    RemoveParams(objPart)
                    bNewComp = True
                End If
            End If
        End If

        Try
            If bNewComp = True Then

                ' Creation order fixes type at 1, D at 2 and S at 3, which the update branch
                ' relies on.
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_TUBO)

                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "D", dblD)
                objModelComp.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "S", dblS)

            Else
                ' The update writes D to position 2 and S to position 3, with no derived value.
                ' For D = 60 and S = 3, those two numbers are stored as given.
                objParameter = objModelComp.GetParameterAt(2)
                objModelComp.ParameterValue(objParameter) = dblD
                objParameter = objModelComp.GetParameterAt(3)
                objModelComp.ParameterValue(objParameter) = dblS

            End If
        Catch ex As Exception
        End Try


    End Sub


 End Module
