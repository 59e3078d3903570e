Imports System.Runtime.InteropServices
''' <summary>
''' The user32.dll calls the Windows parts make: DPI awareness and the top-level window list.
''' </summary>
Friend Class User32

    ''' <summary>
    ''' Called once for each top-level window; returning False stops the enumeration.
    ''' </summary>
    Public Delegate Function EnumWindowsProc(hWnd As IntPtr, lParam As IntPtr) As Boolean

    ''' <summary>
    ''' Desktop coordinates and grabs are then in physical pixels, not scaled ones.
    ''' </summary>
    <DllImport("user32.dll")>
    Public Shared Function SetProcessDPIAware() As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function EnumWindows(callback As EnumWindowsProc, lParam As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Public Shared Function IsWindowVisible(hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function GetWindowTextLength(hWnd As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function GetWindowText(hWnd As IntPtr, text As System.Text.StringBuilder, maxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Shared Function GetWindowRect(hWnd As IntPtr, ByRef rect As RECT) As Boolean
    End Function

End Class
