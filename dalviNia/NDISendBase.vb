Imports System.Runtime.InteropServices
''' <summary>
''' One NDI source. All sender logic lives here; each platform subclass only declares the NDI C
''' entry points of its runtime. Video goes out as BGRA frames, audio as planar 32-bit float, and
''' timestamps count 100 ns units from the sender's start.
''' </summary>
Public MustInherit Class NDISendBase
    Implements IDisposable

    ''' <summary>
    ''' Field order and types follow the native NDI structures, which are marshaled field by field.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Protected Structure NDIlib_send_create_t
        Public p_ndi_name As IntPtr
        Public p_groups As IntPtr
        <MarshalAs(UnmanagedType.U1)> Public clock_video As Boolean
        <MarshalAs(UnmanagedType.U1)> Public clock_audio As Boolean
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Protected Structure NDIlib_video_frame_v2_t
        Public xres As Integer
        Public yres As Integer
        Public FourCC As Integer
        Public frame_rate_N As Integer
        Public frame_rate_D As Integer
        Public picture_aspect_ratio As Single
        Public frame_format_type As Integer
        Public timecode As Int64
        Public p_data As IntPtr
        Public line_stride_in_bytes As Integer
        Public p_metadata As IntPtr
        Public timestamp As Int64
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Protected Structure NDIlib_audio_frame_v2_t
        Public sample_rate As Integer
        Public no_channels As Integer
        Public no_samples As Integer
        Public timecode As Int64
        Public p_data As IntPtr
        Public channel_stride_in_bytes As Integer
        Public p_metadata As IntPtr
        Public timestamp As Int64
    End Structure

    ' "BGRA" as a little-endian FourCC.
    Private Const m_FourCC_BGRA As Integer = &H41524742
    Private Const m_FrameFormatProgressive As Integer = 1

    Protected MustOverride Function NDIlib_initialize() As Boolean
    Protected MustOverride Function NDIlib_send_create(ByRef settings As NDIlib_send_create_t) As IntPtr
    Protected MustOverride Sub NDIlib_send_destroy(instance As IntPtr)
    Protected MustOverride Sub NDIlib_send_send_video_v2(instance As IntPtr, ByRef frame As NDIlib_video_frame_v2_t)
    Protected MustOverride Sub NDIlib_send_send_audio_v2(instance As IntPtr, ByRef frame As NDIlib_audio_frame_v2_t)
    Protected MustOverride Function NDIlib_send_get_no_connections(instance As IntPtr, timeoutMs As UInteger) As Integer

    Private m_Instance As IntPtr
    Private m_FrameRateN As Integer
    Private m_FrameRateD As Integer
    Private m_VideoFrames As Int64
    Private m_AudioSamples As Int64

    ''' <summary>
    ''' Video is clocked, so each SendVideo waits for its turn at the frame rate. A sender the
    ''' runtime won't create throws.
    ''' </summary>
    Protected Sub New(name As String, frameRate As Single)
        ' 29.97 and 59.94 are the NTSC rates 30000/1001 and 60000/1001; others are rate/1.
        Dim r As Double = Math.Round(CDbl(frameRate), 2)
        If (r = 29.97 OrElse r = 59.94) Then
            m_FrameRateN = CInt(Math.Ceiling(r)) * 1000
            m_FrameRateD = 1001
        Else
            m_FrameRateN = CInt(r)
            m_FrameRateD = 1
        End If
        If Not NDIlib_initialize() Then
            Throw New HALException("NDI could not be initialised.")
        End If
        Dim utf8 As Byte() = System.Text.Encoding.UTF8.GetBytes(name & ControlChars.NullChar)
        Dim settings As New NDIlib_send_create_t()
        settings.p_ndi_name = Marshal.AllocHGlobal(utf8.Length)
        Try
            Marshal.Copy(utf8, 0, settings.p_ndi_name, utf8.Length)
            settings.clock_video = True
            m_Instance = NDIlib_send_create(settings)
        Finally
            Marshal.FreeHGlobal(settings.p_ndi_name)
        End Try
        If (m_Instance = IntPtr.Zero) Then
            Throw New HALException("NDI sender could not be created: " & name)
        End If
    End Sub

    Public Shared Function Create(name As String, frameRate As Single) As NDISendBase
        Return HAL.CreateNDI(name, frameRate)
    End Function

    ''' <summary>
    ''' The number of receivers watching this source now.
    ''' </summary>
    Public Function Connections() As Integer
        Return NDIlib_send_get_no_connections(m_Instance, 0)
    End Function

    ''' <summary>
    ''' Sends one BGRA frame. IntPtr.Zero sends no picture.
    ''' </summary>
    Public Sub SendVideo(data As IntPtr, sz As Size, stride As Integer, timestamp As Int64)
        If (data = IntPtr.Zero) Then
            Return
        End If
        Dim frame As New NDIlib_video_frame_v2_t()
        frame.xres = sz.Width
        frame.yres = sz.Height
        frame.FourCC = m_FourCC_BGRA
        frame.frame_rate_N = m_FrameRateN
        frame.frame_rate_D = m_FrameRateD
        frame.picture_aspect_ratio = CSng(sz.Width / sz.Height)
        frame.frame_format_type = m_FrameFormatProgressive
        frame.timecode = timestamp
        frame.p_data = data
        frame.line_stride_in_bytes = stride
        NDIlib_send_send_video_v2(m_Instance, frame)
    End Sub

    ''' <summary>
    ''' Sends samples x channels planar floats from data.
    ''' </summary>
    Public Sub SendAudio(data As Single(), sampleRate As Integer, channels As Integer, samples As Integer, timestamp As Int64)
        Dim pin As GCHandle = GCHandle.Alloc(data, GCHandleType.Pinned)
        Try
            Dim frame As New NDIlib_audio_frame_v2_t()
            frame.sample_rate = sampleRate
            frame.no_channels = channels
            frame.no_samples = samples
            frame.timecode = timestamp
            frame.p_data = pin.AddrOfPinnedObject()
            frame.channel_stride_in_bytes = samples * 4
            NDIlib_send_send_audio_v2(m_Instance, frame)
        Finally
            pin.Free()
        End Try
    End Sub

    ''' <summary>
    ''' The time of the next video frame: frames sent so far times one frame at the sender's rate.
    ''' </summary>
    Public Function GenerateVideoTimestamp() As Int64
        Dim t As Int64 = m_VideoFrames * 10000000L * m_FrameRateD \ m_FrameRateN
        m_VideoFrames += 1
        Return t
    End Function

    ''' <summary>
    ''' The time of the next audio block: samples sent so far at sampleRate.
    ''' </summary>
    Public Function GenerateAudioTimestamp(sampleRate As Integer, samples As Integer) As Int64
        Dim t As Int64 = m_AudioSamples * 10000000L \ sampleRate
        m_AudioSamples += samples
        Return t
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If (m_Instance <> IntPtr.Zero) Then
            NDIlib_send_destroy(m_Instance)
            m_Instance = IntPtr.Zero
        End If
    End Sub

End Class
