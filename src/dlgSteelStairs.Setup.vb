' Keeps the stairs dialog inside its host frame. The constructor sets the language before building
' the controls, the caller passes in the owning IPROSteelStairs object, and SetDialogPosition
' reads that object's frame rectangle, so the object must be set before positioning.
Option Strict Off
Option Explicit On

Partial Public Class dlgSteelStairs
    Inherits System.Windows.Forms.Form

    Private m_cIPROSteelStairs As IPROSteelStairs

    Sub New()
        ' Called before InitializeComponent, so it takes effect before any control is created.
        Profilati.Utils.setActiveLanguage()
        InitializeComponent()
    End Sub

    WriteOnly Property IPROSteelStairs() As IPROSteelStairs
        Set(Value As IPROSteelStairs)
            m_cIPROSteelStairs = Value
        End Set
    End Property
    WriteOnly Property OnEdit() As Boolean
        Set(Value As Boolean)
            m_bOnEdit = Value
        End Set
    End Property
    
    Private Sub SetDialogPosition()
        Dim Left As Integer
        Dim Right As Integer
        Dim Top As Integer
        Dim Bottom As Integer
        Dim xPos As Integer
        Dim yPos As Integer
        Try
            ' If the IPROSteelStairs property was never set, this throws and the Catch leaves the
            ' dialog where it is.
            Call m_cIPROSteelStairs.IZBaseApp.Frame.GetWindowRect(Left, Top, Right, Bottom)
            xPos = Me.Left
            yPos = Me.Top
            'if the Dialog is outside the borders of the FramePic then set it in the middle of the Screen
            If xPos < Left Or xPos > Right Then xPos = ((Left + Right) / 2) - (Me.Width / 2)
            ' Only the top-left corner is tested against the frame. For example, Top 0, Bottom 800
            ' and Height 300 give yPos = 400 - 150 = 250.
            If yPos > Bottom Or yPos < Top Then yPos = ((Bottom + Top) / 2) - (Me.Height / 2)
            Me.Left = xPos
            Me.Top = yPos
        Catch exc As Exception
        
        End Try
    End Sub


End Class
