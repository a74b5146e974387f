''' <summary>
''' Scales the dialogs' images to the screen's DPI (96 DPI is a factor of 1).
''' </summary>
Public Class HighDpiHelper

    ''' <summary>
    ''' Gives the horizontal and vertical scale factors of the control's screen.
    ''' </summary>
    Public Shared Sub GetCurrentDpiScale(ByVal ctrl As Control, ByRef sScaleX As Single, ByRef sScaleY As Single)
        Using g As Graphics = ctrl.CreateGraphics()
            sScaleX = g.DpiX / 96.0F
            sScaleY = g.DpiY / 96.0F
        End Using
    End Sub

    ''' <summary>
    ''' Scales the image of every button and label under the control by the DPI factor.
    ''' </summary>
    Public Shared Sub AdjustControlImagesDpiScale(ByVal ctrl As Control)
        Dim sScaleX As Single, sScaleY As Single
        GetCurrentDpiScale(ctrl, sScaleX, sScaleY)
        If sScaleX = 1.0F AndAlso sScaleY = 1.0F Then Return
        ScaleImages(ctrl, sScaleX, sScaleY)
    End Sub

    Private Shared Sub ScaleImages(ByVal ctrl As Control, ByVal sScaleX As Single, ByVal sScaleY As Single)
        For Each child As Control In ctrl.Controls
            If TypeOf child Is ButtonBase AndAlso CType(child, ButtonBase).Image IsNot Nothing Then
                CType(child, ButtonBase).Image = ScaleImage(CType(child, ButtonBase).Image, sScaleX, sScaleY)
            ElseIf TypeOf child Is Label AndAlso CType(child, Label).Image IsNot Nothing Then
                CType(child, Label).Image = ScaleImage(CType(child, Label).Image, sScaleX, sScaleY)
            End If
            ScaleImages(child, sScaleX, sScaleY)
        Next
    End Sub

    Private Shared Function ScaleImage(ByVal img As Image, ByVal sScaleX As Single, ByVal sScaleY As Single) As Image
        Return New Bitmap(img, New Size(CInt(img.Width * sScaleX), CInt(img.Height * sScaleY)))
    End Function
End Class
