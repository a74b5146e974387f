' A two-step wizard dialog that gathers scene selections in IronCAD and hands them to an
' IPROExtend object, which performs the steel extension. The first Next click keeps the selected
' IronPRO steels as the set to extend, with the first one as Steel1, then clears the selection and
' highlights them. The second click reads one new pick. A planar face fills FaceNormal and
' FaceCenter, while another steel fills Steel2 and shows the join-type combo. OK runs
' ApplyExtendCmd when Steel2 is set, or ExtendSteelsToFaceCMD when only a face is. Closing saves
' the window position and resets the steel colours.
Option Explicit On
Imports ICADIMXT
Imports IPROSETUPC
Imports ICAOCommon
Imports interop.ICApiIronCAD


Public Class dlgSteelsExtend

    Private m_bAccepted As Boolean

#Region "Private Members..."
    ''' <summary>
    ''' Shared extend object that carries Steel1, Steel2, SteelsToExtendAtFace, the face data and
    ''' JoinMode between steps. It must be set through IPROTrim before the form is shown, because
    ''' Activated uses it outside any Try.
    ''' </summary>
    Private cIPROExtendSteel As IPROExtend
    ''' <summary>
    ''' False while in step one; it decides which branch btnNext_Click runs.
    ''' </summary>
    Private bSteels1Accepted As Boolean
    ''' <summary>
    ''' Set once the second pick is accepted, so that Activated stops re-enabling Next.
    ''' </summary>
    Private bSteels2Accepted As Boolean
   
#End Region

#Region " Costruttori/Distruttori... "
    Public Sub New()

        ' Runs before InitializeComponent, so the language it sets is already in place when the
        ' designer code builds the controls.
        setActiveLanguage()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Public Properties..."
    ''' <summary>
    ''' Despite the name, this sets the IPROExtend instance that every handler in the dialog uses.
    ''' </summary>
    Public WriteOnly Property IPROTrim() As IPROExtend
        Set(ByVal value As IPROExtend)
            cIPROExtendSteel = value
        End Set
    End Property

#End Region

    Private Sub dlgSteelsExtend_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Val turns the stored string back into a number. The current position is the default when
        ' nothing has been saved yet.
        Me.Top = Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top))
        Me.Left = Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left))

        Dim TotalWidth As Integer = 0
        Dim TotalHeight As Integer = 0

        ' Adds up the widths and heights of all monitors. For example, two 1920x1080 screens give
        ' TotalWidth 3840 and TotalHeight 2160.
        For i As Integer = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1
            TotalWidth += System.Windows.Forms.Screen.AllScreens(i).Bounds.Width
            TotalHeight += System.Windows.Forms.Screen.AllScreens(i).Bounds.Height
        Next

        ' A saved position beyond that total is moved to half of the primary screen. For example,
        ' Left 5000 > 3840 becomes 960.
        If Me.Left > TotalWidth Then Me.Left = My.Computer.Screen.Bounds.Width / 2
        If Me.Top > TotalHeight Then Me.Top = My.Computer.Screen.Bounds.Height / 2

        ' Clamps the position so it does not start before the primary screen's origin.
        If Me.Left < My.Computer.Screen.Bounds.X Then Me.Left = My.Computer.Screen.Bounds.X
        If Me.Top < My.Computer.Screen.Bounds.Y Then Me.Top = My.Computer.Screen.Bounds.Y

        lblJType.Text = My.Resources.SN_TYPE_OF_JOIN

        ' Settaggi combo tipo giunzione
        ComboJoin.Items.Clear()
        ComboJoin.Items.Add(My.Resources.SN_JOINTYPE1)
        ComboJoin.Items.Add(My.Resources.SN_JOINTYPE2)
        ComboJoin.Items.Add(My.Resources.SN_JOINTYPE3)

        ' Puts the wizard back at step one: only Next is shown, and it stays disabled until
        ' Activated sees a selection.
        bSteels1Accepted = False
        btnOk.Visible = False
        btnNext.Enabled = False
        lblJType.Visible = False
        ComboJoin.Visible = False
        ' Index 0 matches the ExtendJoin0 preview used when the combo is first shown.
        ComboJoin.SelectedIndex = 0

        lblInfo.Text = My.Resources.SN_SELECTION_EXTEND_1
        ' The old preview bitmap is disposed before it is replaced; every image swap in this form
        ' follows the same pattern.
        If (Not (Me.PicturePreview.Image Is Nothing)) Then Me.PicturePreview.Image.Dispose()
        Me.PicturePreview.Image = My.Resources.ExtendSteels1

        ' Starts step one with an empty scene selection. Any failure, such as having no active
        ' document, is ignored.
        Try
            Dim oSceneDoc As IZSceneDoc = cIPROExtendSteel.IZBaseApp.ActiveDoc
            Dim oSelMgr As IZSelectionMgr = oSceneDoc.SelectionMgr
            oSelMgr.RemoveAllFromSelection()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Scene selection changes do not notify the dialog, so activation and mouse movement over the
    ''' form are used to poll for them. This handler only ever enables Next; it never disables it.
    ''' </summary>
    Private Sub dlgSteelsExtend_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, Me.MouseEnter, Me.MouseHover, Me.MouseLeave
        If bSteels2Accepted Then Exit Sub

        Dim oSceneDoc As IZSceneDoc = cIPROExtendSteel.IZBaseApp.ActiveDoc
        Dim oSelMgr As IZSelectionMgr = oSceneDoc.SelectionMgr

        Dim ResultsGetSelectedElements As Object = oSelMgr.GetSelectedElements
        ' Late-bound call; the selection comes back as an untyped array.
        If ResultsGetSelectedElements.length > 0 Then
            btnNext.Enabled = True
        End If
    End Sub

    Private Sub dlgSteelsExtend_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top)
        SaveSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left)

        ' ************************************************************************************
        ' e. - Reset colore iniziale della gabbia
        ' ************************************************************************************
        cIPROExtendSteel.ResetColorSteels()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click

        ' Step one: collect the steels to extend.
        If bSteels1Accepted = False Then

            Try
                Dim oSceneDoc As IZSceneDoc = cIPROExtendSteel.IZBaseApp.ActiveDoc
                Dim oSelMgr As IZSelectionMgr = oSceneDoc.SelectionMgr
                Dim ZSteelPreSelected As Object()
                Dim cntExtSteel As Integer = 0
                ZSteelPreSelected = Nothing

                Dim ResultsGetSelectedElements As Object = oSelMgr.GetSelectedElements
                ' Each selected element is converted to a shape; elements that do not convert, or
                ' are not IronPRO steels, are skipped.
                For i As Integer = 0 To ResultsGetSelectedElements.length() - 1
                    Dim sRes As Object = Nothing

                    sRes = XformIZElementToTShape(cIPROExtendSteel.ICPage, ResultsGetSelectedElements(i))
                    If Not sRes Is Nothing Then
                        If isAnIronPROSteel(sRes.instanceshape) Then

                            ' The array grows by one slot for each steel found. For example,
                            ' selecting a plain part and then two steels gives an array of 2, with
                            ' Steel1 being the first steel.
                            ReDim Preserve ZSteelPreSelected(cntExtSteel)
                            ZSteelPreSelected(cntExtSteel) = sRes.instanceshape
                            cntExtSteel = cntExtSteel + 1
                            If cntExtSteel = 1 Then
                                cIPROExtendSteel.Steel1 = sRes.instanceshape
                            End If
                        End If
                    End If
                Next

                If cIPROExtendSteel.Steel1 IsNot Nothing Then
                    btnNext.Enabled = True

                    ' set di Steel1 e gli steel da estendere alla faccia
                    cIPROExtendSteel.SteelsToExtendAtFace = ZSteelPreSelected
                Else
                    btnNext.Enabled = False
                    MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' No valid steel was found: the colours are restored and the dialog stays in
                    ' step one.
                    cIPROExtendSteel.ResetColorSteels()
                    Exit Sub
                End If
            Catch ex As Exception
                btnNext.Enabled = False
                MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cIPROExtendSteel.ResetColorSteels()
                Exit Sub
            End Try

            bSteels1Accepted = True

            If (Not (Me.PicturePreview.Image Is Nothing)) Then Me.PicturePreview.Image.Dispose()
            Me.PicturePreview.Image = My.Resources.ExtendSteels2
            lblInfo.Text = My.Resources.SN_SELECTION_EXTEND_2

            ' Clears the selection so that the second pick is read on its own and does not mix
            ' with the steels from step one.
            Try
                Dim oSceneDoc As IZSceneDoc = cIPROExtendSteel.IZBaseApp.ActiveDoc
                Dim oSelMgr As IZSelectionMgr = oSceneDoc.SelectionMgr
                oSelMgr.RemoveAllFromSelection()

            Catch ex As Exception

            End Try

            ' Next stays disabled until Activated sees the new pick.
            cIPROExtendSteel.HighlightSteels()

            btnNext.Enabled = False
        Else

            ' Step two: only the first selected element is examined.
            Try
                Dim oSceneDoc As IZSceneDoc = cIPROExtendSteel.IZBaseApp.ActiveDoc
                Dim oSelMgr As IZSelectionMgr = oSceneDoc.SelectionMgr

                Dim oZSelectElements As Object = oSelMgr.GetSelectedElements()
                ' When no face is picked this returns Nothing, and the code falls through to the
                ' steel-join path below.
                Dim SelectedFaces As Object = oSelMgr.GetSelectedFaces(oZSelectElements(0))
                If Not SelectedFaces Is Nothing Then
                    If SelectedFaces.length > 0 Then

                        ' Seleziono, se possibile, la faccia...
                        Try

                            Dim zElement As IZElement = oZSelectElements(0)
                            Dim zPart As IZPart = zElement
                            Dim zBodyCM As IZBody = zPart.GetBody(True)
                            Dim zBodyFace As IZBodyFace = zBodyCM
                            ' Only planar faces are accepted. Any other surface shows the warning
                            ' and leaves the dialog in step two.
                            If zBodyFace.Item(SelectedFaces(0)) = eZSurfaceType.Z_SURFACE_PLANE Then

                                Dim zSceneElement As IZSceneElement = zElement
                                Dim zTransformGLO As ZMathMatrix
                                ' The face's midpoint and normal come back in the part's local
                                ' coordinates. Transforming them by this matrix puts FaceNormal
                                ' and FaceCenter in global space.
                                zTransformGLO = zSceneElement.GetTransformToGlobal()

                                Dim point As ZMathPoint = Nothing
                                Dim vector As ZMathVector = Nothing
                                zBodyFace.GetFaceMidInfo(SelectedFaces(0), point, vector)
                                ' Transform the normal vector and the point i obtained earlier
                                ' with the Global Transform
                                vector.TransformBy(zTransformGLO)
                                point.TransformBy(zTransformGLO)

                                Dim VectNormal As New ICVector4d
                                Dim VectP1 As New ICVector4d
                                Dim VectP2 As New ICVector4d

                                VectNormal.SetPosition(vector.X, vector.Y, vector.Z)
                                VectP2.SetPosition(point.X, point.Y, point.Z)

                                ' btnOk_Click tests FaceNormal to choose the extend-to-face
                                ' command.
                                cIPROExtendSteel.FaceNormal = VectNormal
                                cIPROExtendSteel.FaceCenter = VectP2

                                btnNext.Visible = False
                                btnOk.Visible = True
                                btnOk.Enabled = True
                                lblInfo.Text = My.Resources.SN_SELECTION_CONFIRM
                                If (Not (Me.PicturePreview.Image Is Nothing)) Then Me.PicturePreview.Image.Dispose()
                                Me.PicturePreview.Image = My.Resources.ExtendSteelPlane
                                bSteels2Accepted = True
                            Else
                                btnNext.Enabled = False
                                MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If

                        Catch ex As Exception
                            ' Any failure on the face path leaves the dialog unchanged and shows
                            ' no message.
                            Exit Sub
                        End Try
                    End If
                Else
                    ' Seleziono, se possibile, la traccia estensione....
                    Dim sRes As Object
                    ' data l'immutabilita' delle selezioni in ambito api, ... dopo aver prescelto gli steels 
                    ' per l'estensione, qui vado a resettare la selezione precedente di 
                    ' steels-estensione in modo totale, tranne 1.
                    sRes = XformIZElementToTShape(cIPROExtendSteel.ICPage, oZSelectElements(0))
                    ' If the element does not convert, nothing happens. If it converts but is not
                    ' a steel, the warning is shown.
                    If Not sRes Is Nothing Then
                        If isAnIronPROSteel(sRes.instanceshape) Then
                            ' With more than one preselected steel, all colours are reset, the
                            ' array is cut down to its first element, and the highlight is redone.
                            ' For example, 3 steels become 1.
                            If cIPROExtendSteel.SteelsToExtendAtFace.Length > 1 Then
                                cIPROExtendSteel.ResetColorSteels()
                                ReDim Preserve cIPROExtendSteel.SteelsToExtendAtFace(0)
                                cIPROExtendSteel.HighlightSteels()
                            End If
                            cIPROExtendSteel.Steel2 = sRes.instanceshape
                            btnNext.Visible = False
                            btnOk.Visible = True
                            btnOk.Enabled = True
                            lblInfo.Text = My.Resources.SN_SELECTION_CONFIRM
                            If (Not (Me.PicturePreview.Image Is Nothing)) Then Me.PicturePreview.Image.Dispose()
                            Me.PicturePreview.Image = My.Resources.ExtendJoin0
                            lblJType.Visible = True
                            ComboJoin.Visible = True
                            bSteels2Accepted = True

                            ' Highlights again now that Steel2 is set.
                            cIPROExtendSteel.HighlightSteels()
                        Else
                            btnNext.Enabled = False
                            MessageBox.Show(My.Resources.SN_NOVALIDSELECTION_2, "IPROSteels", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' FormClosing still runs here, so the window position is saved and the colours are reset
    ''' without applying anything.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Steel2 takes precedence over a face. JoinMode is the combo index, 0 to 2, in the order
        ' SN_JOINTYPE1 to SN_JOINTYPE3.
        If cIPROExtendSteel.Steel2 IsNot Nothing Then
            cIPROExtendSteel.JoinMode = ComboJoin.SelectedIndex
            cIPROExtendSteel.ApplyExtendCmd()
        Else
            ' If neither a second steel nor a face was accepted, the form closes without running a
            ' command.
            If cIPROExtendSteel.FaceNormal IsNot Nothing Then
                cIPROExtendSteel.ExtendSteelsToFaceCMD(Nothing)
            End If
        End If
        Me.Close()
    End Sub

    Private Sub ComboJoin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboJoin.SelectedIndexChanged
        ' Keeps the preview image in step with the join type chosen. Indexes outside 0 to 2 leave
        ' the current image in place.
        Select Case ComboJoin.SelectedIndex
            Case 0
                If (Not (Me.PicturePreview.Image Is Nothing)) Then Me.PicturePreview.Image.Dispose()
                Me.PicturePreview.Image = My.Resources.ExtendJoin0

            Case 1
                If (Not (Me.PicturePreview.Image Is Nothing)) Then Me.PicturePreview.Image.Dispose()
                Me.PicturePreview.Image = My.Resources.ExtendJoin1

            Case 2
                If (Not (Me.PicturePreview.Image Is Nothing)) Then Me.PicturePreview.Image.Dispose()
                Me.PicturePreview.Image = My.Resources.ExtendJoin2

        End Select


    End Sub
End Class
