Imports GARSAVIKGetICOpenDialogs
Imports System.Math
Imports System.Drawing.Imaging
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports BradeToC

Partial Public Class dlgSteels
    Inherits System.Windows.Forms.Form

    '  ' flag che discrimina se l'oggetto è in modalità edit o insert
    '  ' placement della componente in modalità insert
    '  ' riferimento al dialogo padre
    '  ' flag che indica se la licenza è scaduta
    '  ' componente in modalità edit

    Public Sub New()
        ' Runs before InitializeComponent so the language it selects is already active while the
        ' controls and their texts are created; swapping the two would build the form before that
        ' choice is made.
        Utils.setActiveLanguage()
        InitializeComponent()
    End Sub

    '  ' PROPERTIES
    Public WriteOnly Property ICPage() As Object
        Set(ByVal value As Object)
            ' Stored as Object with no check, so any type or Nothing is accepted here.
            m_objPage = value
        End Set
    End Property

    Public WriteOnly Property LicenseExpired() As Boolean
        Set(ByVal value As Boolean)
            m_bLicenseExpired = value
        End Set
    End Property

    ''' <summary>
    ''' The only setting callers can read back; the other properties here are write-only and feed
    ''' the dialog's own fields.
    ''' </summary>
    Public Property OnEdit() As Boolean
        Get
            Return m_bOnEdit
        End Get
        Set(ByVal Value As Boolean)
            m_bOnEdit = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, so callers cannot read back the placement they passed in.
    ''' </summary>
    Public WriteOnly Property Placement() As Placement
        Set(ByVal Value As Placement)
            m_cPlacement = Value
        End Set
    End Property

    Public WriteOnly Property ComponentToEdit() As Object
        Set(ByVal value As Object)
            ' CType throws InvalidCastException when the value is not an IPROSteels; Nothing is
            ' accepted and clears the component to edit.
            m_cCompToEdit = CType(value, IPROSteels)
        End Set
    End Property

    Public WriteOnly Property PartToEdit() As Object
        Set(ByVal value As Object)
            m_objShapePart = value
        End Set
    End Property

End Class
