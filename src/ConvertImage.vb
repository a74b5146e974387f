''' <summary>
''' Turns the picture IronCAD gives for a catalogue or library file (an OLE picture) into an Image.
''' </summary>
Public Class ConvertImage
    Inherits AxHost

    Private Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Shared Function Convert(ByVal pic As stdole.IPictureDisp) As Image
        Return GetPictureFromIPictureDisp(pic)
    End Function
End Class
