''' <summary>
''' Capture on Windows through GDI: the displays, the grab (CopyFromScreen is GDI's BitBlt) and
''' the pointer are OSXCaptureProvider's; only the window list, from User32, is added.
''' </summary>
Public Class GDICaptureProvider
    Inherits OSXCaptureProvider

    Public Overrides Function GetWindows() As DesktopWindow()
        Return Win32Window.GetWindows()
    End Function

End Class

''' <summary>
''' A top-level window, known by its handle (the UniqueID). The GDI and DXGI providers share the
''' list.
''' </summary>
Friend Class Win32Window
    Inherits DesktopWindow

    Public Sub New(hWnd As IntPtr, title As String)
        MyBase.New(hWnd.ToInt64(), title)
    End Sub

    ''' <summary>
    ''' Read at each call, so a moved or resized window gives its new rectangle. A window that has
    ''' closed gives an empty one. The visible frame, so a maximized window lies inside its display;
    ''' GetWindowRect where desktop composition is off.
    ''' </summary>
    Public Overrides Function GetRectangle() As Rectangle
        Dim r As New RECT()
        If (Dwmapi.DwmGetWindowAttribute(New IntPtr(m_UniqueID), Dwmapi.DWMWA_EXTENDED_FRAME_BOUNDS, r, Runtime.InteropServices.Marshal.SizeOf(r)) <> 0) Then
            User32.GetWindowRect(New IntPtr(m_UniqueID), r)
        End If
        Return New Rectangle(r.Left, r.Top, r.Right - r.Left, r.Bottom - r.Top)
    End Function

    ''' <summary>
    ''' Every visible top-level window with a title, in the order EnumWindows gives them.
    ''' </summary>
    Friend Shared Function GetWindows() As DesktopWindow()
        Dim windows As New List(Of DesktopWindow)
        User32.EnumWindows(Function(hWnd As IntPtr, lParam As IntPtr) As Boolean
                               If (User32.IsWindowVisible(hWnd)) Then
                                   Dim length As Integer = User32.GetWindowTextLength(hWnd)
                                   If (length > 0) Then
                                       Dim title As New System.Text.StringBuilder(length + 1)
                                       User32.GetWindowText(hWnd, title, title.Capacity)
                                       windows.Add(New Win32Window(hWnd, title.ToString()))
                                   End If
                               End If
                               Return True
                           End Function, IntPtr.Zero)
        Return windows.ToArray()
    End Function

End Class
