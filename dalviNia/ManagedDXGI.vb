#Region "DXGI Enums"

''' <summary>
''' Flags indicating the method the raster uses to create an image on a surface.
''' </summary>
Public Enum DXGI_MODE_SCANLINE_ORDER
    ''' <summary>
    ''' Scanline order is unspecified.
    ''' </summary>
    DXGI_MODE_SCANLINE_ORDER_UNSPECIFIED = 0
    ''' <summary>
    ''' The image is drawn starting at the top line (line 0) and progressing to the bottom line.
    ''' </summary>
    DXGI_MODE_SCANLINE_ORDER_PROGRESSIVE = 1
    ''' <summary>
    ''' The image is first drawn at the upper field. The upper field consists of the odd lines in the frame (lines 1, 3, 5, and so on).
    ''' </summary>
    DXGI_MODE_SCANLINE_ORDER_UPPER_FIELD_FIRST = 2
    ''' <summary>
    ''' The image is first drawn at the lower field. The lower field consists of the even lines in the frame (lines 0, 2, 4, and so on).
    ''' </summary>
    DXGI_MODE_SCANLINE_ORDER_LOWER_FIELD_FIRST = 3
End Enum

''' <summary>
''' Specifies how an image is stretched to fit a given monitor's resolution.
''' </summary>
Public Enum DXGI_MODE_SCALING
    ''' <summary>
    ''' Unspecified scaling.
    ''' </summary>
    DXGI_MODE_SCALING_UNSPECIFIED = 0
    ''' <summary>
    ''' Specifies no scaling. The image is centered on the display. This flag is typically used for a fixed-dot-pitch display (such as an LED display).
    ''' </summary>
    DXGI_MODE_SCALING_CENTERED = 1
    ''' <summary>
    ''' Specifies stretched scaling.
    ''' </summary>
    DXGI_MODE_SCALING_STRETCHED = 2
End Enum

''' <summary>
''' Specifies how the display image is rotated.
''' </summary>
Public Enum DXGI_MODE_ROTATION
    ''' <summary>
    ''' Unspecified rotation.
    ''' </summary>
    DXGI_MODE_ROTATION_UNSPECIFIED = 0
    ''' <summary>
    ''' Specifies no rotation.
    ''' </summary>
    DXGI_MODE_ROTATION_IDENTITY = 1
    ''' <summary>
    ''' Specifies rotation by 90 degrees.
    ''' </summary>
    DXGI_MODE_ROTATION_ROTATE90 = 2
    ''' <summary>
    ''' Specifies rotation by 180 degrees.
    ''' </summary>
    DXGI_MODE_ROTATION_ROTATE180 = 3
    ''' <summary>
    ''' Specifies rotation by 270 degrees.
    ''' </summary>
    DXGI_MODE_ROTATION_ROTATE270 = 4
End Enum

''' <summary>
''' The library's own capture status, separate from the HRESULTs that the interop calls return. Only
''' Completed is zero, so comparing with zero tests for success.
''' </summary>
Public Enum DesktopCaptureResult
    Completed = 0
    RegionNotAvailable = 10
    RegionNotReady = 20
    [Error] = 100
End Enum

''' <summary>
''' Pixel formats. Only the desktop's own format is named: blue, green, red, alpha, 8 bits each,
''' which is the BGRA every capture here produces.
''' </summary>
Public Enum DXGI_FORMAT
    DXGI_FORMAT_B8G8R8A8_UNORM = 87
End Enum

''' <summary>
''' D3D11CreateDevice must be given DRIVER_TYPE_UNKNOWN when it is given an adapter.
''' </summary>
Public Enum D3D_DRIVER_TYPE
    D3D_DRIVER_TYPE_UNKNOWN = 0
End Enum

''' <summary>
''' A staging texture lives where the CPU can read it; the GPU can only copy into it.
''' </summary>
Public Enum D3D11_USAGE
    D3D11_USAGE_STAGING = 3
End Enum

''' <summary>
''' Bits for D3D11_TEXTURE2D_DESC.CPUAccessFlags.
''' </summary>
Public Enum D3D11_CPU_ACCESS_FLAG
    D3D11_CPU_ACCESS_READ = &H20000
End Enum

''' <summary>
''' How ID3D11DeviceContext.Map opens a resource.
''' </summary>
Public Enum D3D11_MAP
    D3D11_MAP_READ = 1
End Enum
#End Region

#Region "DXGI Structures"
''' <summary>
''' Marshaled field by field, so field order and types must match the native layout. The enum fields
''' are 4-byte Integers, like their native counterparts.
''' </summary>
Public Structure DXGI_MODE_DESC

    ''' <summary>
    ''' The width of the display mode.
    ''' </summary>
    Public Width As UInt32

    ''' <summary>
    ''' The height of the display mode.
    ''' </summary>
    Public Height As UInt32

    ''' <summary>
    ''' The refresh rate in hertz.
    ''' </summary>
    Public RefreshRate As DXGI_RATIONAL

    ''' <summary>
    ''' A DXGI_FORMAT-typed value for the display format.
    ''' </summary>
    Public Format As DXGI_FORMAT

    ''' <summary>
    ''' A DXGI_MODE_SCANLINE_ORDER-typed value that indicates the scan-line drawing mode.
    ''' </summary>
    Public ScanlineOrdering As DXGI_MODE_SCANLINE_ORDER

    ''' <summary>
    ''' A DXGI_MODE_SCALING-typed value that indicates the image scaling mode.
    ''' </summary>
    Public Scaling As DXGI_MODE_SCALING

End Structure

''' <summary>
''' Boolean marshals as a 4-byte Win32 BOOL by default, which matches the native field. Changing its
''' type or moving it shifts the layout.
''' </summary>
Public Structure DXGI_OUTDUPL_DESC

    ''' <summary>
    ''' A DXGI_MODE_DESC structure that describes the display mode.
    ''' </summary>
    Public ModeDesc As DXGI_MODE_DESC

    ''' <summary>
    ''' A DXGI_MODE_ROTATION-typed value that describes how images are rotated so that they appear correctly on a rotated monitor.
    ''' </summary>
    Public Rotation As DXGI_MODE_ROTATION

    ''' <summary>
    ''' A Boolean value that indicates whether the desktop image is in the system memory.
    ''' </summary>
    Public DesktopImageInSystemMemory As Boolean

End Structure

''' <summary>
''' Position must stay two 32-bit integers, X then Y, to match the native POINT. Visible is a 4-byte
''' BOOL.
''' </summary>
Public Structure DXGI_OUTDUPL_POINTER_POSITION

    ''' <summary>
    ''' A POINT structure that describes the cursor position.
    ''' </summary>
    Public Position As Point

    ''' <summary>
    ''' A Boolean value that specifies whether the cursor is visible.
    ''' </summary>
    Public Visible As Boolean

End Structure

''' <summary>
''' A Count of 1 with a Quality of 0 describes a surface without multisampling.
''' </summary>
Public Structure DXGI_SAMPLE_DESC

    ''' <summary>
    ''' The number of multisamples per pixel.
    ''' </summary>
    Public Count As UInt32

    ''' <summary>
    ''' The image quality level. The higher the quality, the lower the performance. The valid range is between zero and one less than the level returned by ID3D11Device::CheckMultisampleQualityLevels.
    ''' </summary>
    Public Quality As UInt32

End Structure

''' <summary>
''' The refresh rate is held as a fraction, for example 60/1 = 60 Hz or 60000/1001 ≈ 59.94 Hz. Check
''' that Denominator is nonzero before dividing.
''' </summary>
Public Structure DXGI_RATIONAL

    ''' <summary>
    ''' The numerator of the rational number.
    ''' </summary>
    Public Numerator As UInt32

    ''' <summary>
    ''' The denominator of the rational number.
    ''' </summary>
    Public Denominator As UInt32

End Structure

''' <summary>
''' Fields must keep the native order: Width, Height, Format, then SampleDesc.
''' </summary>
Public Structure DXGI_SURFACE_DESC

    ''' <summary>
    ''' Width of the surface.
    ''' </summary>
    Public Width As UInt32

    ''' <summary>
    ''' Height of the surface.
    ''' </summary>
    Public Height As UInt32

    ''' <summary>
    ''' DXGI_FORMAT-typed values for the format of the surface.
    ''' </summary>
    Public Format As DXGI_FORMAT

    ''' <summary>
    ''' DXGI_SAMPLE_DESC structure that describes multi-sampling parameters for the surface.
    ''' </summary>
    Public SampleDesc As DXGI_SAMPLE_DESC

End Structure

''' <summary>
''' Written by IDXGIAdapter.GetDesc. The description is a WCHAR[128], hence the Unicode character
''' set; the three memory sizes are SIZE_T, so their size follows the process's bitness.
''' </summary>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Unicode)>
Public Structure DXGI_ADAPTER_DESC
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)>
    Public Description As String
    Public VendorId As UInt32
    Public DeviceId As UInt32
    Public SubSysId As UInt32
    Public Revision As UInt32
    Public DedicatedVideoMemory As UIntPtr
    Public DedicatedSystemMemory As UIntPtr
    Public SharedSystemMemory As UIntPtr
    Public AdapterLuid As LUID
End Structure

''' <summary>
''' A locally unique identifier: the low 32 bits unsigned, the high 32 bits signed.
''' </summary>
Public Structure LUID
    Public LowPart As UInt32
    Public HighPart As Int32
End Structure

''' <summary>
''' Written by IDXGIOutput1.GetDesc. DeviceName is a WCHAR[32], AttachedToDesktop a 4-byte BOOL,
''' Monitor the HMONITOR.
''' </summary>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Unicode)>
Public Structure DXGI_OUTPUT_DESC
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=32)>
    Public DeviceName As String
    ''' <summary>
    ''' The output's place on the desktop, in desktop coordinates.
    ''' </summary>
    Public DesktopCoordinates As RECT
    Public AttachedToDesktop As Boolean
    Public Rotation As DXGI_MODE_ROTATION
    Public Monitor As IntPtr
End Structure

''' <summary>
''' The native RECT: edges, not a size. Right and Bottom are exclusive.
''' </summary>
Public Structure RECT
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
End Structure

''' <summary>
''' Written by IDXGIOutputDuplication.AcquireNextFrame. The two times are LARGE_INTEGERs; the BOOLs
''' are 4-byte Booleans.
''' </summary>
Public Structure DXGI_OUTDUPL_FRAME_INFO
    Public LastPresentTime As Int64
    Public LastMouseUpdateTime As Int64
    Public AccumulatedFrames As UInt32
    Public RectsCoalesced As Boolean
    Public ProtectedContentMaskedOut As Boolean
    Public PointerPosition As DXGI_OUTDUPL_POINTER_POSITION
    Public TotalMetadataBufferSize As UInt32
    Public PointerShapeBufferSize As UInt32
End Structure

''' <summary>
''' Describes a texture for ID3D11Device.CreateTexture2D. Usage, BindFlags, CPUAccessFlags and
''' MiscFlags follow SampleDesc, each 4 bytes.
''' </summary>
Public Structure D3D11_TEXTURE2D_DESC
    Public Width As UInt32
    Public Height As UInt32
    Public MipLevels As UInt32
    Public ArraySize As UInt32
    Public Format As DXGI_FORMAT
    Public SampleDesc As DXGI_SAMPLE_DESC
    Public Usage As D3D11_USAGE
    Public BindFlags As UInt32
    Public CPUAccessFlags As UInt32
    Public MiscFlags As UInt32
End Structure

''' <summary>
''' Written by ID3D11DeviceContext.Map: pData is the first row, RowPitch the bytes from one row to
''' the next (at least width times bytes per pixel, often more).
''' </summary>
Public Structure D3D11_MAPPED_SUBRESOURCE
    Public pData As IntPtr
    Public RowPitch As UInt32
    Public DepthPitch As UInt32
End Structure

''' <summary>
''' A box in a texture: right, bottom and back are exclusive, so a 2D box has front 0 and back 1.
''' </summary>
Public Structure D3D11_BOX
    Public left As UInt32
    Public top As UInt32
    Public front As UInt32
    Public right As UInt32
    Public bottom As UInt32
    Public back As UInt32
End Structure

#End Region

#Region "ID3D11Device"
''' <summary>
''' The GUID identifies the native device interface. Every method uses PreserveSig, so a failure
''' comes back as a negative HRESULT instead of an exception, and callers must check the returned
''' Integer.
''' </summary>
<Runtime.InteropServices.Guid("db6f6ddb-ac77-4e88-8253-819df9bbf140"), _
 Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface ID3D11Device

    ''' <summary>
    ''' Create a buffer (vertex buffer, index buffer, or shader-constant buffer).
    ''' </summary>
    ''' <returns>HRESULT</returns>
    <System.Runtime.InteropServices.PreserveSig()> _
    Function CreateBuffer() As Integer

    ''' <summary>
    ''' Create an array of 1D textures in memory.
    ''' </summary>
    <System.Runtime.InteropServices.PreserveSig()> _
    Function CreateTexture1D() As Integer

    ''' <summary>
    ''' Create an array of 2D textures.
    ''' </summary>
    ''' <param name="pDesc">[in] Pointer to a texture 2D description (see D3D11_TEXTURE2D_DESC).</param>
    ''' <param name="pInitialData">[in] Pointer to the initialization data (see D3D11_SUBRESOURCE_DATA); or null for no initialization data.</param>
    ''' <param name="ppTexture2D">[out, retval] Address of a pointer to the 2D texture created (see ID3D11Texture2D).</param>
    ''' <returns>HRESULT</returns>
    <System.Runtime.InteropServices.PreserveSig()> _
    Function CreateTexture2D(ByRef pDesc As D3D11_TEXTURE2D_DESC, pInitialData As IntPtr, ByRef ppTexture2D As ID3D11Texture2D) As Integer

    ''' <summary>
    ''' Null4 through Null25 only hold vtable slots. With InterfaceIsIUnknown, methods bind by
    ''' declaration order after the three IUnknown slots. Removing, adding or reordering any member
    ''' shifts OpenSharedResource onto a different native method.
    ''' </summary>
    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null4()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null5()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null6()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null7()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null8()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null9()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null10()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null11()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null12()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null13()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null14()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null15()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null16()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null17()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null18()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null19()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null20()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null21()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null22()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null23()

    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null24()

    ''' <summary>
    ''' This is the last filler, and OpenSharedResource must stay the 26th declared method. Its GUID
    ''' argument should be the ID3D11Texture2D interface ID, because the result is marshaled as that
    ''' type.
    ''' </summary>
    <System.Runtime.InteropServices.PreserveSig()> _
    Sub Null25()

    ''' <summary>
    ''' Access a shared resource.
    ''' </summary>
    ''' <param name="hResource">A handle to the resource to open.</param>
    ''' <param name="ReturnedInterface">The globally unique identifier (GUID) of the resource interface.</param>
    ''' <param name="ppResource">[out, retval] Address of a pointer to a resource interface.</param>
    ''' <returns>HRESULT</returns>
    <System.Runtime.InteropServices.PreserveSig()> _
    Function OpenSharedResource(hResource As IntPtr, ByRef ReturnedInterface As Guid, ByRef ppResource As ID3D11Texture2D) As Integer

End Interface
#End Region

#Region "DXGI Functions"
''' <summary>
''' dxgi.dll: the factory that lists adapters and outputs, and the HRESULT the capture tests for.
''' </summary>
Friend Class DXGI

    ''' <summary>
    ''' AcquireNextFrame: no new frame came within the timeout.
    ''' </summary>
    Public Const DXGI_ERROR_WAIT_TIMEOUT As Integer = &H887A0027

    ''' <summary>
    ''' riid must be IDXGIFactory1's GUID, the type ppFactory is marshaled as.
    ''' </summary>
    <Runtime.InteropServices.DllImport("dxgi.dll")>
    Public Shared Function CreateDXGIFactory1(ByRef riid As Guid, ByRef ppFactory As IDXGIFactory1) As Integer
    End Function

End Class

''' <summary>
''' d3d11.dll: a device on a given adapter, with its immediate context.
''' </summary>
Friend Class D3D11

    Public Const D3D11_SDK_VERSION As UInteger = 7

    ''' <summary>
    ''' With an adapter, DriverType must be UNKNOWN. No feature-level list (null, 0) asks for the
    ''' default levels; pFeatureLevel may be null.
    ''' </summary>
    <Runtime.InteropServices.DllImport("d3d11.dll")>
    Public Shared Function D3D11CreateDevice(pAdapter As IDXGIAdapter1, DriverType As D3D_DRIVER_TYPE, Software As IntPtr, Flags As UInteger, pFeatureLevels As IntPtr, FeatureLevels As UInteger, SDKVersion As UInteger, ByRef ppDevice As ID3D11Device, pFeatureLevel As IntPtr, ByRef ppImmediateContext As ID3D11DeviceContext) As Integer
    End Function

End Class
#End Region
