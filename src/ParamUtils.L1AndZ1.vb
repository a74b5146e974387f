#Region " Imported Namespaces "
Imports System.Reflection

Imports Microsoft.Win32

Imports System.Runtime.InteropServices
Imports Infragistics.Win
Imports ICADApp = Steel_Detailing.IPROMain.IntelliCAD
Imports IRONCADAPP = Steel_Detailing.IPROMain.IRONCAD
#End Region

Partial Module ParamUtils

    'metodi per la gestione dei parametri riferiti ai profilati
    '------------------------------------------------------------------------------------
    Public Sub CreateParamL1(ByVal objPart As Object, ByVal dblB As Double, _
                                                       ByVal dblH As Double, _
                                                       ByVal dblT As Double)
        '------------------------------------------------------------------------------------
        'procedura di aggiornamento dei parametri del profilato
        '--> Inputs:
        'objPart: parte solida 
        'dbls: valore da memorizzare
        '<-- Output:
        'nessuno

        'Indicatore di creazione nuovi parametri
        Dim bCreate As Boolean = False
        Dim objZParamMgr, objParam As Object

        ' Only the first parameters component is ever used; any further ones are neither read nor
        ' changed. The L set is IPROSteelType, H, B, T at positions 1 to 4.
        If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then 'non esistono parametri del profilato

            'Impostazione Gestione parametri
            objZParamMgr = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters) _
                                                                    .Add 'gestore dei parametri
            'memorizzazione parametri solido

            'abilita creazione parametri
            bCreate = True
        Else
            objZParamMgr = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            ' A manager that exists but holds no parameters is filled from scratch, like a newly
            ' added one.
            If objZParamMgr.NumberOfParameters = 0 Then
                bCreate = True
            Else
                Dim objIndex As Object = objZParamMgr.GetParameterAt(1)
                Dim eZType As Integer = _
                                objZParamMgr.ParameterValue(objIndex)
                ' Only the first parameter is read to identify the set. Any value other than 17
                ' causes the whole set to be removed and recreated instead of updated.
                If eZType <> 17 Then
                    'devono essere eliminati i parametri sebbene il comando
                    ' Modifica parametri non permetta modifiche ai parametri stessi
                    'ma solo ai valori
                    'eliminazione parametri e componenti parameters
                    ParamUtils.RemoveParams(objPart)
                    bCreate = True
                End If
            End If
        End If

        ' Exceptions from creating or writing parameters are caught and ignored, so the Sub
        ' returns normally even if only some values were stored.
        Try
            If bCreate = True Then 'crea tutti i parametri

                'crea il parametro tipologia di profilo
                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, _
                                               "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_L1)

                ' H is created before B even though B comes first in the argument list. The
                ' positional writes in the update branch depend on this order, so keep it.
                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
                                                       "H", dblH) 'altezze del profilato

                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
                                                       "B", dblB) 'larghezza del profilato

                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
                                                       "T", dblT) 'spessore del profilato

            Else 'solo modifica dei valori
                ' This branch relies on the creation order above: position 1 is the profile type,
                ' 2 is H, 3 is B, 4 is T. Reordering the CreateNewParameter calls would send these
                ' values to the wrong parameters.
                objParam = objZParamMgr.GetParameterAt(2)
                objZParamMgr.ParameterValue(objParam) = dblH

                objParam = objZParamMgr.GetParameterAt(3)
                objZParamMgr.ParameterValue(objParam) = dblB

                objParam = objZParamMgr.GetParameterAt(4)
                objZParamMgr.ParameterValue(objParam) = dblT
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This follows the same rules as CreateParamL1, with the extra C value. The set is
    ''' IPROSteelType, H, B, C, T at positions 1 to 5.
    ''' </summary>
    Public Sub CreateParamZ1(ByVal objPart As Object, ByVal dblB As Double, _
                                                       ByVal dblH As Double, _
                                                       ByVal dblC As Double, _
                                                       ByVal dblT As Double)
        '------------------------------------------------------------------------------------
        'procedura di aggiornamento dei parametri del profilato
        '--> Inputs:
        'objPart: parte solida 
        'dbls: valore da memorizzare
        '<-- Output:
        'nessuno

        'Indicatore di creazione nuovi parametri
        Dim bCreate As Boolean = False
        Dim objZParamMgr, objParam As Object

        If objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then 'non esistono parametri del profilato

            'Impostazione Gestione parametri
            objZParamMgr = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters) _
                                                                    .Add 'gestore dei parametri
            'memorizzazione parametri solido

            'abilita creazione parametri
            bCreate = True
        Else
            objZParamMgr = objPart.Components(IronCADCOMInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objZParamMgr.NumberOfParameters = 0 Then
                bCreate = True
            Else
                Dim objIndex As Object = objZParamMgr.GetParameterAt(1)
                Dim eZType As Integer = _
                                objZParamMgr.ParameterValue(objIndex)
                ' Any first value other than the Z profile type triggers removal and full
                ' recreation.
                If eZType <> IPROSteels.SteelTypes.PROF_TYPE_Z1 Then
                    'devono essere eliminati i parametri sebbene il comando
                    ' Modifica parametri non permetta modifiche ai parametri stessi
                    'ma solo ai valori
                    'eliminazione parametri e componenti parameters
                    ParamUtils.RemoveParams(objPart)
                    bCreate = True
                End If
            End If
        End If

        Try
            If bCreate = True Then 'crea tutti i parametri

                'crea il parametro tipologia di profilo
                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeScalar, _
                                               "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_Z1)

                ' The creation order H, B, C, T fixes the positions used by the update branch
                ' below.
                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
                                                       "H", dblH) 'altezze del profilato

                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
                                                       "B", dblB) 'larghezza del profilato

                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
                                                       "C", dblC) 'contro flangia del profilato

                objZParamMgr.CreateNewParameter(IronCADCOMInterop.EyeParameterTypes.triParameterTypeLength, _
                                                       "T", dblT) 'spessore del profilato

            Else 'solo modifica dei valori
                ' Positions follow the creation order: 2 is H, 3 is B, 4 is C, 5 is T. C takes
                ' position 4 here, so T moves to 5, unlike the L layout.
                objParam = objZParamMgr.GetParameterAt(2)
                objZParamMgr.ParameterValue(objParam) = dblH

                objParam = objZParamMgr.GetParameterAt(3)
                objZParamMgr.ParameterValue(objParam) = dblB

                objParam = objZParamMgr.GetParameterAt(4)
                objZParamMgr.ParameterValue(objParam) = dblC

                objParam = objZParamMgr.GetParameterAt(5)
                objZParamMgr.ParameterValue(objParam) = dblT
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
