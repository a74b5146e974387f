' A settings dialog for a trim command, hosted in IronCAD: it reads the start and end tolerances
' and a minimum length from the VB settings store and keeps the window inside the host frame. On
' confirm it writes the values back. The minimum length is stored in millimetres, but it is shown
' and entered in page units when the active document's length unit is inches. IZBaseApp must be
' set before the form loads, because Load and FormClosing both read the host through it.
Imports interop

Public Class dlgQuickTrimSetting
    Sub New()
        ' This call is required by the designer.
        Utils.setActiveLanguage()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Must be assigned before Show or ShowDialog; otherwise Load fails on a null reference.
    ''' </summary>
    Public WriteOnly Property IZBaseApp() As ICApiIronCAD.IZBaseApp
        Set(ByVal value As ICApiIronCAD.IZBaseApp)
            m_cIZBaseApp = value
        End Set
    End Property

    Private Sub SetDialogPosition()
        Try
            Dim fr As ICApiIronCAD.IZFrame = m_cIZBaseApp.Frame
            Dim iX1 As Integer, iX2 As Integer,
                iY1 As Integer, iY2 As Integer
            fr.GetWindowRect(iX1, iY1, iX2, iY2)
            Dim ix As Integer = Me.Left
            Dim iy As Integer = Me.Top
            ' If the saved position is outside the host frame, the dialog is centred on that axis:
            ' for a frame from 0 to 1000 and a width of 400, ix becomes 300. Any exception leaves
            ' the position unchanged.
            If ix < iX1 Or ix > iX2 Then
                ix = (iX1 + iX2) / 2 - Me.Width / 2
            End If
            If iy > iY2 Or iy < iY1 Then
                iy = (iY2 + iY1) / 2 - Me.Height / 2
            End If
            Me.Left = ix
            Me.Top = iy
        Catch ex As Exception
        End Try
    End Sub

    Private Declare Function apiSetFocus Lib "user32" Alias "SetFocus" _
(ByVal hWnd As Integer) As Integer

    Private Sub dlgQuickTrimSetting_Load(ByVal sender As Object,
                             ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Profilati.HighDpiHelper.AdjustControlImagesDpiScale(Me)
        Catch ex As Exception
        End Try
        ' The saved position is restored first, so SetDialogPosition only recentres it when it
        ' falls outside the frame.
        Me.Top = Val(GetSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top))
        Me.Left = Val(GetSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left))
        SetDialogPosition()
        Me.txtStartToll.Text = Val(GetSetting("IronPROXT-Steels", "Dialog", "StartToll", 0))
        Me.txtEndToll.Text = Val(GetSetting("IronPROXT-Steels", "Dialog", "EndToll", 0))

        Dim doc As ICApiIronCAD.IZSceneDoc = CType(m_cIZBaseApp.ActiveDoc, ICApiIronCAD.IZSceneDoc)
        Dim docProp As ICApiIronCAD.IZSceneDocProperty = CType(doc, ICApiIronCAD.IZSceneDocProperty)
        ' The default of 3000 is in millimetres, and stored values are also in millimetres. Inch
        ' documents convert the value to page units for display.
        Dim MinDistance As Double = Val(GetSetting("IronPROXT-Steels", "Dialog", "MinDistance", 3000))
        If (docProp.LengthUnit = ICApiIronCAD.eZLengthUnit.Z_INCH) Then
            Dim unit As New IPROUnits(doc)
            MinDistance = unit.ConvertUnits(Nothing, MinDistance, IPROUnits.ICUnit.UNIT_MILLIMETERS, IPROUnits.ICUnit.UNIT_PAGEUNITS)
        End If
        txtMinLen.Text = MinDistance
    End Sub

    Private m_cIZBaseApp As ICApiIronCAD.IZBaseApp
    ''' <summary>
    ''' Runs on every close, including cancel, and hands keyboard focus back to the host frame
    ''' window.
    ''' </summary>
    Private Sub dlgQuickTrimSetting_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        SaveSetting("IronPROXT-Steels", "Dialog", "Top", Me.Top)
        SaveSetting("IronPROXT-Steels", "Dialog", "Left", Me.Left)
        Try
            Dim hWndFocus As Integer = m_cIZBaseApp.Frame.HWND
            apiSetFocus(hWndFocus)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub BtnConfirmTrim_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnConfirmTrim.Click

        ' Commas become dots so Val reads decimal commas; text that is not a number saves as 0.
        SaveSetting("IronPROXT-Steels", "Dialog", "StartToll", Val(txtStartToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        SaveSetting("IronPROXT-Steels", "Dialog", "EndToll", Val(txtEndToll.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))
        SaveSetting("IronPROXT-Steels", "Dialog", "MinDistance", Val(txtMinLen.Text.Replace(",", ".")).ToString(System.Globalization.CultureInfo.InvariantCulture))

        Dim doc As ICApiIronCAD.IZSceneDoc = CType(m_cIZBaseApp.ActiveDoc, ICApiIronCAD.IZSceneDoc)
        Dim docProp As ICApiIronCAD.IZSceneDocProperty = CType(doc, ICApiIronCAD.IZSceneDocProperty)
        If (docProp.LengthUnit = ICApiIronCAD.eZLengthUnit.Z_INCH) Then
            Dim unit As New IPROUnits(doc)
            ' For inch documents, this replaces the value saved above with its millimetre
            ' equivalent.
            Dim MinDistance As Double = unit.ConvertUnits(Nothing, Val(txtMinLen.Text.Replace(",", ".")), IPROUnits.ICUnit.UNIT_PAGEUNITS, IPROUnits.ICUnit.UNIT_MILLIMETERS)
            ' ToString uses the current culture, so a decimal comma is swapped for a dot.
            SaveSetting("IronPROXT-Steels", "Dialog", "MinDistance", MinDistance.ToString.Replace(",", "."))
        End If
        ' Setting DialogResult closes a modal dialog, which triggers FormClosing.
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
