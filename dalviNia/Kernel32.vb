Imports System.Runtime.InteropServices
''' <summary>
''' The kernel32.dll calls HAL.LoadLibraries makes to find the native libraries of its bitness.
''' </summary>
Friend Class Kernel32

    ''' <summary>
    ''' Adds path to the folders searched for DLLs, so later DllImports of the NDI library find it.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function SetDllDirectory(path As String) As Boolean
    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Unicode)>
    Public Shared Function LoadLibrary(path As String) As IntPtr
    End Function

End Class
