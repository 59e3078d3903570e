Imports System.IO
' The tests share process-wide state (environment, screen, the NDI stand-in's folder), so they run
' one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the capture tests share: a fresh NDI stand-in folder and waiting for a condition.
''' </summary>
Friend Module TestEnv

    ''' <summary>
    ''' Points the NDI stand-in at a new empty folder and returns it.
    ''' </summary>
    Function NewNdiDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ndi-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("NDI_STANDIN_DIR", dir)
        Return dir
    End Function

    ''' <summary>
    ''' Puts a receiver on the source, as a watching NDI receiver would.
    ''' </summary>
    Function Watch(dir As String, source As String) As String
        Dim receivers As String = Path.Combine(dir, source, "receivers")
        Directory.CreateDirectory(receivers)
        Dim f As String = Path.Combine(receivers, "test")
        File.WriteAllText(f, "")
        Return f
    End Function

    Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If (DateTime.Now > limit) Then
                Throw New TimeoutException()
            End If
            Threading.Thread.Sleep(50)
        End While
    End Sub

End Module
