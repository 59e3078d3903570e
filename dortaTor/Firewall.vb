''' <summary>
''' Makes sure Windows Firewall lets receivers reach this program: when no inbound allow rule
''' exists for its executable, one is added. Without Windows Firewall (CreateObject fails), or
''' where it may not be changed (adding a rule needs administrator rights), nothing is done.
''' </summary>
Friend Class Firewall

    Private Const NET_FW_RULE_DIR_IN As Integer = 1
    Private Const NET_FW_ACTION_ALLOW As Integer = 1
    Private Const NET_FW_PROFILE2_ALL As Integer = &H7FFFFFFF

    Public Shared Sub CheckFirewall()
        Try
            Dim policy As Object = CreateObject("HNetCfg.FwPolicy2")
            Dim exePath As String = Application.ExecutablePath
            For Each rule As Object In policy.Rules
                If (String.Equals(rule.ApplicationName, exePath, StringComparison.OrdinalIgnoreCase) AndAlso
                    rule.Direction = NET_FW_RULE_DIR_IN AndAlso rule.Action = NET_FW_ACTION_ALLOW) Then
                    Return
                End If
            Next

            Dim newRule As Object = CreateObject("HNetCfg.FWRule")
            newRule.Name = My.Application.Info.Title
            newRule.ApplicationName = exePath
            newRule.Direction = NET_FW_RULE_DIR_IN
            newRule.Action = NET_FW_ACTION_ALLOW
            newRule.Enabled = True
            newRule.Profiles = NET_FW_PROFILE2_ALL
            policy.Rules.Add(newRule)
        Catch ex As Exception
        End Try
    End Sub

End Class
