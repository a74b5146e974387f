Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports CXU = MbCmnUtils
Imports CXO = MbCmnObjs
Imports CXC = MbCmnUtils.Common
Imports CXB = MbCmnUtils.Browser
Imports CXI = MbCmnUtils.Interop
Imports CX4gl = MbCmnUtils.OpenGLUtils
Imports CXM = MbCmnUtils.Math
Imports INT = Infragistics.Win
Imports ISC = IPROSteels.Common
Imports IPRC = IPROSteelsC.Common
Imports LIBD = IPROLibraryData
Imports INVD = IPROInvData
Imports FastenerData
Imports System.Data.OleDb
Imports IrcCp
Imports ICInterop = IronCADCOMInterop
Imports IPROSteels.Common.IprMisc21
Imports IPRMain
Imports IPRL = IPROLibraryData
Imports Infragistics.Win.UltraWinListView

Partial Module ParamUtils
    ''' <summary>
    ''' Takes B before H, but stores H in slot 2 and B in slot 3. The argument order and the slot
    ''' order differ, so callers must pass by position as declared.
    ''' </summary>
    Public Sub CreateParamT1(ByVal objPart As Object, _
                             ByVal dblB As Double, _
                             ByVal dblH As Double, _
                             ByVal dblT As Double)

        Dim bNewParam As Boolean = False
        Dim objParamSet As Object
        Dim objParam As Object
        Dim iType As Integer

        ' A part with no parameter component gets one added, and the new set is filled from
        ' scratch.
        If objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Add()
            bNewParam = True
        Else
            ' Only the first component in the collection is used. Item is indexed from 1 here,
            ' matching GetParameterAt below.
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Item(1)
            ' An existing but empty set is reused without calling RemoveParams.
            If objParamSet.NumberOfParameters = 0 Then
                bNewParam = True
            Else
                objParam = objParamSet.GetParameterAt(1)
                ' The value in slot 1 is taken as the profile type code. With Option Strict Off it
                ' is converted to Integer implicitly.
                iType = objParamSet.ParameterValue(objParam)
                ' Compares against the literal 17, while new sets are tagged with PROF_TYPE_T1.
                ' Any stored code other than 17 leads to RemoveParams and a full recreate.
                If iType <> 17 Then
                    ' Clears the parameters left by a different profile so the fixed slot layout
                    ' below can be rebuilt. The same objParamSet reference is then written to.
                    RemoveParams(objPart)
                    bNewParam = True
                End If
            End If
        End If

        ' Any exception from the late-bound calls is caught and discarded. A failure after some
        ' parameters are written leaves those writes in place, and the caller gets no indication.
        Try
            If bNewParam Then
                ' Creation order fixes the slots read and written elsewhere in this module: 1 is
                ' IPROSteelType, 2 is H, 3 is B, 4 is T.
                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeScalar, "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_T1)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "T", dblT)
            Else
                ' Overwrites values in place by slot rather than by name. For example, B=100,
                ' H=200, T=10 puts 200 in slot 2, 100 in slot 3 and 10 in slot 4. A set whose
                ' extra or reordered parameters still pass the type check would receive values in
                ' the wrong places.
                objParam = objParamSet.GetParameterAt(2)
                objParamSet.ParameterValue(objParam) = dblH

                objParam = objParamSet.GetParameterAt(3)
                objParamSet.ParameterValue(objParam) = dblB

                objParam = objParamSet.GetParameterAt(4)
                objParamSet.ParameterValue(objParam) = dblT
            End If

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Same scheme as CreateParamT1, but it writes and checks against the H1 type code.
    ''' </summary>
    Public Sub CreateParamH1(ByVal objPart As Object, _
                             ByVal dblB As Double, _
                             ByVal dblH As Double, _
                             ByVal dblT As Double)

        Dim bNewParam As Boolean = False
        Dim objParamSet As Object
        Dim objParam As Object
        Dim iType As Integer

        If objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Add()
            bNewParam = True
        Else
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objParamSet.NumberOfParameters = 0 Then
                bNewParam = True
            Else
                objParam = objParamSet.GetParameterAt(1)
                iType = objParamSet.ParameterValue(objParam)
                ' Unlike the T1 routine, the check uses the same named constant that is written
                ' when the set is created. A set this routine builds therefore passes the check
                ' next time and is updated in place.
                If iType <> IPROSteels.SteelTypes.PROF_TYPE_H1 Then
                    RemoveParams(objPart)
                    bNewParam = True
                End If
            End If
        End If

        Try
            If bNewParam Then
                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeScalar, "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_H1)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "T", dblT)
            Else
                objParam = objParamSet.GetParameterAt(2)
                objParamSet.ParameterValue(objParam) = dblH

                objParam = objParamSet.GetParameterAt(3)
                objParamSet.ParameterValue(objParam) = dblB

                objParam = objParamSet.GetParameterAt(4)
                objParamSet.ParameterValue(objParam) = dblT
            End If

        Catch ex As Exception
        End Try


    End Sub

    Public Sub CreateParamI(ByVal objPart As Object, _
                           ByVal dblB As Double, _
                           ByVal dblH As Double, _
                           ByVal dblT As Double, _
                           ByVal dblT1 As Double)

        Dim bNewParam As Boolean = False
        Dim objParamSet As Object
        Dim objParam As Object
        Dim iType As Integer

        If objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Add()
            bNewParam = True
        Else
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objParamSet.NumberOfParameters = 0 Then
                bNewParam = True
            Else
                objParam = objParamSet.GetParameterAt(1)
                iType = objParamSet.ParameterValue(objParam)
                ' A set written by the T1, H1 or U1 routine has a different code and only four
                ' slots. It is cleared and rebuilt, so slot 5 always exists before the update
                ' branch writes to it.
                If iType <> IPROSteels.SteelTypes.PROF_TYPE_I Then
                    RemoveParams(objPart)
                    bNewParam = True
                End If
            End If
        End If

        Try
            If bNewParam Then
                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeScalar, "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_I)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)
                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "T", dblT)

                ' T1 is created last so that it takes slot 5, the slot the update branch writes
                ' below.
                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "T1", dblT1)
            Else
                objParam = objParamSet.GetParameterAt(2)
                objParamSet.ParameterValue(objParam) = dblH

                objParam = objParamSet.GetParameterAt(3)
                objParamSet.ParameterValue(objParam) = dblB

                objParam = objParamSet.GetParameterAt(4)
                objParamSet.ParameterValue(objParam) = dblT

                ' Slot 5 holds T1 only for sets that passed the PROF_TYPE_I check above.
                objParam = objParamSet.GetParameterAt(5)
                objParamSet.ParameterValue(objParam) = dblT1
            End If

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Same four-slot layout as the T1 and H1 routines, tagged with PROF_TYPE_U1. Switching a part
    ''' between these profiles rebuilds its parameters even though the slot count matches.
    ''' </summary>
    Public Sub CreateParamU1(ByVal objPart As Object, _
                             ByVal dblB As Double, _
                             ByVal dblH As Double, _
                             ByVal dblT As Double)

        Dim bNewParam As Boolean = False
        Dim objParamSet As Object
        Dim objParam As Object
        Dim iType As Integer

        If objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Count = 0 Then
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Add()
            bNewParam = True
        Else
            objParamSet = objPart.Components(ICInterop.EyeShapeComponentTypes.triParameters).Item(1)
            If objParamSet.NumberOfParameters = 0 Then
                bNewParam = True
            Else
                objParam = objParamSet.GetParameterAt(1)
                iType = objParamSet.ParameterValue(objParam)
                ' Matching the U1 code is the only condition for the in-place update. A matching
                ' set is assumed to have the four slots created below.
                If iType <> IPROSteels.SteelTypes.PROF_TYPE_U1 Then
                    RemoveParams(objPart)
                    bNewParam = True
                End If
            End If
        End If

        Try
            If bNewParam Then
                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeScalar, "IPROSteelType", IPROSteels.SteelTypes.PROF_TYPE_U1)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "H", dblH)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "B", dblB)

                objParamSet.CreateNewParameter(ICInterop.EyeParameterTypes.triParameterTypeLength, "T", dblT)
            Else
                ' The same positional mapping as the other four-slot routines: H to slot 2, B to
                ' slot 3, T to slot 4.
                objParam = objParamSet.GetParameterAt(2)
                objParamSet.ParameterValue(objParam) = dblH

                objParam = objParamSet.GetParameterAt(3)
                objParamSet.ParameterValue(objParam) = dblB

                objParam = objParamSet.GetParameterAt(4)
                objParamSet.ParameterValue(objParam) = dblT
            End If

        Catch ex As Exception
        End Try


    End Sub


End Module
