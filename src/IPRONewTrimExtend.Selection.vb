' Turns the current IronCAD selection into the inputs for trim and extend, stored on the class as
' steels to trim (m_objTShapeSteels), reference steels (m_objTShapeRef) and planar reference faces
' (m_objFaces). Each selection method reads the selected elements and maps them to TShapes with
' Utils.XformIZElementToTShape. It keeps those that Utils.isAnIronPROSteel accepts, colours them
' red for trimming or green for reference, and in most paths empties the selection. Steels to trim
' must be set before references, because the reference methods compare against m_objTShapeSteels.
' TrimSteels, ExtendTwoSteels and ExtendSteelToFace then read these arrays.
Imports System.Math

Imports IPROMain.Utils
Imports IRONCAD.Library
Imports IPROPrimitivesC
Imports IronCAD = interop.ICApiIronCAD

Partial Public Class IPRONewTrimExtend

    ''' <summary>
    ''' Assegna come elemento da tagliare o estendere l'elemento selezionato in IronCAD 
    ''' </summary>
    ''' <returns>True se è un acciaio IPRO</returns>
    Public Function SetFirstExtendElement() As Boolean
        ' The result stays False unless a selected element maps to an IronPRO steel.
        Dim bAns As Boolean = False


        '''''''''''''''''''''''''''''''''''''''''''''''''
        'fase 01: si prendono gli elementi selezionati


        Dim doc As IronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim ss1 As IronCAD.IZSelectionMgr = doc.SelectionMgr

        Dim ZChildsElements = ss1.GetSelectedElements()

        '''''''''''''''''''''''''''''''''''''''''''''''''
        'fase 02: per tutti gli elementi selezionati, cerco il primo settato come profilato

        For i As Integer = 0 To ZChildsElements.length - 1
            ' Elements that cannot be mapped to a TShape come back as Nothing and are skipped.
            Dim bj As Object = Utils.XformIZElementToTShape(m_objPage, ZChildsElements(i))

            If Not (bj Is Nothing) Then

                If Utils.isAnIronPROSteel(bj.instanceshape) Then
                    ' Resizing to one element drops any earlier steels, and Exit For keeps only
                    ' the first qualifying element in selection order.
                    Array.Resize(m_objTShapeSteels, 1)
                    m_objTShapeSteels(0) = bj
                    bAns = True
                    HighlightSteelsToTrim()
                    Exit For
                End If
            End If
        Next

        ' The selection is cleared even when no steel was found, so the user has to pick again.
        ss1.RemoveAllFromSelection()

        Return bAns
    End Function

    ''' <summary>
    ''' Returns 0 when nothing usable is selected, 1 when a reference steel was stored and 2 when a
    ''' planar face was stored; only the first selected element is checked for faces.
    ''' </summary>
    Public Function SetSecondExtendElement() As Integer
        Dim ans As Integer = 0

        '''''''''''''''''''''''''''''''''''''''''''''''''
        'fase 01: si prendono gli elementi selezionati
        Dim doc As IronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim ss1 As IronCAD.IZSelectionMgr = doc.SelectionMgr
        Dim ZChildsElements = ss1.GetSelectedElements()

        ' Without this guard, indexing ZChildsElements(0) below would fail on an empty selection.
        If ZChildsElements Is Nothing OrElse ZChildsElements.Length = 0 Then
            Return ans
        End If
        ' If no face array comes back, the steel branch runs; if the array is returned but empty,
        ' neither branch runs and the result stays 0.
        Dim a As Array = ss1.GetSelectedFaces(ZChildsElements(0))

        If Not a Is Nothing Then

            'faccia o bounding face
            If a.length > 0 Then
                Dim objRef As IronCAD.IZElement = ZChildsElements(0)
                Dim objPart As IronCAD.IZPart = objRef
                Dim objBody As IronCAD.IZBody = objPart.GetBody

                ' The body is read through its face interface, and only a planar surface type is
                ' accepted; any other type leaves the result at 0.
                Dim objFacce As IronCAD.IZBodyFace = objBody
                If (objFacce(a(0)) = IronCAD.eZSurfaceType.Z_SURFACE_PLANE) Then

                    Dim objSceneElem As IronCAD.IZSceneElement = objRef
                    ' The mid point and normal are given in the part's own frame, so both are
                    ' moved into global coordinates with this matrix.
                    Dim TraGlobal As IronCAD.ZMathMatrix = objSceneElem.GetTransformToGlobal

                    Dim pPos As IronCAD.ZMathPoint = Nothing
                    Dim pNormal As IronCAD.ZMathVector = Nothing

                    objFacce.GetFaceMidInfo(a(0), pPos, pNormal)

                    pNormal.TransformBy(TraGlobal)
                    pPos.TransformBy(TraGlobal)

                    Dim ICV4d As New ICAOCommon.ICVector4d
                    Dim ICV4dNormal As New ICAOCommon.ICVector4d
                    Dim UnitUtils As New ICAOCommon.UnitUtils
                    ' Each coordinate of the point goes through UnitUtils.ConvertUnits with the
                    ' millimeter and inch units; the normal below is a direction and is copied
                    ' without conversion.
                    ICV4d.X = UnitUtils.ConvertUnits(m_objPage, pPos.X, ICAOCommon.UnitUtils.ICUnit.Z_IC_MILLIMETER, ICAOCommon.UnitUtils.ICUnit.Z_IC_INCH)
                    ICV4d.Y = UnitUtils.ConvertUnits(m_objPage, pPos.Y, ICAOCommon.UnitUtils.ICUnit.Z_IC_MILLIMETER, ICAOCommon.UnitUtils.ICUnit.Z_IC_INCH)
                    ICV4d.Z = UnitUtils.ConvertUnits(m_objPage, pPos.Z, ICAOCommon.UnitUtils.ICUnit.Z_IC_MILLIMETER, ICAOCommon.UnitUtils.ICUnit.Z_IC_INCH)

                    ICV4dNormal.SetPosition(pNormal.X, pNormal.Y, pNormal.Z)


                    ' The Face keeps the point, the normal and the owning element, so a later
                    ' extend can reach both the geometry and the part.
                    Dim Face As New Face(ICV4d, ICV4dNormal, ZChildsElements(0))
                    ' Only one face is kept, replacing any earlier faces.
                    Array.Resize(m_objFaces, 1)
                    m_objFaces(0) = Face


                    ' Clearing the reference steels stops an earlier reference steel from
                    ' remaining next to the new face; the selection is not cleared in this branch.
                    m_objTShapeRef = Nothing

                    ans = 2

                End If
            End If

        Else

            For i = 0 To ZChildsElements.length - 1
                Dim bj As Object = Utils.XformIZElementToTShape(m_objPage, ZChildsElements(i))

                If Not (bj Is Nothing) Then
                    ' Skips the steel already chosen for trimming; this needs
                    ' m_objTShapeSteels(0), as set by SetFirstExtendElement.
                    If m_objTShapeSteels(0).tsid <> bj.tsid Then
                        If Utils.isAnIronPROSteel(bj.instanceshape) Then
                            ' A single reference steel replaces any earlier one, and the loop
                            ' stops at the first match.
                            Array.Resize(m_objTShapeRef, 1)
                            m_objTShapeRef(0) = bj
                            ans = 1
                            HighlightSteelsRef()
                            ss1.RemoveAllFromSelection()
                            Exit For
                        End If
                    End If
                End If
            Next


        End If

        Return ans
    End Function

    ''' <summary>
    '''Cattura gli acciai selezionati e li assegna al vettore degli elementi da tagliare 
    ''' </summary>
    ''' <returns>True se riesce a uno o più acciai da tagliare</returns>
    Public Function SetTrimSteelSelection() As Boolean
        Dim bAns As Boolean = False

        '''''''''''''''''''''''''''''''''''''''''''''''''
        'fase 01: si prendono gli elementi selezionati


        Dim doc As IronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim ss1 As IronCAD.IZSelectionMgr = doc.SelectionMgr

        ' The list is reset first, so a selection with no steels leaves nothing stale to trim.
        m_objTShapeSteels = Nothing

        Dim ZChildsElements = ss1.GetSelectedElements()
        Dim ctrSteel As Integer = 0

        For i As Integer = 0 To ZChildsElements.length - 1

            Dim bj As Object = Utils.XformIZElementToTShape(m_objPage, ZChildsElements(i))

            If Not (bj Is Nothing) Then

                If Utils.isAnIronPROSteel(bj.instanceshape) Then
                    ' The array grows by one per accepted steel; for example, three steels and one
                    ' plain part selected give a length of 3.
                    Array.Resize(m_objTShapeSteels, ctrSteel + 1)
                    m_objTShapeSteels(ctrSteel) = bj
                    ctrSteel = ctrSteel + 1
                    bAns = True
                End If
            End If
        Next


        ' Colouring runs only when at least one steel was collected.
        If bAns Then
            HighlightSteelsToTrim()
        End If


        ss1.RemoveAllFromSelection()

        Return bAns

    End Function

    ''' <summary>
    ''' Assegna come elemento o elementi di riferimento per eseguire il taglio dell'acciaio selezionato con SetTrimSteelSelection
    ''' </summary>
    ''' <returns>True se è stato possibile assegnare da 1 a 2 elementi di riferimento</returns>
    Public Function SetTrimReferenceSelection() As Boolean

        '''''''''''''''''''''''''''''''''''''''''''''''''
        'fase 01: si prendono gli elementi selezionati


        Dim doc As IronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
        Dim ss1 As IronCAD.IZSelectionMgr = doc.SelectionMgr

        Dim ZChildsElements = ss1.GetSelectedElements()
        Dim ctrSteel As Integer = 0

        'se la selezione con Shift ha selezionato elementi tra cui un piano/faccia e steels
        'si prende preferenziamente il piano
        m_objFaces = Nothing
        ' Faces and reference steels both start empty, so only the current selection is used. When
        ' any planar face is found, the steels in the same selection are ignored.
        Dim bAns As Boolean = False
        m_objTShapeRef = Nothing

        ' Every selected element is checked for selected faces, not only the first one as in
        ' SetSecondExtendElement.
        For i = 0 To ZChildsElements.length - 1
            Dim a As Array = ss1.GetSelectedFaces(ZChildsElements(i))

            If Not a Is Nothing Then

                If a.length > 0 Then
                    Dim objRef As IronCAD.IZElement = ZChildsElements(i)
                    Dim objPart As IronCAD.IZPart = objRef
                    Dim objBody As IronCAD.IZBody = objPart.GetBody

                    Dim objFacce As IronCAD.IZBodyFace = objBody

                    ' Each selected face of the element is tested; non-planar faces are skipped,
                    ' and every planar face adds one Face entry, counted by ctrSteel.
                    For nItem = 0 To a.length - 1
                        If (objFacce(a(nItem)) = IronCAD.eZSurfaceType.Z_SURFACE_PLANE) Then

                            Dim objSceneElem As IronCAD.IZSceneElement = objRef
                            Dim TraGlobal As IronCAD.ZMathMatrix = objSceneElem.GetTransformToGlobal

                            Dim pPos As IronCAD.ZMathPoint = Nothing
                            Dim pNormal As IronCAD.ZMathVector = Nothing

                            objFacce.GetFaceMidInfo(a(nItem), pPos, pNormal)

                            pNormal.TransformBy(TraGlobal)
                            pPos.TransformBy(TraGlobal)

                            Dim ICV4d As New ICAOCommon.ICVector4d
                            Dim ICV4dNormal As New ICAOCommon.ICVector4d
                            Dim UnitUtils As New ICAOCommon.UnitUtils
                            ICV4d.X = UnitUtils.ConvertUnits(m_objPage, pPos.X, ICAOCommon.UnitUtils.ICUnit.Z_IC_MILLIMETER, ICAOCommon.UnitUtils.ICUnit.Z_IC_INCH)
                            ICV4d.Y = UnitUtils.ConvertUnits(m_objPage, pPos.Y, ICAOCommon.UnitUtils.ICUnit.Z_IC_MILLIMETER, ICAOCommon.UnitUtils.ICUnit.Z_IC_INCH)
                            ICV4d.Z = UnitUtils.ConvertUnits(m_objPage, pPos.Z, ICAOCommon.UnitUtils.ICUnit.Z_IC_MILLIMETER, ICAOCommon.UnitUtils.ICUnit.Z_IC_INCH)

                            ICV4dNormal.SetPosition(pNormal.X, pNormal.Y, pNormal.Z)


                            Dim Face As New Face(ICV4d, ICV4dNormal, ZChildsElements(i))
                            Array.Resize(m_objFaces, ctrSteel + 1)
                            m_objFaces(ctrSteel) = Face
                            ctrSteel = ctrSteel + 1
                            bAns = True
                        End If
                    Next
                End If
            End If


        Next

        ' ctr counts reference steels separately from the face counter used above.
        Dim ctr As Integer = 0
        ' Steels are considered only when no planar face was collected.
        If bAns = False Then

            For i = 0 To ZChildsElements.length - 1
                Dim bj As Object = Utils.XformIZElementToTShape(m_objPage, ZChildsElements(i))

                If Not (bj Is Nothing) Then

                    'verifica che l'elemento IPRO selezionato non sia già stato selezionato come tagliante 
                    If IsNotSelectedInSteels(bj.tsid) Then
                        ' This check is reached only after IsNotSelectedInSteels has confirmed
                        ' that the element is not one of the steels being trimmed.
                        If Utils.isAnIronPROSteel(bj.instanceshape) Then
                            Array.Resize(m_objTShapeRef, ctr + 1)
                            m_objTShapeRef(ctr) = bj
                            ctr = ctr + 1
                            bAns = True

                            ' At most two references are kept; for example, with three eligible
                            ' steels selected, the first two in selection order are stored.
                            If ctr = 2 Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            If bAns = True Then
                HighlightSteelsRef()
            End If

            ' The selection is cleared only in the steel path; when faces were taken, it stays as
            ' it was and nothing is coloured.
            ss1.RemoveAllFromSelection()
        End If



        Return bAns

    End Function

    ''' <summary>
    ''' Returns False when any steel to trim has the same tsid, using a linear scan.
    ''' m_objTShapeSteels must already hold an array, because its Length is read.
    ''' </summary>
    Private Function IsNotSelectedInSteels(iid As Integer) As Boolean
        Dim bAns As Boolean = True

        For jj = 0 To m_objTShapeSteels.Length - 1
            If m_objTShapeSteels(jj).tsid = iid Then
                bAns = False
                Exit For
            End If
        Next

        Return bAns
    End Function

    ''' <summary>
    ''' Any exception, for example from a missing active document, is swallowed, so clearing the
    ''' selection never interrupts the caller.
    ''' </summary>
    Private Sub ClearSelection()
        Try
            Dim doc As IronCAD.IZSceneDoc = m_cIZBaseApp.ActiveDoc
            Dim ss1 As IronCAD.IZSelectionMgr = doc.SelectionMgr
            ss1.RemoveAllFromSelection()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Ripristina il colore dei parti acciaio usati come riferimento per il taglio
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetColorSteels()
        'colorazione degli acciai riferimento
        If Not m_objTShapeRef Is Nothing Then
            ' The Try wraps the whole loop, so one failure skips the colour reset of the remaining
            ' reference parts but still lets the steel parts below be reset.
            Try
                For I = 0 To m_objTShapeRef.Length - 1
                    Dim ts As Object = m_objTShapeRef(I)
                    ResetPartColor(ts.instanceshape)
                Next
            Catch ex As Exception

            End Try
        End If

        ' The steels to trim get the same reset on their own, independent of failures among the
        ' references.
        If Not m_objTShapeSteels Is Nothing Then
            Try
                For I = 0 To m_objTShapeSteels.Length - 1
                    Dim ts As Object = m_objTShapeSteels(I)
                    ResetPartColor(ts.instanceshape)
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' evidenzia in verde i parti acciaio usati come riferimento per il taglio
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub HighlightSteelsRef()

        'colorazione degli acciai riferimento 
        If Not m_objTShapeRef Is Nothing Then
            ' Reference parts are coloured pure green; as above, a failure stops colouring the
            ' rest of the array.
            Try
                For I = 0 To m_objTShapeRef.Length - 1
                    Dim ts As Object = m_objTShapeRef(I)
                    SetPartColor(ts.instanceshape, RGB(0, 255, 0))
                Next
            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Evidenzia in rosso i parti acciaio da tagliare
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub HighlightSteelsToTrim()
        'colorazione degli acciai da tagliare 
        If Not m_objTShapeSteels Is Nothing Then
            ' Parts to trim are coloured pure red.
            Try
                For I = 0 To m_objTShapeSteels.Length - 1
                    Dim ts As Object = m_objTShapeSteels(I)
                    SetPartColor(ts.instanceshape, RGB(255, 0, 0))
                Next
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Trim tra gli steel
    ''' </summary>
    Public Sub TrimSteels()
        'per gli steels da tagliare
        'azzera eventuali objAttachRef
        For J = 0 To Me.m_objTShapeSteels.Length - 1
            ' First pass: every steel to trim has its attachment expressions removed before any
            ' trim is applied.
            Dim obj As Object = Me.m_objTShapeSteels(J)

            ' The TShape is mapped back to its IronCAD element so the attachment manager can work
            ' on both forms.
            Dim objSteelElement As IronCAD.IZElement = Utils.XFormTShapeToIZElement(m_cIZBaseApp.ActiveDoc, obj)

            Dim SteelAttachMgr As New IPROAttachmentsMgr
            SteelAttachMgr.SteelIZElement = objSteelElement
            SteelAttachMgr.SteelTShape = obj
            SteelAttachMgr.RemoveAttachmentExpressions(Nothing)
        Next

        'trim steels
        If Not m_objTShapeRef Is Nothing Then
            'per ognii acciaio di rifermento 
            For I = 0 To Me.m_objTShapeRef.Length - 1
                ' Each reference is applied to each steel in turn; for example, 2 references and 3
                ' steels give 6 trim calls, grouped by reference.
                Dim tsRef As Object = Me.m_objTShapeRef(I)
                'per ogni acciaio da tagliare
                For J = 0 To Me.m_objTShapeSteels.Length - 1
                    Dim tsSteelToTrim As Object = Me.m_objTShapeSteels(J)
                    TrimSteelRespectReferenceSteel(tsSteelToTrim, tsRef)
                Next
            Next
        End If

        'trim su piano o faccia
        If Not m_objFaces Is Nothing Then
            ' Faces are applied after the steel references, and each face extends every steel to
            ' trim; if both arrays are set, both are applied.
            For I = 0 To m_objFaces.Length - 1
                Dim objFace As Face = m_objFaces(I)

                For J = 0 To Me.m_objTShapeSteels.Length - 1
                    Dim objSteel As Object = Me.m_objTShapeSteels(J)

                    ExtendSteelToFace(objSteel, objFace)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mode 0 extends the two steels with the flag set to True, mode 1 trims the selected steel
    ''' against the reference, and mode 2 swaps the roles; any other value does nothing. Only the
    ''' first entry of each array is used.
    ''' </summary>
    Public Sub ExtendTwoSteels(ByVal iJoinMode As Integer)
        If iJoinMode = 0 Then
            'take more line
            ExtendSteels(m_objTShapeSteels(0), m_objTShapeRef(0), True)
        ElseIf iJoinMode = 1 Then
            TrimSteelRespectReferenceSteel(m_objTShapeSteels(0), m_objTShapeRef(0))
        ElseIf iJoinMode = 2 Then
            TrimSteelRespectReferenceSteel(m_objTShapeRef(0), m_objTShapeSteels(0))
        End If
    End Sub


    ''' <summary>
    ''' This overload uses only the first steel to trim and the first stored face, so both arrays
    ''' must already be filled.
    ''' </summary>
    Public Sub ExtendSteelToFace()
        ExtendSteelToFace(m_objTShapeSteels(0), m_objFaces(0))
    End Sub

End Class
