''' <summary>
''' The update rules, through the update stand-in: each test writes the version file it serves
''' ($UPDATE_STANDIN_FILE), which Updates downloads over https through http_proxy.
''' </summary>
Public Class UpdatesTests

    Private Shared Function Serve(xml As String) As dortaTor.Updates
        IO.File.WriteAllText(Environment.GetEnvironmentVariable("UPDATE_STANDIN_FILE"), "<update>" & xml & "</update>")
        Return New dortaTor.Updates
    End Function

    <Fact>
    Public Sub NewerVersionIsAnUpdate()
        Dim u As dortaTor.Updates = Serve("<version>9.9.9.9</version><url>http://x/</url>")
        Assert.True(u.IsUpdateAvailable)
        Assert.Equal("Update Available 9.9.9.9", u.VersionString)
    End Sub

    <Fact>
    Public Sub SameVersionIsNoUpdate()
        Dim running As Version = GetType(dortaTor.Updates).Assembly.GetName().Version
        Assert.False(Serve("<version>" & running.ToString & "</version><url>http://x/</url>").IsUpdateAvailable)
    End Sub

    <Theory>
    <InlineData("<url>http://x/</url>")>
    <InlineData("<version>9.9.9.9</version>")>
    Public Sub MissingElementThrows(xml As String)
        ' Exactly Exception: a network failure (WebException) does not pass.
        Assert.Throws(Of Exception)(Sub() Serve(xml))
    End Sub

End Class
