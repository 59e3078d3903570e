''' <summary>
''' Keeping the computer awake off Windows, through macOS's caffeinate.
''' </summary>
Friend Class CG

    ''' <summary>
    ''' caffeinate -i holds off idle sleep, and -w until this process exits.
    ''' </summary>
    Public Shared Sub PreventSleep()
        Dim psi As New ProcessStartInfo("caffeinate", "-i -w " & Process.GetCurrentProcess().Id.ToString())
        psi.UseShellExecute = False
        Process.Start(psi).Dispose()
    End Sub

End Class
