''' <summary>
''' The platform families HAL tells apart: Windows is 6.3 (8.1) or later, WindowsLegacy earlier
''' Windows, and OSX every other platform.
''' </summary>
Public Enum OperatingSystemType
    Windows
    WindowsLegacy
    OSX
End Enum
