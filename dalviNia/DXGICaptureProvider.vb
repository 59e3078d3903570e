Imports System.Runtime.InteropServices
''' <summary>
''' Capture on Windows 8.1 and later through DXGI desktop duplication. The displays are the outputs
''' attached to the desktop; each is grabbed on a Direct3D 11 device of its own adapter, copied into
''' a staging texture and read row by row. The window list is the GDI provider's.
''' </summary>
Public Class DXGICaptureProvider
    Inherits DesktopProviderBase

    Private m_Factory As IDXGIFactory1

    ''' <summary>
    ''' Throws where duplication can't be had (no DXGI factory, no output on the desktop, or the
    ''' first output refusing to be duplicated), so HAL falls back to GDI. Nothing here depends on
    ''' gpu.
    ''' </summary>
    Public Sub New(gpu As Boolean)
        Dim hr As Integer = DXGI.CreateDXGIFactory1(GetType(IDXGIFactory1).GUID, m_Factory)
        If (hr < 0) Then
            Throw New HALException("CreateDXGIFactory1 failed: 0x" + hr.ToString("X8"))
        End If
        Dim displays As DesktopDisplay() = GetDisplays()
        If (displays.Length = 0) Then
            Throw New HALException("No DXGI output is attached to the desktop")
        End If
        Dim test As New DXGICapture(displays(0), Nothing)
        Dim invalid As Boolean = test.IsInvalid()
        test.Dispose()
        If (invalid) Then
            Throw New HALException("Desktop duplication is not available")
        End If
    End Sub

    ''' <summary>
    ''' Every output of every adapter that is attached to the desktop, numbered in that order. Each
    ''' enumeration ends at the first index that fails: DXGI_ERROR_NOT_FOUND past the last one.
    ''' </summary>
    Public Overrides Function GetDisplays() As DesktopDisplay()
        Dim displays As New List(Of DesktopDisplay)
        Dim a As UInteger = 0
        Do
            Dim adapter As IDXGIAdapter1 = Nothing
            If (m_Factory.EnumAdapters1(a, adapter) < 0) Then
                Exit Do
            End If
            Dim o As UInteger = 0
            Do
                Dim output As IDXGIOutput1 = Nothing
                If (adapter.EnumOutputs(o, output) < 0) Then
                    Exit Do
                End If
                Dim desc As New DXGI_OUTPUT_DESC()
                output.GetDesc(desc)
                If (desc.AttachedToDesktop) Then
                    displays.Add(New DXGIDisplay(displays.Count, adapter, output))
                End If
                o += 1
            Loop
            a += 1
        Loop
        Return displays.ToArray()
    End Function

    Public Overrides Function GetWindows() As DesktopWindow()
        Return Win32Window.GetWindows()
    End Function

    Public Overrides Function Create(d As DesktopDisplay, s As DesktopSettingsBase) As DesktopCaptureBase
        Return New DXGICapture(d, s)
    End Function

    ''' <summary>
    ''' An output and the adapter it hangs on, which its capture's device must be created on.
    ''' </summary>
    Private Class DXGIDisplay
        Inherits DesktopDisplay

        Public Adapter As IDXGIAdapter1
        Public Output As IDXGIOutput1

        Public Sub New(index As Integer, a As IDXGIAdapter1, o As IDXGIOutput1)
            MyBase.New(index)
            Adapter = a
            Output = o
        End Sub

        ''' <summary>
        ''' Read from the output at each call: its desktop coordinates, turned into a size.
        ''' </summary>
        Public Overrides Function GetRectangle() As Rectangle
            Dim desc As New DXGI_OUTPUT_DESC()
            Output.GetDesc(desc)
            Dim r As RECT = desc.DesktopCoordinates
            Return New Rectangle(r.Left, r.Top, r.Right - r.Left, r.Bottom - r.Top)
        End Function
    End Class

    ''' <summary>
    ''' One duplication of one output. It is invalid once it has no duplication: when the device or
    ''' the duplication could not be made (the secure desktop, for example), or when it was lost.
    ''' The server then creates a new one.
    ''' </summary>
    Private Class DXGICapture
        Inherits DesktopCaptureBase

        Private m_Display As DXGIDisplay
        ''' <summary>
        ''' Read at each grab: the server changes ShowCursor on this object without a restart.
        ''' </summary>
        Private m_Settings As DesktopSettingsBase
        Private m_Device As ID3D11Device
        Private m_Context As ID3D11DeviceContext
        Private m_Duplication As IDXGIOutputDuplication
        ''' <summary>
        ''' CPU-readable copy of the grabbed area, m_StagingSize pixels.
        ''' </summary>
        Private m_Staging As ID3D11Texture2D
        Private m_StagingSize As Size

        Public Sub New(d As DXGIDisplay, s As DesktopSettingsBase)
            m_Display = d
            m_Settings = s
            Dim hr As Integer = D3D11.D3D11CreateDevice(d.Adapter, D3D_DRIVER_TYPE.D3D_DRIVER_TYPE_UNKNOWN, IntPtr.Zero, 0, IntPtr.Zero, 0, D3D11.D3D11_SDK_VERSION, m_Device, IntPtr.Zero, m_Context)
            If (hr >= 0) Then
                hr = d.Output.DuplicateOutput(m_Device, m_Duplication)
            End If
            If (hr < 0) Then
                Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Waits up to 10 ms for a new desktop frame (RegionNotReady when none came), copies rect
        ''' out of it on the GPU, then reads the copy into data.
        ''' </summary>
        Public Overrides Function Capture(data As DesktopCaptureData, rect As Rectangle) As DesktopCaptureResult
            If (m_Duplication Is Nothing) Then
                Return DesktopCaptureResult.Error
            End If
            If (rect.Size <> m_StagingSize) Then
                Release(m_Staging)
                Dim desc As New D3D11_TEXTURE2D_DESC()
                desc.Width = rect.Width
                desc.Height = rect.Height
                desc.MipLevels = 1
                desc.ArraySize = 1
                desc.Format = DXGI_FORMAT.DXGI_FORMAT_B8G8R8A8_UNORM
                desc.SampleDesc.Count = 1
                desc.Usage = D3D11_USAGE.D3D11_USAGE_STAGING
                desc.CPUAccessFlags = D3D11_CPU_ACCESS_FLAG.D3D11_CPU_ACCESS_READ
                If (m_Device.CreateTexture2D(desc, IntPtr.Zero, m_Staging) < 0) Then
                    Return Lost()
                End If
                m_StagingSize = rect.Size
            End If

            Dim info As New DXGI_OUTDUPL_FRAME_INFO()
            Dim frame As ID3D11Texture2D = Nothing
            Dim hr As Integer = m_Duplication.AcquireNextFrame(10, info, frame)
            If (hr = DXGI.DXGI_ERROR_WAIT_TIMEOUT) Then
                Return DesktopCaptureResult.RegionNotReady
            ElseIf (hr < 0) Then
                ' DXGI_ERROR_ACCESS_LOST: a desktop switch, a mode change or a full-screen program.
                Return Lost()
            End If
            Dim box As New D3D11_BOX()
            box.left = rect.Left
            box.top = rect.Top
            box.right = rect.Right
            box.bottom = rect.Bottom
            box.back = 1
            m_Context.CopySubresourceRegion(m_Staging, 0, 0, 0, 0, frame, 0, box)
            Marshal.ReleaseComObject(frame)
            m_Duplication.ReleaseFrame()

            ' Map waits for the copy to finish on the GPU.
            Dim mapped As New D3D11_MAPPED_SUBRESOURCE()
            If (m_Context.Map(m_Staging, 0, D3D11_MAP.D3D11_MAP_READ, 0, mapped) < 0) Then
                Return Lost()
            End If
            data.NextFrame(rect.Size)
            data.CopyRows(mapped.pData, CInt(mapped.RowPitch))
            m_Context.Unmap(m_Staging, 0)

            If (m_Settings.ShowCursor) Then
                Dim d As Rectangle = m_Display.GetRectangle()
                Using bmp As New System.Drawing.Bitmap(rect.Width, rect.Height, data.Stride, System.Drawing.Imaging.PixelFormat.Format32bppArgb, data.Data),
                      g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                    OSXCaptureProvider.DrawCursor(g, d.X + rect.X, d.Y + rect.Y)
                End Using
            End If
            Return DesktopCaptureResult.Completed
        End Function

        ''' <summary>
        ''' Releases everything at once, so a new capture can duplicate the output again (the
        ''' process may hold only one duplication of it), and IsInvalid turns True.
        ''' </summary>
        Private Function Lost() As DesktopCaptureResult
            Dispose()
            Return DesktopCaptureResult.Error
        End Function

        Public Overrides Function IsInvalid() As Boolean
            Return (m_Duplication Is Nothing)
        End Function

        Public Overrides Sub Dispose()
            Release(m_Staging)
            Release(m_Duplication)
            Release(m_Context)
            Release(m_Device)
        End Sub

        Private Shared Sub Release(Of T As Class)(ByRef o As T)
            If (o IsNot Nothing) Then
                Marshal.ReleaseComObject(o)
                o = Nothing
            End If
        End Sub
    End Class

End Class
