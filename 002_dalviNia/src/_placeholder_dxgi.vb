' TEMPORARY: the DXGI helper replaces these and deletes this file.
Public Enum DXGI_FORMAT
    DXGI_FORMAT_UNKNOWN = 0
End Enum
Public Structure DXGI_ADAPTER_DESC
End Structure
Public Structure DXGI_OUTPUT_DESC
End Structure
Public Interface IDXGIOutput1
End Interface
Public Structure D3D11_TEXTURE2D_DESC
End Structure
Public Enum D3D11_MAP
    D3D11_MAP_READ = 1
End Enum
Public Structure D3D11_MAPPED_SUBRESOURCE
End Structure
Public Structure D3D11_BOX
End Structure
Public Class DXGICaptureProvider
    Inherits OSXCaptureProvider
    Public Sub New(gpu As Boolean)
    End Sub
End Class
