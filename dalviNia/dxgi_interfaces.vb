' Declares managed views of DXGI and Direct3D 11 COM interfaces so the runtime can call them
' through their native vtables: a factory enumerates adapters, an adapter enumerates outputs, an
' output yields a duplication whose frames arrive as textures, and the device context copies and
' maps those textures. Each interface is IUnknown-based, so its declared members map, in order,
' onto the slots after QueryInterface, AddRef and Release. Parameterless placeholders keep later
' members at their native positions; they take none of the native arguments, so they must not be
' called. PreserveSig makes each Function hand back the raw HRESULT as an Integer instead of
' throwing, so callers test for zero or negative results. An out parameter typed as one of these
' interfaces makes the marshaler query that interface on the returned object.
Imports System.Runtime.InteropServices
''' <summary>
''' Carries the same seven members as IDXGIAdapter below, and only the GUID differs. Which of the
''' two a caller asks for therefore decides which interface is queried. The first four hold
''' IDXGIObject's slots.
''' </summary>
<Guid("29038f61-3839-4626-91fd-086879011a05"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDXGIAdapter1
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
    ''' <summary>
    ''' Output is a zero-based index, and a failing HRESULT once it passes the last output ends an
    ''' enumeration loop. Declaring ppOutput as IDXGIOutput1 makes the marshaler query that
    ''' interface on the returned output.
    ''' </summary>
    <PreserveSig> Function EnumOutputs(ByVal Output As UInteger, ByRef ppOutput As IDXGIOutput1) As Integer
    <PreserveSig> Function GetDesc(ByRef pDesc As DXGI_ADAPTER_DESC) As Integer
    <PreserveSig> Function CheckInterfaceSupport(ByRef InterfaceName As Guid, ByRef pUMDVersion As Long) As Integer
End Interface
''' <summary>
''' Holds only the four base slots that start every DXGI interface here; none of them carries its
''' native parameters.
''' </summary>
<Guid("aec22fb8-76f3-4639-9be0-28eb43a67a2e"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IDXGIObject
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
End Interface
<Guid("2411e7e1-12ac-4ccf-bd14-9798e8534dc0"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDXGIAdapter
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
    <PreserveSig> Function EnumOutputs(ByVal Output As UInteger, ByRef ppOutput As IDXGIOutput1) As Integer
    <PreserveSig> Function GetDesc(ByRef pDesc As DXGI_ADAPTER_DESC) As Integer
    <PreserveSig> Function CheckInterfaceSupport(ByRef InterfaceName As Guid, ByRef pUMDVersion As Long) As Integer
End Interface
''' <summary>
''' Has the same slot order as the first sixteen members of IDXGIOutput1, with some native
''' parameters written out. A call through either view reaches the same native function.
''' </summary>
<Guid("ae02eedb-c735-4690-8d52-5a8dc20213aa"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDXGIOutput
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
    <PreserveSig> Function GetDesc(ByRef pDesc As DXGI_OUTPUT_DESC) As Integer
    <PreserveSig> Function GetDisplayModeList() As Integer
    <PreserveSig> Function FindClosestMatchingMode(ByRef pModeToMatch As DXGI_MODE_DESC, ByRef pClosestMatch As DXGI_MODE_DESC, ByRef pConcernedDevice As IntPtr) As Integer
    <PreserveSig> Function WaitForVBlank() As Integer
    <PreserveSig> Function TakeOwnership(ByRef pDevice As IntPtr, ByVal Exclusive As Boolean) As Integer
    <PreserveSig> Function ReleaseOwnership() As Integer
    <PreserveSig> Function GetGammaControlCapabilities() As Integer
    <PreserveSig> Function SetGammaControl() As Integer
    <PreserveSig> Function GetGammaControl() As Integer
    <PreserveSig> Function SetDisplaySurface() As Integer
    <PreserveSig> Function GetDisplaySurfaceData() As Integer
    <PreserveSig> Function GetFrameStatistics() As Integer
End Interface
''' <summary>
''' Declared whole, not inherited: the four IDXGIObject slots, the twelve IDXGIOutput slots in
''' native order (GetDisplayModeList and GetDisplaySurfaceData included), then IDXGIOutput1's four.
''' Only GetDesc and DuplicateOutput are called.
''' </summary>
<Guid("00cddea8-939b-4b83-a340-a685226666cc"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDXGIOutput1
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
    ''' <summary>
    ''' Fills the caller's DXGI_OUTPUT_DESC in place; read the structure only after a zero result.
    ''' </summary>
    <PreserveSig> Function GetDesc(ByRef pDesc As DXGI_OUTPUT_DESC) As Integer
    <PreserveSig> Function GetDisplayModeList() As Integer
    <PreserveSig> Function FindClosestMatchingMode() As Integer
    <PreserveSig> Function WaitForVBlank() As Integer
    <PreserveSig> Function TakeOwnership() As Integer
    ''' <summary>
    ''' Declared as a Sub because the native method returns no value.
    ''' </summary>
    <PreserveSig> Sub ReleaseOwnership()
    <PreserveSig> Function GetGammaControlCapabilities() As Integer
    <PreserveSig> Function SetGammaControl() As Integer
    <PreserveSig> Function GetGammaControl() As Integer
    <PreserveSig> Function SetDisplaySurface() As Integer
    <PreserveSig> Function GetDisplaySurfaceData() As Integer
    <PreserveSig> Function GetFrameStatistics() As Integer
    ''' <summary>
    ''' These three are IDXGIOutput1's own additions, and holding their slots puts DuplicateOutput
    ''' right after them.
    ''' </summary>
    <PreserveSig> Function GetDisplayModeList1() As Integer
    <PreserveSig> Function FindClosestMatchingMode1() As Integer
    <PreserveSig> Function GetDisplaySurfaceData1() As Integer
    ''' <summary>
    ''' pDevice must be a device created on this output's adapter. Fails while this process already
    ''' duplicates the output, so the old duplication is released before a new one is asked for.
    ''' </summary>
    <PreserveSig> Function DuplicateOutput(ByVal pDevice As ID3D11Device, ByRef ppOutputDuplication As IDXGIOutputDuplication) As Integer
End Interface
''' <summary>
''' The four IDXGIObject slots, then the duplication's eight in native order.
''' </summary>
<Guid("191cfac3-a341-470d-b26e-a864f428319c"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDXGIOutputDuplication
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
    ''' <summary>
    ''' Declared as a Sub to match the native method, which returns nothing; here it only holds the
    ''' slot before AcquireNextFrame.
    ''' </summary>
    <PreserveSig> Sub GetDesc()
    ''' <summary>
    ''' The desktop image comes back as an IDXGIResource; declaring it as ID3D11Texture2D makes the
    ''' marshaler query that interface, which the desktop surface has. Each acquired frame needs
    ''' ReleaseFrame before the next AcquireNextFrame.
    ''' </summary>
    <PreserveSig> Function AcquireNextFrame(ByVal TimeoutInMilliseconds As UInteger, ByRef pFrameInfo As DXGI_OUTDUPL_FRAME_INFO, ByRef ppDesktopResource As ID3D11Texture2D) As Integer
    ''' <summary>
    ''' GetFrameDirtyRects through UnMapDesktopSurface hold five slots, so ReleaseFrame lands in the
    ''' eighth and last duplication slot.
    ''' </summary>
    <PreserveSig> Function GetFrameDirtyRects() As Integer
    <PreserveSig> Function GetFrameMoveRects() As Integer
    <PreserveSig> Function GetFramePointerShape() As Integer
    <PreserveSig> Function MapDesktopSurface() As Integer
    <PreserveSig> Function UnMapDesktopSurface() As Integer
    ''' <summary>
    ''' Call this only after an AcquireNextFrame that succeeded. A timed-out acquire leaves no frame
    ''' to release, so releasing then is an invalid call.
    ''' </summary>
    <PreserveSig> Function ReleaseFrame() As Integer
End Interface
''' <summary>
''' Adds EnumAdapters1 and IsCurrent after IDXGIFactory's nine slots, which are repeated here in
''' native order.
''' </summary>
<Guid("770aae78-f26f-4dba-a829-253c83d1b387"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDXGIFactory1
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
    <PreserveSig> Function EnumAdapters(ByVal Adapter As UInteger, ByRef ppAdapter As IDXGIAdapter) As Integer
    <PreserveSig> Function MakeWindowAssociation(ByVal WindowHandle As IntPtr, ByVal Flags As UInteger) As Integer
    <PreserveSig> Function GetWindowAssociation(ByRef pWindowHandle As IntPtr) As Integer
    <PreserveSig> Function CreateSwapChain() As Integer
    <PreserveSig> Function CreateSoftwareAdapter(ByVal [Module] As IntPtr, ByRef ppAdapter As IDXGIAdapter) As Integer
    ''' <summary>
    ''' Adapter is a zero-based index. Once it passes the last adapter, the call returns a failing
    ''' HRESULT, which ends an enumeration loop. Example: with two adapters, indices 0 and 1 succeed
    ''' and 2 fails.
    ''' </summary>
    <PreserveSig> Function EnumAdapters1(ByVal Adapter As UInteger, ByRef ppAdapter As IDXGIAdapter1) As Integer
    ''' <summary>
    ''' A Boolean return marshals by default as a 4-byte BOOL, which matches the native method.
    ''' False means the set of adapters has changed and a new factory is needed to see the change.
    ''' </summary>
    <PreserveSig> Function IsCurrent() As Boolean
End Interface
''' <summary>
''' Base factory view; EnumAdapters here returns IDXGIAdapter rather than IDXGIAdapter1.
''' </summary>
<Guid("7b7166ec-21c7-44ae-b21a-c9ae321ae369"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDXGIFactory
    <PreserveSig> Function SetPrivateData() As Integer
    <PreserveSig> Function SetPrivateDataInterface() As Integer
    <PreserveSig> Function GetPrivateData() As Integer
    <PreserveSig> Function GetParent() As Integer
    <PreserveSig> Function EnumAdapters(ByVal Adapter As UInteger, ByRef ppAdapter As IDXGIAdapter) As Integer
    <PreserveSig> Function MakeWindowAssociation(ByVal WindowHandle As IntPtr, ByVal Flags As UInteger) As Integer
    <PreserveSig> Function GetWindowAssociation(ByRef pWindowHandle As IntPtr) As Integer
    <PreserveSig> Function CreateSwapChain() As Integer
    <PreserveSig> Function CreateSoftwareAdapter(ByVal [Module] As IntPtr, ByRef ppAdapter As IDXGIAdapter) As Integer
End Interface
''' <summary>
''' Null1 to Null7 hold the seven slots that ID3D11DeviceChild and ID3D11Resource place before
''' GetDesc. After IUnknown's three, that puts GetDesc at zero-based slot 10. Desktop frames and any
''' copy targets all pass through this view.
''' </summary>
<Guid("6f15aaf2-d208-4e89-9ab4-489535d34f9c"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface ID3D11Texture2D  
    <PreserveSig> Sub Null1()
    <PreserveSig> Sub Null2()
    <PreserveSig> Sub Null3()
    <PreserveSig> Sub Null4()
    <PreserveSig> Sub Null5()
    <PreserveSig> Sub Null6()
    <PreserveSig> Sub Null7()
    ''' <summary>
    ''' CopyResource needs a second texture of the same size and format, and this description is
    ''' what a copy target must match.
    ''' </summary>
    <PreserveSig> Function GetDesc(ByRef pDesc As D3D11_TEXTURE2D_DESC) As Integer
End Interface
''' <summary>
''' Only Map, Unmap, CopySubresourceRegion, CopyResource, UpdateSubresource and Flush carry their
''' native signatures. Adding, removing or reordering any declaration shifts every later slot, so
''' calls would reach different native functions.
''' </summary>
<Guid("c0bfa96c-e089-44fb-8eaf-26f8796190da"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface ID3D11DeviceContext
    <PreserveSig> Function D1() As Integer
    <PreserveSig> Function D2() As Integer
    <PreserveSig> Function D3() As Integer
    <PreserveSig> Function D4() As Integer
    <PreserveSig> Function C1() As Integer
    <PreserveSig> Function C2() As Integer
    <PreserveSig> Function C3() As Integer
    <PreserveSig> Function C4() As Integer
    <PreserveSig> Function C5() As Integer
    <PreserveSig> Function C6() As Integer
    <PreserveSig> Function C7() As Integer
    ''' <summary>
    ''' D1 to D4 and C1 to C7 fill eleven slots, so after IUnknown's three, Map lands at zero-based
    ''' slot 14. Reading through Map needs a texture created with CPU read access. The returned
    ''' D3D11_MAPPED_SUBRESOURCE gives a pointer and a row pitch that can exceed width times bytes
    ''' per pixel, so rows are stepped by the pitch.
    ''' </summary>
    <PreserveSig> Function Map(ByVal pResource As ID3D11Texture2D, ByVal Subresource As UInteger, ByVal MapType As D3D11_MAP, ByVal MapFlags As UInteger, ByRef pMappedResource As D3D11_MAPPED_SUBRESOURCE) As Integer
    ''' <summary>
    ''' Each successful Map needs an Unmap with the same resource and subresource before the GPU
    ''' uses that texture again.
    ''' </summary>
    <PreserveSig> Function Unmap(ByVal pResource As ID3D11Texture2D, ByVal Subresource As UInteger) As Integer
    <PreserveSig> Function C10() As Integer
    <PreserveSig> Function C11() As Integer
    <PreserveSig> Function C12() As Integer
    <PreserveSig> Function C13() As Integer
    <PreserveSig> Function C14() As Integer
    <PreserveSig> Function C15() As Integer
    <PreserveSig> Function C16() As Integer
    <PreserveSig> Function C17() As Integer
    <PreserveSig> Function C18() As Integer
    <PreserveSig> Function C19() As Integer
    <PreserveSig> Function C20() As Integer
    <PreserveSig> Function C21() As Integer
    <PreserveSig> Function C22() As Integer
    <PreserveSig> Function C23() As Integer
    <PreserveSig> Function C24() As Integer
    <PreserveSig> Function C25() As Integer
    <PreserveSig> Function C26() As Integer
    <PreserveSig> Function C27() As Integer
    <PreserveSig> Function C28() As Integer
    <PreserveSig> Function C29() As Integer
    <PreserveSig> Function C30() As Integer
    <PreserveSig> Function C31() As Integer
    <PreserveSig> Function C32() As Integer
    <PreserveSig> Function C33() As Integer
    <PreserveSig> Function C34() As Integer
    <PreserveSig> Function C35() As Integer
    <PreserveSig> Function C36() As Integer
    <PreserveSig> Function C37() As Integer
    <PreserveSig> Function C38() As Integer
    <PreserveSig> Function C39() As Integer
    ''' <summary>
    ''' pSrcBox is ByRef, so a box must always be passed, and its right, bottom and back edges are
    ''' exclusive. Example: left 100, right 300, top 0, bottom 50, front 0, back 1 copies a 200 by
    ''' 50 region to DstX, DstY.
    ''' </summary>
    <PreserveSig> Sub CopySubresourceRegion(ByVal pDstResource As ID3D11Texture2D, ByVal DstSubresource As UInteger, ByVal DstX As UInteger, ByVal DstY As UInteger, ByVal DstZ As UInteger, ByVal pSrcResource As ID3D11Texture2D, ByVal SrcSubresource As UInteger, ByRef pSrcBox As D3D11_BOX)
    ''' <summary>
    ''' Both textures need the same dimensions and compatible formats. The copy is queued on the
    ''' context and may not be finished when the call returns.
    ''' </summary>
    <PreserveSig> Sub CopyResource(ByVal pDstResource As ID3D11Texture2D, ByVal pSrcResource As ID3D11Texture2D)
    ''' <summary>
    ''' pDstBox is ByRef as well, so a box is always given. SrcRowPitch is the byte stride between
    ''' source rows; for example, 1920 pixels at 4 bytes each gives 7680. SrcDepthPitch has no
    ''' effect on a 2D texture.
    ''' </summary>
    <PreserveSig> Sub UpdateSubresource(ByVal pDstResource As ID3D11Texture2D, ByVal DstSubresource As UInteger, ByRef pDstBox As D3D11_BOX, ByVal pSrcData As IntPtr, ByVal SrcRowPitch As UInteger, ByVal SrcDepthPitch As UInteger)
    ''' <summary>
    ''' Sub46 to Sub107 hold the sixty-two slots between UpdateSubresource and Flush.
    ''' </summary>
    <PreserveSig> Sub Sub46()
    <PreserveSig> Sub Sub47()
    <PreserveSig> Sub Sub48()
    <PreserveSig> Sub Sub49()
    <PreserveSig> Sub Sub50()
    <PreserveSig> Sub Sub51()
    <PreserveSig> Sub Sub52()
    <PreserveSig> Sub Sub53()
    <PreserveSig> Sub Sub54()
    <PreserveSig> Sub Sub55()
    <PreserveSig> Sub Sub56()
    <PreserveSig> Sub Sub57()
    <PreserveSig> Sub Sub58()
    <PreserveSig> Sub Sub59()
    <PreserveSig> Sub Sub60()
    <PreserveSig> Sub Sub61()
    <PreserveSig> Sub Sub62()
    <PreserveSig> Sub Sub63()
    <PreserveSig> Sub Sub64()
    <PreserveSig> Sub Sub65()
    <PreserveSig> Sub Sub66()
    <PreserveSig> Sub Sub67()
    <PreserveSig> Sub Sub68()
    <PreserveSig> Sub Sub69()
    <PreserveSig> Sub Sub70()
    <PreserveSig> Sub Sub71()
    <PreserveSig> Sub Sub72()
    <PreserveSig> Sub Sub73()
    <PreserveSig> Sub Sub74()
    <PreserveSig> Sub Sub75()
    <PreserveSig> Sub Sub76()
    <PreserveSig> Sub Sub77()
    <PreserveSig> Sub Sub78()
    <PreserveSig> Sub Sub79()
    <PreserveSig> Sub Sub80()
    <PreserveSig> Sub Sub81()
    <PreserveSig> Sub Sub82()
    <PreserveSig> Sub Sub83()
    <PreserveSig> Sub Sub84()
    <PreserveSig> Sub Sub85()
    <PreserveSig> Sub Sub86()
    <PreserveSig> Sub Sub87()
    <PreserveSig> Sub Sub88()
    <PreserveSig> Sub Sub89()
    <PreserveSig> Sub Sub90()
    <PreserveSig> Sub Sub91()
    <PreserveSig> Sub Sub92()
    <PreserveSig> Sub Sub93()
    <PreserveSig> Sub Sub94()
    <PreserveSig> Sub Sub95()
    <PreserveSig> Sub Sub96()
    <PreserveSig> Sub Sub97()
    <PreserveSig> Sub Sub98()
    <PreserveSig> Sub Sub99()
    <PreserveSig> Sub Sub100()
    <PreserveSig> Sub Sub101()
    <PreserveSig> Sub Sub102()
    <PreserveSig> Sub Sub103()
    <PreserveSig> Sub Sub104()
    <PreserveSig> Sub Sub105()
    <PreserveSig> Sub Sub106()
    <PreserveSig> Sub Sub107()
    ''' <summary>
    ''' Submits queued commands to the GPU without waiting for them to finish. It is the last slot
    ''' declared, so no later context method is reachable through this view.
    ''' </summary>
    <PreserveSig> Sub Flush()
End Interface
