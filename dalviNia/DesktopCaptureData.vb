Imports System.Runtime.InteropServices
''' <summary>
''' The current grab (Data) and the one before it (DataPrev), both BGRA, 4 bytes a pixel, top-down
''' rows of Stride bytes, Size pixels.
''' </summary>
Public Class DesktopCaptureData

    Public Data As IntPtr
    Public DataPrev As IntPtr
    Public Stride As Integer
    Public Size As Size

    ''' <summary>
    ''' Called by a capture before it fills Data: the last grab becomes DataPrev. A new size
    ''' allocates both buffers again, zeroed.
    ''' </summary>
    Public Sub NextFrame(sz As Size)
        If (sz <> Size) Then
            Free()
            Size = sz
            Stride = sz.Width * 4
            Dim length As Integer = Stride * sz.Height
            Data = Marshal.AllocHGlobal(length)
            DataPrev = Marshal.AllocHGlobal(length)
            Dim zero(length - 1) As Byte
            Marshal.Copy(zero, 0, Data, length)
            Marshal.Copy(zero, 0, DataPrev, length)
        Else
            Dim last As IntPtr = Data
            Data = DataPrev
            DataPrev = last
        End If
    End Sub

    ''' <summary>
    ''' Fills Data from src, whose rows are srcStride bytes apart.
    ''' </summary>
    Public Sub CopyRows(src As IntPtr, srcStride As Integer)
        Dim row(Stride - 1) As Byte
        For y As Integer = 0 To Size.Height - 1
            Marshal.Copy(New IntPtr(src.ToInt64() + CLng(srcStride) * y), row, 0, Stride)
            Marshal.Copy(row, 0, New IntPtr(Data.ToInt64() + CLng(Stride) * y), Stride)
        Next
    End Sub

    Private Sub Free()
        If (Data <> IntPtr.Zero) Then
            Marshal.FreeHGlobal(Data)
            Marshal.FreeHGlobal(DataPrev)
            Data = IntPtr.Zero
            DataPrev = IntPtr.Zero
        End If
    End Sub

    Protected Overrides Sub Finalize()
        Free()
    End Sub

End Class
