Imports System.Runtime.InteropServices
''' <summary>
''' The NDI runtime on Windows: Processing.NDI.Lib.x64.dll in a 64-bit process (IntPtr.Size 8),
''' Processing.NDI.Lib.x86.dll in a 32-bit one, each found in the folder HAL.LoadLibraries sets.
''' </summary>
Public Class NDISendWin32
    Inherits NDISendBase

    ''' <summary>
    ''' As on the other platforms, the base constructor does all the work; these overrides only
    ''' choose which of the two DLLs it reaches.
    ''' </summary>
    Public Sub New(name As String, frameRate As Single)
        MyBase.New(name, frameRate)
    End Sub

    ''' <summary>
    ''' Only IntPtr.Size decides which class is called, and a DllImport is bound at its first call,
    ''' so a 64-bit process loads only the x64 DLL and the x86 one need not be present, and the
    ''' reverse.
    ''' </summary>
    Private Class X64
        Private Const m_Dll As String = "Processing.NDI.Lib.x64.dll"
        ''' <summary>
        ''' No calling convention is named because 64-bit Windows has just one.
        ''' </summary>
        <DllImport(m_Dll)> Public Shared Function NDIlib_initialize() As <MarshalAs(UnmanagedType.U1)> Boolean
        End Function
        <DllImport(m_Dll)> Public Shared Function NDIlib_send_create(ByRef settings As NDIlib_send_create_t) As IntPtr
        End Function
        <DllImport(m_Dll)> Public Shared Sub NDIlib_send_destroy(instance As IntPtr)
        End Sub
        <DllImport(m_Dll)> Public Shared Sub NDIlib_send_send_video_v2(instance As IntPtr, ByRef frame As NDIlib_video_frame_v2_t)
        End Sub
        <DllImport(m_Dll)> Public Shared Sub NDIlib_send_send_audio_v2(instance As IntPtr, ByRef frame As NDIlib_audio_frame_v2_t)
        End Sub
        <DllImport(m_Dll)> Public Shared Function NDIlib_send_get_no_connections(instance As IntPtr, timeoutMs As UInteger) As Integer
        End Function
    End Class

    ''' <summary>
    ''' NDI's entry points are cdecl; a 32-bit DllImport would otherwise assume stdcall.
    ''' </summary>
    Private Class X86
        ''' <summary>
        ''' Each declaration repeats the X64 signature, so the base's structures marshal the same
        ''' way in both; only the file and the calling convention change.
        ''' </summary>
        Private Const m_Dll As String = "Processing.NDI.Lib.x86.dll"
        <DllImport(m_Dll, CallingConvention:=CallingConvention.Cdecl)> Public Shared Function NDIlib_initialize() As <MarshalAs(UnmanagedType.U1)> Boolean
        End Function
        <DllImport(m_Dll, CallingConvention:=CallingConvention.Cdecl)> Public Shared Function NDIlib_send_create(ByRef settings As NDIlib_send_create_t) As IntPtr
        End Function
        <DllImport(m_Dll, CallingConvention:=CallingConvention.Cdecl)> Public Shared Sub NDIlib_send_destroy(instance As IntPtr)
        End Sub
        <DllImport(m_Dll, CallingConvention:=CallingConvention.Cdecl)> Public Shared Sub NDIlib_send_send_video_v2(instance As IntPtr, ByRef frame As NDIlib_video_frame_v2_t)
        End Sub
        <DllImport(m_Dll, CallingConvention:=CallingConvention.Cdecl)> Public Shared Sub NDIlib_send_send_audio_v2(instance As IntPtr, ByRef frame As NDIlib_audio_frame_v2_t)
        End Sub
        <DllImport(m_Dll, CallingConvention:=CallingConvention.Cdecl)> Public Shared Function NDIlib_send_get_no_connections(instance As IntPtr, timeoutMs As UInteger) As Integer
        End Function
    End Class

    ''' <summary>
    ''' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one and can't change while it runs,
    ''' so every override below takes the same branch on every call.
    ''' </summary>
    Protected Overrides Function NDIlib_initialize() As Boolean
        If (IntPtr.Size = 8) Then
            Return X64.NDIlib_initialize()
        End If
        Return X86.NDIlib_initialize()
    End Function
    ''' <summary>
    ''' settings goes ByRef, so the native create receives the address of the marshaled structure;
    ''' the base frees the name pointer inside it once this returns.
    ''' </summary>
    Protected Overrides Function NDIlib_send_create(ByRef settings As NDIlib_send_create_t) As IntPtr
        If (IntPtr.Size = 8) Then
            Return X64.NDIlib_send_create(settings)
        End If
        Return X86.NDIlib_send_create(settings)
    End Function
    ''' <summary>
    ''' The base Dispose calls this only while the instance is non-zero and then clears it, so
    ''' through that path each sender is destroyed at most once.
    ''' </summary>
    Protected Overrides Sub NDIlib_send_destroy(instance As IntPtr)
        If (IntPtr.Size = 8) Then
            X64.NDIlib_send_destroy(instance)
        Else
            X86.NDIlib_send_destroy(instance)
        End If
    End Sub
    ''' <summary>
    ''' The frame goes ByRef and so reaches the native call as a pointer; its p_data points at the
    ''' caller's BGRA buffer.
    ''' </summary>
    Protected Overrides Sub NDIlib_send_send_video_v2(instance As IntPtr, ByRef frame As NDIlib_video_frame_v2_t)
        If (IntPtr.Size = 8) Then
            X64.NDIlib_send_send_video_v2(instance, frame)
        Else
            X86.NDIlib_send_send_video_v2(instance, frame)
        End If
    End Sub
    Protected Overrides Sub NDIlib_send_send_audio_v2(instance As IntPtr, ByRef frame As NDIlib_audio_frame_v2_t)
        If (IntPtr.Size = 8) Then
            X64.NDIlib_send_send_audio_v2(instance, frame)
        Else
            X86.NDIlib_send_send_audio_v2(instance, frame)
        End If
    End Sub
    ''' <summary>
    ''' The base Connections passes a timeout of 0, so the count is read without waiting.
    ''' </summary>
    Protected Overrides Function NDIlib_send_get_no_connections(instance As IntPtr, timeoutMs As UInteger) As Integer
        If (IntPtr.Size = 8) Then
            Return X64.NDIlib_send_get_no_connections(instance, timeoutMs)
        End If
        Return X86.NDIlib_send_get_no_connections(instance, timeoutMs)
    End Function

End Class
