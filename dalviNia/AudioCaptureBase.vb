Imports System.Runtime.InteropServices
''' <summary>
''' Captures one audio device. Completed with Samples 0 means nothing was ready yet.
''' </summary>
Public MustInherit Class AudioCaptureBase

    Public MustOverride Function Capture(data As AudioCaptureData) As AudioCaptureResult

End Class

Public Enum AudioCaptureResult
    Completed = 0
    [Error] = 100
End Enum

''' <summary>
''' Samples x Channels 32-bit float samples, planar: all of channel 0, then all of channel 1, ...
''' </summary>
Public Class AudioCaptureData

    Public Data As Single()
    Public SampleRate As Integer
    Public Channels As Integer
    Public Samples As Integer

    ''' <summary>
    ''' Takes samples interleaved frames (one sample of each channel after another) from src, as
    ''' 16-bit integers or, with bitsPerSample 32, floats, and stores them planar as floats.
    ''' </summary>
    Public Sub SetInterleaved(src As IntPtr, bitsPerSample As Integer, rate As Integer, channelCount As Integer, count As Integer)
        Dim total As Integer = count * channelCount
        Dim values(total - 1) As Single
        If (bitsPerSample = 16) Then
            Dim pcm(total - 1) As Short
            Marshal.Copy(src, pcm, 0, total)
            For n As Integer = 0 To total - 1
                values(n) = pcm(n) / 32768.0F
            Next
        Else
            Marshal.Copy(src, values, 0, total)
        End If
        If (Data Is Nothing OrElse Data.Length < total) Then
            Data = New Single(total - 1) {}
        End If
        For n As Integer = 0 To total - 1
            Data((n Mod channelCount) * count + (n \ channelCount)) = values(n)
        Next
        SampleRate = rate
        Channels = channelCount
        Samples = count
    End Sub

End Class
