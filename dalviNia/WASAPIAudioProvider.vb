Imports NAudio.CoreAudioApi
''' <summary>
''' Audio on Windows through WASAPI (NAudio): "Loopback" is what the default render device plays,
''' captured in loopback mode; the other devices are the active capture endpoints by friendly name.
''' </summary>
Public Class WASAPIAudioProvider
    Inherits AudioProviderBase

    Private Const m_LoopbackName As String = "Loopback"
    ''' <summary>
    ''' The shared-mode buffer: one second, in 100 ns units.
    ''' </summary>
    Private Const m_BufferDuration As Long = 10000000

    Public Overrides Function GetDevices() As AudioDevice()
        Dim devices As New List(Of AudioDevice)
        devices.Add(New AudioDevice(m_LoopbackName))
        For Each d As MMDevice In New MMDeviceEnumerator().EnumerateAudioEndPoints(DataFlow.Capture, DeviceState.Active)
            devices.Add(New AudioDevice(d.FriendlyName))
        Next
        Return devices.ToArray()
    End Function

    ''' <summary>
    ''' Opens the endpoint in shared mode with the engine's mix format (32-bit float) and starts
    ''' capturing.
    ''' </summary>
    Public Overrides Function Create(device As AudioDevice) As AudioCaptureBase
        Dim enumerator As New MMDeviceEnumerator()
        Dim endpoint As MMDevice = Nothing
        Dim flags As AudioClientStreamFlags = AudioClientStreamFlags.None
        If (device.Name = m_LoopbackName) Then
            endpoint = enumerator.GetDefaultAudioEndpoint(DataFlow.Render, Role.Multimedia)
            flags = AudioClientStreamFlags.Loopback
        Else
            For Each d As MMDevice In enumerator.EnumerateAudioEndPoints(DataFlow.Capture, DeviceState.Active)
                If (d.FriendlyName = device.Name) Then
                    endpoint = d
                End If
            Next
        End If
        Dim client As AudioClient = endpoint.AudioClient
        client.Initialize(AudioClientShareMode.Shared, flags, m_BufferDuration, 0, client.MixFormat, Guid.Empty)
        client.Start()
        Return New WASAPICapture(client)
    End Function

    Private Class WASAPICapture
        Inherits AudioCaptureBase

        ''' <summary>
        ''' The started stream; its capture client hands out the packets.
        ''' </summary>
        Private m_Client As AudioClient
        Private m_CaptureClient As AudioCaptureClient
        Private m_Format As NAudio.Wave.WaveFormat

        Public Sub New(client As AudioClient)
            m_Client = client
            m_CaptureClient = client.AudioCaptureClient
            m_Format = client.MixFormat
        End Sub

        ''' <summary>
        ''' Takes the next packet WASAPI has ready; none ready gives Samples 0.
        ''' </summary>
        Public Overrides Function Capture(data As AudioCaptureData) As AudioCaptureResult
            Dim frames As Integer = m_CaptureClient.GetNextPacketSize()
            If (frames > 0) Then
                Dim flags As AudioClientBufferFlags
                Dim buffer As IntPtr = m_CaptureClient.GetBuffer(frames, flags)
                data.SetInterleaved(buffer, m_Format.BitsPerSample, m_Format.SampleRate, m_Format.Channels, frames)
                ' A silent packet's data is to be ignored and taken as silence.
                If ((flags And AudioClientBufferFlags.Silent) <> 0) Then
                    Array.Clear(data.Data, 0, frames * m_Format.Channels)
                End If
                m_CaptureClient.ReleaseBuffer(frames)
            Else
                data.Samples = 0
            End If
            Return AudioCaptureResult.Completed
        End Function
    End Class

End Class
