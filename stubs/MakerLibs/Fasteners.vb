' Stand-in for the maker's Fasteners library: Placement's hole punching, with no fastener library installed.
Namespace Fasteners

    Public Class Placement

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Cuts the holes of the fasteners attached to the tree shape. No fastener library is
        ''' present, so there are no fasteners and nothing to cut.
        ''' </summary>
        Public Sub CreateFastenersHolesOnTShape(ByVal objTreeShape As Object, ByVal bFlag As Boolean)
        End Sub

    End Class

End Namespace
