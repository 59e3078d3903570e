Imports System.Runtime.InteropServices
''' <summary>
''' Pixel helpers for BGRA, 4 bytes a pixel, top-down rows: what every capture here produces and
''' what the senders send. Win32Utils is the same.
''' </summary>
Public Class OSXUtils
    Inherits DesktopUtils

    ' The C runtime: msvcrt on Windows, which Mono maps to the platform's libc elsewhere.
    <DllImport("msvcrt", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function memcmp(a As IntPtr, b As IntPtr, count As UIntPtr) As Integer
    End Function
    <DllImport("msvcrt", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function memcpy(dst As IntPtr, src As IntPtr, count As UIntPtr) As IntPtr
    End Function
    <DllImport("msvcrt", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Function memset(dst As IntPtr, value As Integer, count As UIntPtr) As IntPtr
    End Function

    Public Overrides ReadOnly Property DestBytesPerPixel As Integer
        Get
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property PixelAlign As Integer
        Get
            Return 16
        End Get
    End Property

    Private Shared Function Row(p As IntPtr, stride As Integer, y As Integer) As IntPtr
        Return New IntPtr(p.ToInt64() + CLng(stride) * y)
    End Function

    ''' <summary>
    ''' Copies the sz area of src to dst and returns True, or returns False without copying when it
    ''' is the same as the area of prevSrc.
    ''' </summary>
    Public Overrides Function CopyRGBA(src As IntPtr, prevSrc As IntPtr, srcStride As Integer, dst As IntPtr, dstStride As Integer, sz As Size) As Boolean
        Dim rowBytes As New UIntPtr(CUInt(sz.Width * 4))
        Dim changed As Boolean = False
        For y As Integer = 0 To sz.Height - 1
            If (memcmp(Row(src, srcStride, y), Row(prevSrc, srcStride, y), rowBytes) <> 0) Then
                changed = True
                Exit For
            End If
        Next
        If (changed) Then
            For y As Integer = 0 To sz.Height - 1
                memcpy(Row(dst, dstStride, y), Row(src, srcStride, y), rowBytes)
            Next
        End If
        Return changed
    End Function

    Public Overrides Sub ClearRGBA(src As IntPtr, srcStride As Integer, sz As Size)
        Clear(src, srcStride, sz)
    End Sub

    Public Overrides Sub ClearDest(dst As IntPtr, dstStride As Integer, sz As Size)
        Clear(dst, dstStride, sz)
    End Sub

    Private Shared Sub Clear(p As IntPtr, stride As Integer, sz As Size)
        Dim rowBytes As New UIntPtr(CUInt(sz.Width * 4))
        For y As Integer = 0 To sz.Height - 1
            memset(Row(p, stride, y), 0, rowBytes)
        Next
    End Sub

End Class

''' <summary>
''' Windows captures give the same BGRA rows, so the helpers are OSXUtils' own.
''' </summary>
Public Class Win32Utils
    Inherits OSXUtils
End Class
