''' <summary>
''' The firewall check through the firewall stand-in (FirewallStandIn.dll beside the test
''' assembly, where CreateObject finds it).
''' </summary>
Public Class FirewallTests

    <Fact>
    Public Sub AddsTheRuleOnce()
        Dim file As String = IO.Path.GetTempFileName()
        Environment.SetEnvironmentVariable("FIREWALL_STANDIN_FILE", file)
        dortaTor.Firewall.CheckFirewall()
        dortaTor.Firewall.CheckFirewall()
        ' Under the test host the executable is the host's, and the title dortaTor's.
        Dim rule As String = String.Join(ControlChars.Tab, "dortaTor", System.Windows.Forms.Application.ExecutablePath, 1, 1, True, &H7FFFFFFF)
        Assert.Equal({rule}, IO.File.ReadAllLines(file))
        IO.File.Delete(file)
    End Sub

End Class
