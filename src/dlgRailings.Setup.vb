' Setup for the railings dialog: the constructor picks the active language before building the
' controls, two write-only properties take the railings object and an edit flag from the caller,
' and SetDialogPosition re-centres the form on the host frame if it lies outside that frame.
Imports IRPLibCOM
Imports IPROLib
Imports IPROMain
Imports PropertiesWindow

Partial Public Class dlgRailings
    Inherits System.Windows.Forms.Form

    Public Sub New()
        ' Runs before InitializeComponent, so the selected language is in place when the controls
        ' are built.
        Utils.setActiveLanguage()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' ''Istanza principale dell'oggetto IPRORailings
    ''' </summary>
    Public WriteOnly Property IPRORailings() As IPRORailings
        Set(ByVal Value As IPRORailings)
            m_cIPRORailings = Value
        End Set
    End Property

    Public WriteOnly Property OnEdit() As Boolean
        Set(ByVal Value As Boolean)
            m_bOnEdit = Value
        End Set
    End Property

    Private Sub SetDialogPosition()

        Try
            ' IPRORailings must be set first; otherwise the exception is caught and the form stays
            ' where it is.
            With m_cIPRORailings.IZBaseApp.Frame
                Dim dX1 As Integer, dX2 As Integer, dY1 As Integer, dY2 As Integer
                ' The tests below treat dY2 as the lower vertical bound and dY1 as the upper one.
                .GetWindowRect(dX1, dY2, dX2, dY1)
                Dim lLeft As Integer = Left, lTop As Integer = Top

                If lLeft < dX1 Or lLeft > dX2 Then
                    ' For example, with a frame from 0 to 1000, Left 1200 and Width 400, the
                    ' result is 500 - 200 = 300.
                    lLeft = CInt((dX1 + dX2) / 2 - Width / 2)
                End If
                If lTop > dY1 Or lTop < dY2 Then
                    lTop = CInt((dY1 + dY2) / 2 - Height / 2)
                End If
                Left = lLeft
                Top = lTop
            End With
        Catch ex As Exception
            'resta nella posizione originale
        End Try
    End Sub

End Class
