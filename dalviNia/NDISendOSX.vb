Imports System.Runtime.InteropServices
''' <summary>
''' The NDI runtime off Windows: "ndi" is libndi.dylib on macOS and libndi.so on Linux.
''' </summary>
Public Class NDISendOSX
    Inherits NDISendBase

    ''' <summary>
    ''' All the setup, from the frame rate pair to the sender itself, happens in the base
    ''' constructor, which reaches the Native entry points below through these overrides and throws
    ''' HALException when initialising or creating fails.
    ''' </summary>
    Public Sub New(name As String, frameRate As Single)
        MyBase.New(name, frameRate)
    End Sub

    Private Class Native
        ''' <summary>
        ''' The return is marshaled as a single byte to match the C bool; default Boolean marshaling
        ''' would read four bytes.
        ''' </summary>
        <DllImport("ndi")> Public Shared Function NDIlib_initialize() As <MarshalAs(UnmanagedType.U1)> Boolean
        End Function
        ''' <summary>
        ''' ByRef hands the native function the address of the marshaled structure, since it takes a
        ''' pointer to it.
        ''' </summary>
        <DllImport("ndi")> Public Shared Function NDIlib_send_create(ByRef settings As NDIlib_send_create_t) As IntPtr
        End Function
        <DllImport("ndi")> Public Shared Sub NDIlib_send_destroy(instance As IntPtr)
        End Sub
        <DllImport("ndi")> Public Shared Sub NDIlib_send_send_video_v2(instance As IntPtr, ByRef frame As NDIlib_video_frame_v2_t)
        End Sub
        <DllImport("ndi")> Public Shared Sub NDIlib_send_send_audio_v2(instance As IntPtr, ByRef frame As NDIlib_audio_frame_v2_t)
        End Sub
        <DllImport("ndi")> Public Shared Function NDIlib_send_get_no_connections(instance As IntPtr, timeoutMs As UInteger) As Integer
        End Function
    End Class

    ''' <summary>
    ''' Each override forwards unchanged to Native. A DllImport is resolved at its first call, so a
    ''' missing library shows up as DllNotFoundException from this first call in the base
    ''' constructor, not as a HALException.
    ''' </summary>
    Protected Overrides Function NDIlib_initialize() As Boolean
        Return Native.NDIlib_initialize()
    End Function
    Protected Overrides Function NDIlib_send_create(ByRef settings As NDIlib_send_create_t) As IntPtr
        Return Native.NDIlib_send_create(settings)
    End Function
    Protected Overrides Sub NDIlib_send_destroy(instance As IntPtr)
        Native.NDIlib_send_destroy(instance)
    End Sub
    Protected Overrides Sub NDIlib_send_send_video_v2(instance As IntPtr, ByRef frame As NDIlib_video_frame_v2_t)
        Native.NDIlib_send_send_video_v2(instance, frame)
    End Sub
    Protected Overrides Sub NDIlib_send_send_audio_v2(instance As IntPtr, ByRef frame As NDIlib_audio_frame_v2_t)
        Native.NDIlib_send_send_audio_v2(instance, frame)
    End Sub
    Protected Overrides Function NDIlib_send_get_no_connections(instance As IntPtr, timeoutMs As UInteger) As Integer
        Return Native.NDIlib_send_get_no_connections(instance, timeoutMs)
    End Function

End Class
