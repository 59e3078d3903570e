Imports System.Runtime.InteropServices
''' <summary>
''' Audio off Windows through OpenAL capture, 48 kHz 16-bit stereo. "openal" is mapped by
''' dalviNia.dll.config: libopenal.so.1 on Linux, the OpenAL framework on macOS.
''' </summary>
Public Class OSXAudioProvider
    Inherits AudioProviderBase

    Private Const ALC_CAPTURE_DEVICE_SPECIFIER As Integer = &H310
    Private Const ALC_CAPTURE_SAMPLES As Integer = &H312
    Private Const AL_FORMAT_STEREO16 As Integer = &H1103
    Private Const m_SampleRate As Integer = 48000
    Private Const m_Channels As Integer = 2

    <DllImport("openal")>
    Private Shared Function alcGetString(device As IntPtr, param As Integer) As IntPtr
    End Function
    <DllImport("openal")>
    Private Shared Function alcCaptureOpenDevice(name As String, frequency As UInteger, format As Integer, bufferSize As Integer) As IntPtr
    End Function
    <DllImport("openal")>
    Private Shared Sub alcCaptureStart(device As IntPtr)
    End Sub
    <DllImport("openal")>
    Private Shared Sub alcCaptureSamples(device As IntPtr, buffer As IntPtr, samples As Integer)
    End Sub
    <DllImport("openal")>
    Private Shared Sub alcGetIntegerv(device As IntPtr, param As Integer, size As Integer, ByRef value As Integer)
    End Sub

    ''' <summary>
    ''' OpenAL's capture devices, from a list of strings that ends with an empty one.
    ''' </summary>
    Public Overrides Function GetDevices() As AudioDevice()
        Dim devices As New List(Of AudioDevice)
        Dim p As IntPtr = alcGetString(IntPtr.Zero, ALC_CAPTURE_DEVICE_SPECIFIER)
        If (p <> IntPtr.Zero) Then
            Dim name As String = Marshal.PtrToStringAnsi(p)
            While (name.Length > 0)
                devices.Add(New AudioDevice(name))
                p = IntPtr.Add(p, System.Text.Encoding.UTF8.GetByteCount(name) + 1)
                name = Marshal.PtrToStringAnsi(p)
            End While
        End If
        Return devices.ToArray()
    End Function

    ''' <summary>
    ''' Opens the device with a one-second buffer and starts capturing; a device OpenAL won't open
    ''' throws.
    ''' </summary>
    Public Overrides Function Create(device As AudioDevice) As AudioCaptureBase
        Dim handle As IntPtr = alcCaptureOpenDevice(device.Name, m_SampleRate, AL_FORMAT_STEREO16, m_SampleRate)
        If (handle = IntPtr.Zero) Then
            Throw New HALException("OpenAL could not open " & device.Name)
        End If
        alcCaptureStart(handle)
        Return New OpenALCapture(handle)
    End Function

    Private Class OpenALCapture
        Inherits AudioCaptureBase

        Private m_Device As IntPtr

        Public Sub New(device As IntPtr)
            m_Device = device
        End Sub

        ''' <summary>
        ''' Takes every sample OpenAL has ready; none ready gives Samples 0.
        ''' </summary>
        Public Overrides Function Capture(data As AudioCaptureData) As AudioCaptureResult
            Dim ready As Integer = 0
            alcGetIntegerv(m_Device, ALC_CAPTURE_SAMPLES, 1, ready)
            If (ready > 0) Then
                Dim buffer As IntPtr = Marshal.AllocHGlobal(ready * m_Channels * 2)
                Try
                    alcCaptureSamples(m_Device, buffer, ready)
                    data.SetInterleaved(buffer, 16, m_SampleRate, m_Channels, ready)
                Finally
                    Marshal.FreeHGlobal(buffer)
                End Try
            Else
                data.Samples = 0
            End If
            Return AudioCaptureResult.Completed
        End Function
    End Class

End Class
