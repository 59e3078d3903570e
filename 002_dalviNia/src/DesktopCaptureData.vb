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
