Public Class SmokeTests
    <Fact>
    Public Sub Runs()
        Assert.Equal(4, New dalviNia.OSXUtils().DestBytesPerPixel)
    End Sub
End Class
