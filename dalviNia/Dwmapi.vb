Imports System.Runtime.InteropServices
''' <summary>
''' The dwmapi.dll call the window list makes: a window's visible frame, without the invisible
''' resize borders that GetWindowRect counts.
''' </summary>
Friend Class Dwmapi

    Public Const DWMWA_EXTENDED_FRAME_BOUNDS As Integer = 9

    ''' <summary>
    ''' Returns S_OK (0) when the attribute was read; an error where desktop composition is off.
    ''' </summary>
    <DllImport("dwmapi.dll")>
    Public Shared Function DwmGetWindowAttribute(hWnd As IntPtr, attribute As Integer, ByRef rect As RECT, size As Integer) As Integer
    End Function

End Class
