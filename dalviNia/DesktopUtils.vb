''' <summary>
''' Platform pixel helpers the capture thread uses to clear, copy and size frames. PixelAlign is the
''' step the server rounds capture rectangles to, and Create defers to HAL.
''' </summary>
Public MustInherit Class DesktopUtils

    Public MustOverride ReadOnly Property DestBytesPerPixel As Integer

    Public MustOverride Function CopyRGBA(src As IntPtr, prevSrc As IntPtr, srcStride As Integer, dst As IntPtr, dstStride As Integer, sz As Size) As Boolean

    Public MustOverride Sub ClearRGBA(src As IntPtr, srcStride As Integer, sz As Size)

    Public MustOverride Sub ClearDest(dst As IntPtr, dstStride As Integer, sz As Size)

    Public MustOverride ReadOnly Property PixelAlign As Integer

    Public Shared Function Create() As DesktopUtils
        Return HAL.CreateUtils()
    End Function

End Class
