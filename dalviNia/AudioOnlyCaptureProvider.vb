''' <summary>
''' Settings.AudioOnly: one source that carries the audio and no video, and no window sources.
''' </summary>
Public Class AudioOnlyCaptureProvider
    Inherits DesktopProviderBase

    Public Overrides Function GetDisplays() As DesktopDisplay()
        Return New DesktopDisplay() {New AudioOnlyDisplay()}
    End Function

    Public Overrides Function GetWindows() As DesktopWindow()
        Return Nothing
    End Function

    Public Overrides Function Create(d As DesktopDisplay, s As DesktopSettingsBase) As DesktopCaptureBase
        Return New AudioOnlyCapture()
    End Function

    Private Class AudioOnlyDisplay
        Inherits DesktopDisplay

        Public Sub New()
            MyBase.New(0)
        End Sub

        Public Overrides Function GetRectangle() As Rectangle
            Return Rectangle.Empty
        End Function
    End Class

    ''' <summary>
    ''' Never has a picture, so the capture thread sends none.
    ''' </summary>
    Private Class AudioOnlyCapture
        Inherits DesktopCaptureBase

        Public Overrides Function Capture(data As DesktopCaptureData, rect As Rectangle) As DesktopCaptureResult
            Return DesktopCaptureResult.RegionNotAvailable
        End Function

        Public Overrides Function IsInvalid() As Boolean
            Return False
        End Function
    End Class

End Class
