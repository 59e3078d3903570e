' TEMPORARY: the Windows helper replaces these and deletes this file.
Friend Class User32
    Public Shared Sub SetProcessDPIAware()
    End Sub
End Class
Friend Class Kernel32
    Public Shared Sub SetDllDirectory(p As String)
    End Sub
    Public Shared Sub LoadLibrary(p As String)
    End Sub
End Class
Public Class GDICaptureProvider
    Inherits OSXCaptureProvider
End Class
Public Class WASAPIAudioProvider
    Inherits OSXAudioProvider
End Class
Public Class Win32Settings
    Inherits DesktopSettingsBase
End Class
Public Class NDISendWin32
    Inherits NDISendOSX
    Public Sub New(name As String, frameRate As Single)
        MyBase.New(name, frameRate)
    End Sub
End Class
