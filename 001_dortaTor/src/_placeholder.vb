' TEMPORARY: replaced by the real Firewall and frmLog.
Friend Class Firewall
    Public Shared Sub CheckFirewall()
    End Sub
End Class
Friend Class frmLog
    Inherits Form
    Public txtLog As New TextBox
End Class
