''' <summary>
''' Grabs one display. The provider's Create makes one for each display.
''' </summary>
Public MustInherit Class DesktopCaptureBase
    Implements IDisposable

    ''' <summary>
    ''' Grabs rect, relative to the display, into data: the last grab moves to DataPrev and the new
    ''' one fills Data at data.Size = rect.Size.
    ''' </summary>
    Public MustOverride Function Capture(data As DesktopCaptureData, rect As Rectangle) As DesktopCaptureResult

    ''' <summary>
    ''' True once this capture can no longer work, so the server creates a new one.
    ''' </summary>
    Public MustOverride Function IsInvalid() As Boolean

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
