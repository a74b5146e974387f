' Stand-in for the maker's IPROSteelsC library (custom steels). The custom-steel library and its data are not
' present here, so there is no custom steel information to refresh.
Namespace IPROSteelsC

    ''' <summary>
    ''' Custom steel shape.
    ''' </summary>
    Public Class IPROSteelsC

        Public Sub New(ByVal objShape As Object)
        End Sub

        ''' <summary>Refreshes a custom steel's data from its library: without the library there is nothing to do.</summary>
        Public Sub updateSteelInformation(ByVal objShape As Object)
        End Sub

    End Class

End Namespace
