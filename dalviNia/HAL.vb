' Picks platform-specific implementations so callers hold only base types. Any platform other than
' Win32NT is treated as OSX, and Windows is split by the product version of kernel32.dll. Each
' Create method returns the Windows or OSX class for the running platform. LoadLibraries sets the
' DLL search folder and loads a native library from folders beside the entry assembly, chosen by
' process bitness.
Imports System.Reflection
Imports System.IO
Imports System.Diagnostics

Public Class HAL

    ''' <summary>
    ''' Read once when the type is first used.
    ''' </summary>
    Private Shared m_Version As OperatingSystem = Environment.OSVersion

    Private Shared Function GetOSType() As OperatingSystemType
        Select Case m_Version.Platform
            Case PlatformID.Win32NT
                Dim vi As FileVersionInfo = FileVersionInfo.GetVersionInfo(Environment.GetFolderPath(System.Environment.SpecialFolder.System) + "\kernel32.dll")
                Dim v As New Version(vi.ProductMajorPart, vi.ProductMinorPart)
                ' Versions 6.3 and above count as Windows and may get the accelerated provider;
                ' lower versions always get GDI.
                If (v >= New Version(6, 3)) Then
                    Return OperatingSystemType.Windows
                Else
                    Return OperatingSystemType.WindowsLegacy
                End If
            Case Else
                Return OperatingSystemType.OSX
        End Select
    End Function

    Private Shared Function IsWindows() As Boolean
        Return (m_Version.Platform = PlatformID.Win32NT)
    End Function

    Public Shared Sub SetDPIAware()
        If (IsWindows()) Then
            ' Windows only; on other platforms DPI handling is left alone.
            User32.SetProcessDPIAware()
        End If
    End Sub

    Public Shared Sub PreventSleep()
        ' Only non-Windows platforms call CG.PreventSleep; on Windows this does nothing.
        If (Not IsWindows()) Then
            CG.PreventSleep()
        End If
    End Sub

    Public Shared Sub LoadLibraries()
        If (IsWindows()) Then
            ' A pointer size of 8 means a 64-bit process, which needs the x64 folders; otherwise
            ' the x86 ones are used.
            If IntPtr.Size = 8 Then
                Kernel32.SetDllDirectory(DirectoryPath() & "\ndi\x64")
                Kernel32.LoadLibrary(DirectoryPath() & "\x64\calneRelNative.dll")
            Else
                Kernel32.SetDllDirectory(DirectoryPath() & "\ndi\x86")
                Kernel32.LoadLibrary(DirectoryPath() & "\x86\calneRelNative.dll")
            End If
        End If
    End Sub

    Public Shared Function CreateNDI(name As String, frameRate As Single) As NDISendBase
        If IsWindows() Then
            Return New NDISendWin32(name, frameRate)
        Else
            Return New NDISendOSX(name, frameRate)
        End If
    End Function

    Public Shared Function CreateProvider(gpu As Boolean, accelerated As Boolean) As DesktopProviderBase
        Select Case GetOSType()
            Case OperatingSystemType.Windows
                Try
                    ' Throwing here reuses the catch below, so a False flag and a failing DXGI
                    ' constructor both end with GDI.
                    If accelerated = False Then
                        Throw New Exception("GDI Force")
                    End If
                    Return New DXGICaptureProvider(gpu)
                Catch ex As Exception
                    Return New GDICaptureProvider()
                End Try
            Case OperatingSystemType.WindowsLegacy
                Return New GDICaptureProvider()
            Case OperatingSystemType.OSX
                    Return New OSXCaptureProvider()
        End Select
        ' Reached only if GetOSType returns a value none of the cases cover.
        Return Nothing
    End Function

    Public Shared Function CreateAudioProvider() As AudioProviderBase
        If IsWindows() Then
            Return New WASAPIAudioProvider()
        Else
            Return New OSXAudioProvider()
        End If
    End Function

    Public Shared Function CreateUtils() As DesktopUtils
        If IsWindows() Then
            Return New Win32Utils()
        Else
            Return New OSXUtils()
        End If
    End Function

    Public Shared Function CreateSettings() As DesktopSettingsBase
        ' Non-Windows platforms get the base class, whose empty Load keeps the defaults.
        If IsWindows() Then
            Return New Win32Settings()
        Else
            Return New DesktopSettingsBase()
        End If
    End Function

    Public Shared Function DirectoryPath() As String
        ' Folder of the entry assembly, the root for the library paths above.
        Return Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
    End Function

End Class
''' <summary>
''' Exception carrying only a message.
''' </summary>
Public Class HALException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
