' Adds, removes and finds the cuts at the start (type 0) and end (type 1) of a steel profile part,
' and shifts the part's anchor to line it up with another profile. CreateEndCuts reads the catalog
' row for the current profile code, converts it to scene units, and for each end either rebuilds
' the cut through AddEndCut and CreateEndCutShape or deletes it through RemoveEndCut and zeroes
' the stored distance, then refreshes connectors. A cut shape is recognised in the part's history
' by its first variable component: name entry "EndCut" and number entry 2 equal to the cut type.
' GetCutTollerance reads number entry 1 of that same component. SetAnchorPosition compares the
' main extrusions of this part and of a given shape to pick anchor offsets in X, Y or Z.
#Region "Imports"

Option Strict Off
Option Explicit On

Imports System.IO
Imports IronCADCOMInterop

#End Region

Partial Public Class IPROSteels

#Region "Variabili Membro"

#End Region

#Region "Metodi Privati"

#Region "Metodi Taglio"

    ''' <summary>
    ''' Walks the history shapes of m_objShapePart in order and stops at the first unsuppressed
    ''' extrusion whose size-box height exceeds 1. If no shape qualifies, the loop runs out and the
    ''' last shape visited is returned, not Nothing. Nothing comes back only when the history holds
    ''' no shapes at all. Because the test uses And rather than AndAlso, the type is read even for
    ''' suppressed shapes.
    ''' </summary>
    Private Function GetIShapeSteel() As Object

        Dim i As Integer
        Dim objShape As Object = Nothing

        For i = 1 To m_objShapePart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
            objShape = m_objShapePart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
            If (objShape.suppressed = False And objShape.type = EyeShapeTypes.triExtrudeShape) Then
                'estrusione
                Dim iSizeBox As Object
                iSizeBox = objShape.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                If CDbl(iSizeBox.Variable(EyeSizeboxComponentVariables.triHeight).Value) > 1 Then
                    Exit For
                End If
            End If
        Next i
        Return objShape

    End Function

    ''' <summary>
    ''' Same search as the parameterless overload, but over the history of the part passed in.
    ''' SetAnchorPosition uses it to get the reference extrusion of another profile.
    ''' </summary>
    Private Function GetIShapeSteel(ByVal objPart As Object) As Object

        Dim i As Integer
        Dim objShape As Object = Nothing

        For i = 1 To objPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
            objShape = objPart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(i)
            If (objShape.suppressed = False And objShape.type = EyeShapeTypes.triExtrudeShape) Then
                'estrusione
                Dim iSizeBox As Object
                iSizeBox = objShape.Components(EyeShapeComponentTypes.triSizeBox).Item(1)
                If CDbl(iSizeBox.Variable(EyeSizeboxComponentVariables.triHeight).Value) > 1 Then
                    Exit For
                End If
            End If
        Next i
        Return objShape

    End Function

    ''' <summary>
    ''' Acts only when the placement is attached to the start or the end. The "master" sizes come
    ''' from this part's own extrusion and the "slave" sizes from objMasterShape's extrusion. Every
    ''' offset is built from those two X/Y extents and m_iSteelType, and is written into
    ''' m_objShapePart's anchor.
    ''' </summary>
    Private Sub SetAnchorPosition(ByVal objMasterShape As Object, ByVal objSlaveShape As Object, ByVal cPlacement As Placement)

        ' controllo se il punto di attacco e' diverso da Base
        If cPlacement.AttachedToStart Or cPlacement.AttachedToEnd Then
            Debug.Print("Punto su Profilato esistente " & cPlacement.OverDropAttachPointIndex)
            Debug.Print("Punto su Profilato inserito  " & cPlacement.LandingAttachPointIndex)
            Debug.Print("Tipo Profilato " & m_iSteelType)
            Debug.Print("")

            Dim objMasterBox As Object = GetIShapeSteel()
            Dim objSlaveBox As Object = GetIShapeSteel(objMasterShape)

            ' coordinate del primo Shape del Profilato Master
            Dim cMaster_X As Double
            Dim cMaster_Y As Double
            Dim cMaster_Z As Double

            ' coordinate del primo Shape del Profilato Slave
            Dim cSlave_X As Double
            Dim cSlave_Y As Double
            Dim cSlave_Z As Double

            ' Guards the size reads below. Given how GetIShapeSteel works, this only triggers when
            ' one of the two histories is empty.
            If objSlaveBox Is Nothing Or objMasterBox Is Nothing Then Exit Sub

            Call GetSizeBox(objMasterBox, cMaster_X, cMaster_Y, cMaster_Z)
            Call GetSizeBox(objSlaveBox, cSlave_X, cSlave_Y, cSlave_Z)

            ' With landing index 0, the overdrop index picks the axis. Indexes 2, 4, 6 and 8 set
            ' the X anchor and 3, 5, 7 and 9 set the Y anchor. Pairs 2/8, 4/6, 3/9 and 5/7 compute
            ' identical values. Any other index changes nothing.
            If cPlacement.LandingAttachPointIndex = 0 Then
                Select Case cPlacement.OverDropAttachPointIndex
                    Case 2
                        '********************
                        ' punto Mezzeria Sinistra Master
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_UPN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_UPE Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_U Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_C Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_TUBOPEN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_OMEGA Then
                            ' For channel-like profiles and for L/LF, the offset is half the other
                            ' profile's width. For example, cSlave_X = 200 gives an X anchor of
                            ' 100, whatever this part's own width is.
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, cSlave_X / 2)
                        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Then
                            ' L o LF
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, cSlave_X / 2)
                        Else
                            ' Centres the two widths on each other. With cSlave_X = 300 and
                            ' cMaster_X = 200, the anchor X is (300 - 200) / 2 = 50, and it turns
                            ' negative when this part is the wider one.
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, (cSlave_X - cMaster_X) / 2)
                        End If
                    Case 3
                        '********************
                        ' punto Mezzeria Basso Master
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_T Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_TARR Then
                            ' L LF T o TARR
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, cSlave_Y / 2)
                        Else
                            ' Same centring on the Y extents. With cSlave_Y = 400 and cMaster_Y =
                            ' 300, the anchor Y becomes 50.
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, (cSlave_Y - cMaster_Y) / 2)
                        End If
                    Case 4
                        '********************
                        ' punto Mezzeria Sinistra Slave
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_UPN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_UPE Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_U Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_C Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_TUBOPEN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_OMEGA Then
                            ' Takes the absolute value, so the sign is lost. With cSlave_X = 300
                            ' and cMaster_X = 100 this gives |150 - 100| = 50. The L branch below
                            ' yields -50 for the same sizes, and the general branch yields -(300 -
                            ' 100) / 2 = -100.
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, Math.Abs((cSlave_X / 2 - cMaster_X)))
                        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Then
                            ' L o LF
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, -(cSlave_X / 2 - cMaster_X))
                        Else
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, (-(cSlave_X - cMaster_X)) / 2)
                        End If
                    Case 5
                        '********************
                        ' punto Mezzeria Basso Slave
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_T Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_TARR Then
                            ' L o LF o T
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, -(cSlave_Y / 2 - cMaster_Y))
                        Else
                            ' Mirror of case 3: the same magnitude as there, with the sign flipped
                            ' for the general profile types.
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, (-(cSlave_Y - cMaster_Y)) / 2)
                        End If
                    Case 6
                        '********************
                        ' punto Mezzeria Sinistra Slave Dietro
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_UPN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_UPE Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_U Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_C Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_TUBOPEN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_OMEGA Then
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, Math.Abs((cSlave_X / 2 - cMaster_X)))
                        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Then
                            ' L o LF
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, -(cSlave_X / 2 - cMaster_X))
                        Else
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, (-(cSlave_X - cMaster_X)) / 2)
                        End If
                    Case 7
                        '********************
                        ' punto Mezzeria Basso Slave Dentro
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_T Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_TARR Then
                            ' L o LF o T
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, -(cSlave_Y / 2 - cMaster_Y))
                        Else
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, (-(cSlave_Y - cMaster_Y)) / 2)
                        End If
                    Case 8
                        '********************
                        ' punto Mezzeria Destra Master
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_UPN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_UPE Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_U Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_C Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_TUBOPEN Or _
                                    m_iSteelType = SteelTypes.PROF_TYPE_OMEGA Then
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, cSlave_X / 2)
                        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Then
                            ' L o LF
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, cSlave_X / 2)
                        Else
                            Call Utils.SetShapeAnchorPositionX(m_objShapePart, (cSlave_X - cMaster_X) / 2)
                        End If
                    Case 9
                        '********************
                        ' punto Mezzeria Alto Master
                        '********************
                        If m_iSteelType = SteelTypes.PROF_TYPE_L Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_LF Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_T Or _
                           m_iSteelType = SteelTypes.PROF_TYPE_TARR Then
                            ' L o LF o T
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, cSlave_Y / 2)
                        Else
                            Call Utils.SetShapeAnchorPositionY(m_objShapePart, (cSlave_Y - cMaster_Y) / 2)
                        End If
                End Select
            End If

            ' With overdrop index 0, landing index 2 or 4 moves the Z anchor by half the other
            ' profile's X extent, and 3 or 5 by half its Y extent. This block and the next cannot
            ' both fire, because the overdrop index cannot be 0 and 1 at once.
            If cPlacement.OverDropAttachPointIndex = 0 Then
                Select Case cPlacement.LandingAttachPointIndex
                    Case 2, 4
                        '********************
                        ' punto Mezzeria Sinistra Master
                        '********************
                        Call Utils.SetShapeAnchorPositionZ(m_objShapePart, cSlave_X / 2)
                    Case 3, 5
                        '********************
                        ' punto Mezzeria Basso Master
                        '********************
                        Call Utils.SetShapeAnchorPositionZ(m_objShapePart, cSlave_Y / 2)
                End Select
            End If

            ' Overdrop index 1 applies exactly the same Z offsets as index 0.
            If cPlacement.OverDropAttachPointIndex = 1 Then
                Select Case cPlacement.LandingAttachPointIndex
                    Case 2, 4
                        '********************
                        ' punto Mezzeria Destra
                        '********************
                        Call Utils.SetShapeAnchorPositionZ(m_objShapePart, cSlave_X / 2)
                    Case 3, 5
                        '********************
                        ' punto Mezzeria Alto
                        '********************
                        Call Utils.SetShapeAnchorPositionZ(m_objShapePart, cSlave_Y / 2)
                End Select
            End If

        End If

    End Sub

#End Region

#End Region

#Region "Metodi Pubblici"

#Region "Metodi Taglio"

    ''' <summary>
    ''' Only HE, IPN, UPE, UPN, L, T and TARR profiles can carry end cuts. For any other type, both
    ''' cuts are deleted and both distances reset. UpdateConnectors runs afterwards in every case,
    ''' so connectors follow the new geometry.
    ''' </summary>
    Public Sub CreateEndCuts()

        If m_iSteelType = SteelTypes.PROF_TYPE_HE Or _
            m_iSteelType = SteelTypes.PROF_TYPE_IPN Or _
            m_iSteelType = SteelTypes.PROF_TYPE_UPE Or _
            m_iSteelType = SteelTypes.PROF_TYPE_UPN Or _
            m_iSteelType = SteelTypes.PROF_TYPE_L Or _
            m_iSteelType = SteelTypes.PROF_TYPE_T Or _
            m_iSteelType = SteelTypes.PROF_TYPE_TARR Then

            Dim strValues() As String = Nothing
            Dim strSceneValues() As String = Nothing

            Dim eCompUnit As ICAOCommon.UnitUtils.ICUnit
            ' The catalog is read only when at least one cut is wanted. If the read fails or is
            ' skipped, strSceneValues stays Nothing, and AddEndCut then just removes the old cut
            ' without building a new one.
            If (m_bCreateStartCut = True Or m_bCreateEndCut = True) Then
                Dim strPath As String = ""
                Dim strLibraryPath As String = ""
                strPath = Utils.GetLibraryDataFolder(m_iIDNorma)
                ' When the library has no data folder for m_iIDNorma, the user normative folder is
                ' tried next. If that folder is missing too, strPath stays empty and the data file
                ' path starts at the component folder.
                If strPath = "" Then
                    Dim strNORMEDir As String = Utils.GetNormeFolder & "Norme\User\" & m_strUserNormative & "\"
                    If Directory.Exists(strNORMEDir) Then
                        strPath = strNORMEDir
                    End If
                Else
                    ' Ensures a trailing separator before the component folder and data file name
                    ' are appended.
                    If Not strPath.EndsWith("\") Then
                        strPath = strPath & "\"
                    End If
                End If
                strLibraryPath = Utils.GetLibraryCompFolder(0)
                ' eCompUnit is filled by GetComponentData and passed on to the cut builders
                ' together with the already converted values.
                If DataUtils.GetComponentData(strPath & strLibraryPath & m_strDataFile, m_strCodice, eCompUnit, strValues) Then
                    Call Utils.ConverArrayToSceneUnit(m_objShapePart.page, strValues, strSceneValues, eCompUnit)
                End If
            End If
            If m_bCreateStartCut Then
                ' inserimento Start Cut
                Call AddEndCut(0, strSceneValues, eCompUnit)
            Else
                ' rimuovo End eventualmente inserito
                Call RemoveEndCut(0)
                ' Removing the start cut also resets the anchor Z to 0. Removing the end cut
                ' leaves the anchor untouched.
                m_dblDistStartCut = 0
                'non aveva taglio start , mette il baricentro nella giusta posizione
                Utils.SetShapeAnchorPositionZ(m_objShapePart, 0)
            End If

            If m_bCreateEndCut Then
                ' inserimento End Cut
                Call AddEndCut(1, strSceneValues, eCompUnit)
            Else
                ' rimuovo End eventualmente inserito
                Call RemoveEndCut(1)
                ' The end distance is zeroed only when no end cut is kept.
                m_dblDistEndCut = 0
            End If

        Else
            ' rimuovo gli eventuali tagli inseriti
            Call RemoveEndCut(0)
            Call RemoveEndCut(1)
            m_dblDistStartCut = 0
            m_dblDistEndCut = 0
        End If

        ' aggiorno connettori
        Call UpdateConnectors()

    End Sub

    ''' <summary>
    ''' Deletes any cut of this type first, so calling it again replaces the cut instead of stacking
    ''' a second one. The built shape returned by CreateEndCutShape is not kept here.
    ''' </summary>
    Private Sub AddEndCut(ByVal iCutType As Integer, ByVal strValues() As String, ByVal iUnit As ICAOCommon.UnitUtils.ICUnit)

        ' rimuovo End eventualmente inserito
        Call RemoveEndCut(iCutType)

        ' Without catalog values no cut shape is built.
        If strValues Is Nothing Then Exit Sub

        Dim dblCutDistance As Double = 0
        ' Index 8 is optional and defaults to 0. Indexes 1 and 3 to 7 are read without a
        ' length check, so a non-Nothing strValues must hold at least 8 entries.
        If strValues.Length > 8 Then
            dblCutDistance = Val(strValues(8))
        End If
        ' Catalog index 2 is never passed on. Val reads only the leading number, always with a dot
        ' as the decimal separator, and gives 0 for text that does not start with a number.
        Call CreateEndCutShape(iCutType, Val(strValues(1)), Val(strValues(3)), Val(strValues(4)), Val(strValues(5)), Val(strValues(6)), Val(strValues(7)), dblCutDistance, iUnit)

    End Sub

    ''' <summary>
    ''' Routes the catalog numbers to the builder for the current steel type, and each builder takes
    ''' a different prefix of them. HE/UPE and L use dVal1 and dVal3 to dVal6, IPN/UPN also dVal7, T
    ''' stops at dVal5, and only TARR gets dVal8. Any other type returns Nothing, although
    ''' CreateEndCuts never calls it for those.
    ''' </summary>
    Private Function CreateEndCutShape(ByVal iType As Integer, ByVal dVal1 As Double, ByVal dVal3 As Double, ByVal dVal4 As Double, ByVal dVal5 As Double, ByVal dVal6 As Double, ByVal dVal7 As Double, ByVal dVal8 As Double, ByVal iUnit As ICAOCommon.UnitUtils.ICUnit) As Object

        Dim objCut As Object = Nothing

        If m_iSteelType = SteelTypes.PROF_TYPE_HE Or _
            m_iSteelType = SteelTypes.PROF_TYPE_UPE Then
            objCut = Create_HE_UPE_Cut(iType, dVal1, dVal3, dVal4, dVal5, dVal6, iUnit)
        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_IPN Or _
        m_iSteelType = SteelTypes.PROF_TYPE_UPN Then
            objCut = Create_UPN_IPN_Cut(iType, dVal1, dVal3, dVal4, dVal5, dVal6, dVal7, iUnit)
        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_L Then
            objCut = Create_L_Cut(iType, dVal1, dVal3, dVal4, dVal5, dVal6, iUnit)
        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_T Then
            objCut = Create_T_Cut(iType, dVal1, dVal3, dVal4, dVal5, iUnit)
        ElseIf m_iSteelType = SteelTypes.PROF_TYPE_TARR Then
            objCut = Create_TARR_Cut(iType, dVal1, dVal3, dVal4, dVal5, dVal6, dVal7, dVal8, iUnit)
        End If
        Return objCut
    End Function

    ''' <summary>
    ''' Public so callers can drop a single cut. It does nothing when no matching cut exists, and
    ''' only the first match found by GetEndCut is deleted.
    ''' </summary>
    Public Sub RemoveEndCut(ByVal iCutType As Integer)
        ' Rimuove il taglio
        Dim scUtils As New ICAOCommon.SceneUtils
        Dim objCut As Object = GetEndCut(iCutType)
        If Not objCut Is Nothing Then
            scUtils.DeleteShape(objCut)
        End If
        scUtils = Nothing
    End Sub

    ''' <summary>
    ''' Returns the first history shape whose first variable component is named "EndCut" and whose
    ''' number entry 2 equals iCutType. Shapes without variable components are skipped. Because the
    ''' checks use And, both entries are read even when the name does not match.
    ''' </summary>
    Private Function GetEndCut(ByVal iCutType As Integer) As Object

        Dim j As Integer
        Dim objShape As Object = Nothing

        For j = 1 To m_objShapePart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.count
            objShape = m_objShapePart.components(EyeShapeComponentTypes.triHistory).Item(1).Shapes.item(j)
            If objShape.Components(EyeShapeComponentTypes.triVariable).Count > 0 Then
                Dim objVariable As Object = objShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
                If objVariable.Variable(EyeVariableComponentVariables.triName, 1).Value = "EndCut" And _
                objVariable.Variable(EyeVariableComponentVariables.triNumber, 2).Value = iCutType Then
                    Return objShape
                End If
            End If
        Next j

        Return Nothing

    End Function

    ''' <summary>
    ''' Prefers the start cut and falls back to the end cut, returning number entry 1 of that cut's
    ''' variable component. For example, when only the end cut exists, its value is returned. With
    ''' no cut present the result is 0.
    ''' </summary>
    Private Function GetCutTollerance() As Double
        Dim dblCutTollerance As Double = 0
        Dim objCutShape As Object
        objCutShape = GetEndCut(0)
        If objCutShape Is Nothing Then
            objCutShape = GetEndCut(1)
        End If

        If Not objCutShape Is Nothing Then
            Dim objVariable As Object = objCutShape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            ' Assigned to a Double without conversion, which Option Strict Off allows through late
            ' binding.
            dblCutTollerance = objVariable.Variable(EyeVariableComponentVariables.triNumber, 1).Value
        End If
        Return dblCutTollerance
    End Function

#End Region

#End Region

End Class
