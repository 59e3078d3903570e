''' <summary>
''' The firewall check through the firewall stand-in (FirewallStandIn.dll beside the test
''' assembly, where CreateObject finds it).
''' </summary>
Public Class FirewallTests

    <Fact>
    Public Sub AddsTheRuleOnce()
        Dim file As String = IO.Path.GetTempFileName()
        Dim saved As String = Environment.GetEnvironmentVariable("FIREWALL_STANDIN_FILE")
        Environment.SetEnvironmentVariable("FIREWALL_STANDIN_FILE", file)
        Try
            dortaTor.Firewall.CheckFirewall()
            dortaTor.Firewall.CheckFirewall()
            ' Under the test host the executable is the host's, and the title dortaTor's.
            Dim rule As String = String.Join(ControlChars.Tab, "dortaTor", System.Windows.Forms.Application.ExecutablePath, 1, 1, True, &H7FFFFFFF)
            Assert.Equal({rule}, IO.File.ReadAllLines(file))
        Finally
            Environment.SetEnvironmentVariable("FIREWALL_STANDIN_FILE", saved)
            IO.File.Delete(file)
        End Try
    End Sub

End Class
