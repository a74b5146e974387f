' Writes the dimension parameters of a steel profile part into the part's triParameters component,
' with one routine for the UPN profile and one for the L profile. Each routine finds or creates
' the component and reads the steel type stored in its first parameter. If that type belongs to
' another profile, or no parameters exist, it rebuilds the full set; otherwise it overwrites the
' existing values by position. The update path relies on the parameter order that the create path
' writes.
Option Explicit On

Imports IRONCADCOMInterop
Imports IRONCADCOMInterop.EyeTriangulationPartTypes
Imports IRONCADCOMInterop.EyeComponentTypes
Imports IRONCADCOMInterop.EyeShapeComponentTypes
Imports IRONCADCOMInterop.EyeParameterTypes
Imports IPROLibraryData
Imports IPROMain.modMain

Partial Module ParamUtils

    '------------------------------------------------------------------------------
    ' Function name...: CreateParamUPN()
    ' 
    ' Arguments.......: items
    ' Return value....: Nothing
    ' Description.....: Handles creating/editing parameter values of given properties
    '                   for UPN 
    ' -----------------------------------------------------------------------------   
    Public Sub CreateParamUPN(ByVal objPart As Object, ByVal dblH As Double, ByVal dblB As Double, ByVal dblA As Double,
                              ByVal dblE As Double, ByVal dblR As Double, ByVal dblR1 As Double)

        ' Chooses between a full rebuild of the parameter list and an in-place update by index.
        Dim bCreateNewParams As Boolean = False
        Dim objParam As Object
        Dim varParam As Object
        Dim iSteelType As Integer

        'Se il componente triParameters non esiste lo creo
        If objPart.Components(triParameters).Count = 0 Then
            ' A freshly added component has no parameters, so only the create path can fill it.
            objParam = objPart.Components(triParameters).Add()
            bCreateNewParams = True
        Else
            ' Only the first triParameters component is used, even if the part holds more than
            ' one.
            objParam = objPart.Components(triParameters).Item(1)
            'se non ci sono parametri li creo da capo
            If objParam.NumberOfParameters = 0 Then
                bCreateNewParams = True
            Else
                ' Position 1 always holds the steel type code, because the create path writes it
                ' first.
                varParam = objParam.GetParameterAt(1)
                iSteelType = objParam.ParameterValue(varParam)
                ' Any stored type other than 3 sends the part to a rebuild; for example, a part
                ' left by CreateParamL with 4 here gets its parameters removed and recreated as
                ' UPN.
                If Not iSteelType = 3 Then
                    ' Parameters from the other layout would sit at the wrong positions, so they
                    ' go through RemoveParams before the new set is written.
                    RemoveParams(objPart)
                    bCreateNewParams = True
                End If
            End If
        End If

        Try
            If bCreateNewParams Then
                ' The order of these calls fixes the positions: type 1, H 2, B 3, LRib 4, A 5, E
                ' 6, R 7, R1 8. The else branch depends on exactly this order.
                objParam.CreateNewParameter(triParameterTypeScalar, "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_UPN)

                objParam.CreateNewParameter(triParameterTypeLength, "H", dblH)

                objParam.CreateNewParameter(triParameterTypeLength, "B", dblB)
                ' LRib gets no argument of its own and copies B, both here and in the update
                ' branch.
                objParam.CreateNewParameter(triParameterTypeLength, "LRib", dblB)
                objParam.CreateNewParameter(triParameterTypeLength, "A", dblA)
                objParam.CreateNewParameter(triParameterTypeLength, "E", dblE)
                objParam.CreateNewParameter(triParameterTypeLength, "R", dblR)
                objParam.CreateNewParameter(triParameterTypeLength, "R1", dblR1)

            Else
                ' Updates go by position and not by name, so they hold only if the existing set
                ' was made by the create branch above.
                varParam = objParam.GetParameterAt(2)  'H
                objParam.ParameterValue(varParam) = dblH

                varParam = objParam.GetParameterAt(3)  'B
                objParam.ParameterValue(varParam) = dblB

                varParam = objParam.GetParameterAt(4)  'LRib
                objParam.ParameterValue(varParam) = dblB

                varParam = objParam.GetParameterAt(5)  'A
                objParam.ParameterValue(varParam) = dblA

                varParam = objParam.GetParameterAt(6)  'E
                objParam.ParameterValue(varParam) = dblE

                varParam = objParam.GetParameterAt(7)  'R
                objParam.ParameterValue(varParam) = dblR

                varParam = objParam.GetParameterAt(8)  'R1
                objParam.ParameterValue(varParam) = dblR1

            End If
        Catch ex As Exception

        End Try

    End Sub

    '------------------------------------------------------------------------------
    ' Function name...: CreateParamL()
    ' 
    ' Arguments.......: items
    ' Return value....: Nothing
    ' Description.....: Handles creating/editing parameter values of given properties
    '                   for L
    ' -----------------------------------------------------------------------------   
    Public Sub CreateParamL(ByVal objPart As Object, ByVal dblB As Double, ByVal dblA As Double, ByVal dblE As Double,
                              ByVal dblR As Double, ByVal dblR1 As Double)

        ' Works the same way as in CreateParamUPN, but the L layout has no H, so every position is
        ' one lower.
        Dim bCreateNewParams As Boolean = False
        Dim objParam As Object
        Dim varParam As Object
        Dim iSteelType As Integer

        'Se il componente triParameters non esiste lo creo
        If objPart.Components(triParameters).Count = 0 Then
            objParam = objPart.Components(triParameters).Add()
            bCreateNewParams = True
        Else
            objParam = objPart.Components(triParameters).Item(1)
            'se non ci sono parametri li creo da capo
            If objParam.NumberOfParameters = 0 Then
                bCreateNewParams = True
            Else
                varParam = objParam.GetParameterAt(1)
                iSteelType = objParam.ParameterValue(varParam)
                ' A stored type other than 4, including a UPN part's 3, triggers removal and a
                ' rebuild in the L layout.
                If Not (iSteelType = 4) Then
                    RemoveParams(objPart)
                    bCreateNewParams = True
                End If
            End If
        End If

        Try
            If bCreateNewParams Then
                ' The order gives type 1, B 2, A 3, LRib 4, E 5, R 6, R1 7, with A before LRib,
                ' unlike the UPN layout.
                objParam.CreateNewParameter(triParameterTypeScalar, "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_L)

                objParam.CreateNewParameter(triParameterTypeLength, "B", dblB)
                objParam.CreateNewParameter(triParameterTypeLength, "A", dblA)
                ' As in the UPN layout, LRib takes the B value.
                objParam.CreateNewParameter(triParameterTypeLength, "LRib", dblB)
                objParam.CreateNewParameter(triParameterTypeLength, "E", dblE)
                objParam.CreateNewParameter(triParameterTypeLength, "R", dblR)
                objParam.CreateNewParameter(triParameterTypeLength, "R1", dblR1)

            Else
                ' The indexes 2 to 7 follow the creation order above, so any change to that order
                ' must also change these indexes.
                varParam = objParam.GetParameterAt(2)  'B
                objParam.ParameterValue(varParam) = dblB

                varParam = objParam.GetParameterAt(3)  'A
                objParam.ParameterValue(varParam) = dblA

                varParam = objParam.GetParameterAt(4)  'LRib
                objParam.ParameterValue(varParam) = dblB

                varParam = objParam.GetParameterAt(5)  'E
                objParam.ParameterValue(varParam) = dblE

                varParam = objParam.GetParameterAt(6)  'R
                objParam.ParameterValue(varParam) = dblR

                varParam = objParam.GetParameterAt(7)  'R1
                objParam.ParameterValue(varParam) = dblR1

            End If
        Catch ex As Exception

        End Try

    End Sub
End Module
