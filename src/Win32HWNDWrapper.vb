''' <summary>
''' Wraps a raw window handle as an IWin32Window, so that a native window such as the application's
''' hwnd can own a WinForms dialog.
''' </summary>
Public Class Win32HWNDWrapper
    Implements IWin32Window

    Private _hwnd As IntPtr

    Public ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
        Get
            Return _hwnd
        End Get
    End Property

    Public Sub New(ByVal Handle As IntPtr)
        _hwnd = Handle
    End Sub
End Class
