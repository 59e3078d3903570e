' A stand-in for Windows Firewall's COM API (HNetCfg.FwPolicy2, HNetCfg.FWRule), not the real
' thing: it keeps rules in a text file ($FIREWALL_STANDIN_FILE, default /tmp/firewall-rules.txt,
' one rule a line: Name, ApplicationName, Direction, Action, Enabled, Profiles, tab-separated)
' and has only the members Firewall.CheckFirewall calls. Mono's CreateObject finds its classes
' by ProgId when this .dll sits beside the calling program.

''' <summary>
''' The firewall policy: only its rule collection.
''' </summary>
<System.Runtime.InteropServices.ProgId("HNetCfg.FwPolicy2")>
Public Class FwPolicy2

    Public ReadOnly Property Rules As FwRules
        Get
            Return New FwRules
        End Get
    End Property

End Class

''' <summary>
''' One firewall rule: the properties the program reads and sets.
''' </summary>
<System.Runtime.InteropServices.ProgId("HNetCfg.FWRule")>
Public Class FWRule
    Public Property Name As String
    Public Property ApplicationName As String
    Public Property Direction As Integer
    Public Property Action As Integer
    Public Property Enabled As Boolean
    Public Property Profiles As Integer
End Class

''' <summary>
''' The rules file: enumerating reads it, Add appends a line to it.
''' </summary>
Public Class FwRules
    Implements IEnumerable

    Private Shared ReadOnly Property FilePath As String
        Get
            Dim path As String = Environment.GetEnvironmentVariable("FIREWALL_STANDIN_FILE")
            If (String.IsNullOrEmpty(path)) Then path = "/tmp/firewall-rules.txt"
            Return path
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim list As New List(Of FWRule)
        If (IO.File.Exists(FilePath)) Then
            For Each line As String In IO.File.ReadAllLines(FilePath)
                Dim f() As String = line.Split(ControlChars.Tab)
                If (f.Length = 6) Then
                    list.Add(New FWRule With {.Name = f(0), .ApplicationName = f(1), .Direction = CInt(f(2)),
                                              .Action = CInt(f(3)), .Enabled = CBool(f(4)), .Profiles = CInt(f(5))})
                End If
            Next
        End If
        Return list.GetEnumerator()
    End Function

    Public Sub Add(rule As FWRule)
        IO.File.AppendAllText(FilePath, String.Join(ControlChars.Tab, rule.Name, rule.ApplicationName, rule.Direction,
                                                    rule.Action, rule.Enabled, rule.Profiles) & ControlChars.Lf)
    End Sub

End Class
