Imports Ice
Imports IronCadExt
Imports System.Math
Imports IronCADCOMInterop

Partial Friend Module ParamUtils

    ''' <summary>
    ''' Writes the hollow rectangular dimensions L, L1, RInt, RExt and S to the first parameters
    ''' component of the part. Pass both radii negative to get the defaults derived from S.
    ''' </summary>
    Public Sub CreateParamRettCavo(ByVal objPart As Object, ByVal dblL As Double, ByVal dblL1 As Double, ByVal dRInt As Double, ByVal dRExt As Double, ByVal dblS As Double)

        'When no radii are given, derive them from the thickness S.
        If (dRInt < 0 And dRExt < 0) Then
            ' The defaults apply only when both radii are negative; if just one is negative, both
            ' values pass through unchanged. RInt is 0.5·S and RExt is 1.5·S, so S = 4 gives RInt
            ' 2 and RExt 6.
            dRInt = dblS * 1.5 - dblS
            dRExt = dblS * 1.5


        End If

        'Check whether the parameters component already exists on the part.
        'If it doesn't, we need to create it.
        Dim bNeedToCreate As Boolean = False
        Dim objRect As Object
        ' Only the first parameters component (Item is 1-based) is ever checked or reused. Any
        ' further components are left alone.
        If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objRect = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add()
            bNeedToCreate = True
        Else
            'First grab a reference to the first triParameters in the body.
            objRect = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            'Test whether the triparameter component is empty, by looking at the number of parameters
            If objRect.NumberOfParameters = 0 Then
                'No parameters so we need to create them
                bNeedToCreate = True
            Else
                'The triparameter has parameters. So check whether this is the right type of triParameters.
                Dim Param As Object = objRect.GetParameterAt(1)
                Dim strType As Integer = objRect.ParameterValue(Param)
                ' The literal 8 must match the type value written at creation below. If they
                ' differ, every call removes the set and creates it again.
                If strType <> 8 Then
                    'There are parameters here, but they are not the ones we want. So wipe out this triparamters object and create the right one.
                    RemoveParams(objPart)
                    bNeedToCreate = True
                End If
            End If
        End If


        'Now try to add or change the parameters.
        Try
            ' Any exception from these calls is discarded and the sub returns normally. A failure
            ' partway through can leave only some of the parameters written.
            If bNeedToCreate Then
                'Create the type and the 5 dimension parameters
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_CAVRETT)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "L", dblL)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "L1", dblL1)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "RInt", dRInt)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "RExt", dRExt)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "S", dblS)
            Else
                'The parameters already exist. So simply update their values.
                Dim Param As Object
                ' Updating by position relies on the creation order: 1 is the type, then L, L1,
                ' RInt, RExt and S at 2 to 6. Reordering the CreateNewParameter calls changes
                ' which value lands where.
                Param = objRect.GetParameterAt(2)
                objRect.ParameterValue(Param) = dblL
                Param = objRect.GetParameterAt(3)
                objRect.ParameterValue(Param) = dblL1
                Param = objRect.GetParameterAt(4)
                objRect.ParameterValue(Param) = dRInt
                Param = objRect.GetParameterAt(5)
                objRect.ParameterValue(Param) = dRExt
                Param = objRect.GetParameterAt(6)
                objRect.ParameterValue(Param) = dblS
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Writes the flat bar dimensions L and S to the first parameters component of the part.
    ''' </summary>
    Public Sub CreateParamRett(ByVal objPart As Object, ByVal dblL As Double, ByVal dblS As Double)
        'Check whether the parameters component already exists on the part.
        'If it doesn't, we need to create it.
        Dim bNeedToCreate As Boolean = False
        Dim objRect As Object
        If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objRect = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add()
            bNeedToCreate = True
        Else
            'First grab a reference to the first triParameters in the body.
            objRect = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            'Test whether the triparameter component is empty, by looking at the number of parameters
            If objRect.NumberOfParameters = 0 Then
                'No parameters so we need to create them
                bNeedToCreate = True
            Else
                'The triparameter has parameters. So check whether this is the right type of triParameters.
                Dim Param As Object = objRect.GetParameterAt(1)
                Dim strType As Integer = objRect.ParameterValue(Param)
                ' The literal 10 must match the type value written at creation below, or the set
                ' is recreated on every call.
                If strType <> 10 Then
                    'There are parameters here, but they are not the ones we want. So wipe out this triparamters object and create the right one.
                    RemoveParams(objPart)
                    bNeedToCreate = True
                End If
            End If
        End If


        'Now try to add or change the parameters.
        Try
            If bNeedToCreate Then
                'Create the 3 parameters 
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_PIATTO)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "L", dblL)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "S", dblS)

            Else
                'The parameters already exist. So simply update their values.
                Dim Param As Object
                ' Positions follow the creation order: 1 is the type, 2 is L and 3 is S.
                Param = objRect.GetParameterAt(2)
                objRect.ParameterValue(Param) = dblL
                Param = objRect.GetParameterAt(3)
                objRect.ParameterValue(Param) = dblS
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Writes the round bar diameter D to the first parameters component of the part.
    ''' </summary>
    Public Sub CreateParamTondo(ByVal objPart As Object, ByVal dblD As Double)

        'Check whether the parameters component already exists on the part.
        'If it doesn't, we need to create it.
        Dim bNeedToCreate As Boolean = False
        Dim objRect As Object
        If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objRect = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Add()
            bNeedToCreate = True
        Else
            'First grab a reference to the first triParameters in the body.
            objRect = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            'Test whether the triparameter component is empty, by looking at the number of parameters
            If objRect.NumberOfParameters = 0 Then
                'No parameters so we need to create them
                bNeedToCreate = True
            Else
                'The triparameter has parameters. So check whether this is the right type of triParameters.
                Dim Param As Object = objRect.GetParameterAt(1)
                Dim strType As Integer = objRect.ParameterValue(Param)
                ' The literal 11 must match the type value written at creation below, or the set
                ' is recreated on every call.
                If strType <> 11 Then
                    'There are parameters here, but they are not the ones we want. So wipe out this triparamters object and create the right one.
                    RemoveParams(objPart)
                    bNeedToCreate = True
                End If
            End If
        End If


        'Now try to add or change the parameters.
        Try
            If bNeedToCreate Then
                'Create the 2 parameters 
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_TONDO)
                objRect.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, "D", dblD)

            Else
                'The parameters already exist. So simply update their values.
                Dim Param As Object
                ' Position 2 holds D because it is created right after the type at position 1.
                Param = objRect.GetParameterAt(2)
                objRect.ParameterValue(Param) = dblD

            End If
        Catch ex As Exception

        End Try

    End Sub
End Module
