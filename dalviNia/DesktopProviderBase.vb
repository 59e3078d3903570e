''' <summary>
''' Abstract source of displays, windows and per-display captures. The shared Create passes both
''' flags to HAL.CreateProvider, which picks the concrete provider for the running platform.
''' </summary>
Public MustInherit Class DesktopProviderBase

    Public MustOverride Function GetDisplays() As DesktopDisplay()

    Public MustOverride Function GetWindows() As DesktopWindow()

    Public MustOverride Function Create(d As DesktopDisplay, s As DesktopSettingsBase) As DesktopCaptureBase

    Public Shared Function Create(gpu As Boolean, accelerated As Boolean) As DesktopProviderBase
        Return HAL.CreateProvider(gpu, accelerated)
    End Function

End Class
