' STAND-IN: Windows' user32 MoveWindow. A terminal has no window for the program to move, so
' this only answers that nothing was moved.
Public Class Win32API

    Public Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
        Return False
    End Function

End Class
