' Stores the dimensions of omega-shaped and C-shaped steel profiles as named parameters on the
' first parameters component of a part. Each routine first decides whether to build the parameter
' list from scratch or to rewrite it in place. It rebuilds when the part has no parameters
' component, when that component holds no parameters, or when its first parameter holds a type
' code other than the one that routine expects; in that last case it calls RemoveParams first.
' Creation writes a scalar type marker followed by the length parameters in a fixed order, and
' updates rely on that same order to address each value by position.
Imports System
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports IRONCADCOMInterop
Imports EysTools.Tools
Imports CXAPPLib

Partial Module ParamUtils

#Region "CreateParamOmega"
    ''' <summary>
    ''' Writes seven parameters: the type marker, then A, B, C, D, S, RExt and RInt. On update, slot
    ''' 1 is left untouched and slots 2 to 8 receive the new values.
    ''' </summary>
    Public Sub CreateParamOmega(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblC As Double, ByVal dblD As Double, ByVal dblSpess As Double, _
    ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)
        'altro codice per il raggio

        If dRadiusExt < 0 And dRadiusInt < 0 Then
            ' Both radii default to half the thickness only when both are negative. For example, S
            ' = 3 with both radii at -1 gives 1.5 each. If only one radius is negative, both are
            ' kept as passed.
            dRadiusExt = dblSpess / 2
            dRadiusInt = dblSpess / 2
        End If

        ' bCreate selects between appending new parameters and overwriting existing ones by index.
        Dim bCreate As Boolean = False
        Dim triParameters As Object
        If objPart.Components(EyeShapeComponentTypes.triParameters).Count = 0 Then
            triParameters = objPart.Components(EyeShapeComponentTypes.triParameters).Add
            bCreate = True
        Else
            triParameters = objPart.Components(EyeShapeComponentTypes.triParameters).Item(1)
            ' The first parameter is read as an integer type code, the same slot the creation
            ' branch fills with the steel-type marker.
            If triParameters.NumberOfParameters = 0 Then
                bCreate = True
            Else
                Dim p As Object
                p = triParameters.GetParameterAt(1)
                Dim iType As Integer = triParameters.ParameterValue(p)

                '#### 14.06.2017 @@@@
                'SE NON PIU OMEGA RICOMINCIO DA DEFAULT
                If iType <> 13 Then
                    ' The stored list belongs to another profile shape, so it is removed and
                    ' rebuilt to keep the positional layout this routine expects.
                    RemoveParams(objPart)
                    bCreate = True
                End If
                '#################
            End If
        End If

        Try
            ' Creation order defines the indices used by the update branch below, so reordering
            ' these calls would shift every positional write.
            If bCreate Then
                '#### 29.12.16 SALVGUARDO TIPO PER DIFFERENZIARE PROFILO CHIUSO POLIGONALE
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_OMEGA)
                '####

                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "A", dblA)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "B", dblB)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "C", dblC)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "D", dblD)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "S", dblSpess)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "RExt", dRadiusExt)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "RInt", dRadiusInt)
            Else
                Dim p As Object
                ' Positions are 1-based here, and index 1 is the type marker, so A starts at 2.
                p = triParameters.GetParameterAt(2)
                triParameters.ParameterValue(p) = dblA
                p = triParameters.GetParameterAt(3)
                triParameters.ParameterValue(p) = dblB
                p = triParameters.GetParameterAt(4)
                triParameters.ParameterValue(p) = dblC
                p = triParameters.GetParameterAt(5)
                triParameters.ParameterValue(p) = dblD
                p = triParameters.GetParameterAt(6)
                triParameters.ParameterValue(p) = dblSpess
                p = triParameters.GetParameterAt(7)
                triParameters.ParameterValue(p) = dRadiusExt
                p = triParameters.GetParameterAt(8)
                triParameters.ParameterValue(p) = dRadiusInt
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "CreateParamC"
    ''' <summary>
    ''' Same flow as the omega routine but without D, so six parameters follow the type marker and
    ''' updates cover slots 2 to 7.
    ''' </summary>
    Public Sub CreateParamC(ByVal objPart As Object, ByVal dblA As Double, ByVal dblB As Double, ByVal dblC As Double, ByVal dblSpess As Double, _
    ByVal dRadiusExt As Double, ByVal dRadiusInt As Double)
        'altro codice per il raggio

        If dRadiusExt < 0 And dRadiusInt < 0 Then
            ' The same defaulting rule applies: both radii become half the thickness only when
            ' both are negative.
            dRadiusExt = dblSpess / 2
            dRadiusInt = dblSpess / 2
        End If

        Dim bCreate As Boolean = False
        Dim triParameters As Object
        If objPart.Components(EyeShapeComponentTypes.triParameters).Count = 0 Then
            triParameters = objPart.Components(EyeShapeComponentTypes.triParameters).Add
            bCreate = True
        Else
            triParameters = objPart.Components(EyeShapeComponentTypes.triParameters).Item(1)
            If triParameters.NumberOfParameters = 0 Then
                bCreate = True
            Else
                Dim p As Object
                p = triParameters.GetParameterAt(1)
                ' Any stored type code other than 14 triggers a full rebuild.
                Dim iType As Integer = triParameters.ParameterValue(p)

                '#### 14.06.2017 @@@@
                'SE NON PIU C RICOMINCIO DA DEFAULT
                If iType <> 14 Then
                    RemoveParams(objPart)
                    bCreate = True
                End If
                '#################
            End If
        End If

        Try
            ' The absence of D makes S the fifth parameter here rather than the sixth, so the two
            ' layouts cannot be updated interchangeably.
            If bCreate Then
                '#### 29.12.16 SALVGUARDO TIPO PER DIFFERENZIARE PROFILO CHIUSO POLIGONALE
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeScalar, "GARSAVIKSteelType", IPROSteels.SteelTypes.PROF_TYPE_C)
                '####

                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "A", dblA)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "B", dblB)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "C", dblC)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "S", dblSpess)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "RExt", dRadiusExt)
                triParameters.CreateNewParameter(EyeParameterTypes.triParameterTypeLength, "RInt", dRadiusInt)

            Else
                Dim p As Object
                ' Indices follow the creation order above: A=2, B=3, C=4, S=5, RExt=6, RInt=7.
                p = triParameters.GetParameterAt(2)
                triParameters.ParameterValue(p) = dblA
                p = triParameters.GetParameterAt(3)
                triParameters.ParameterValue(p) = dblB
                p = triParameters.GetParameterAt(4)
                triParameters.ParameterValue(p) = dblC
                p = triParameters.GetParameterAt(5)
                triParameters.ParameterValue(p) = dblSpess
                p = triParameters.GetParameterAt(6)
                triParameters.ParameterValue(p) = dRadiusExt
                p = triParameters.GetParameterAt(7)
                triParameters.ParameterValue(p) = dRadiusInt
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Module
