Imports System.IO
Imports System.Runtime.InteropServices
Imports dalviNia

Public Class CaptureTests

    ''' <summary>
    ''' A watched display is grabbed, sent at its size, skipped while unchanged, and its sender goes
    ''' when the server stops while the receiver stays.
    ''' </summary>
    <Fact>
    Public Sub WatchedDisplayIsSentUntilStop()
        Dim dir As String = NewNdiDir()
        Dim receiver As String = Watch(dir, "Display1")
        Dim marker As New Form With {.BackColor = System.Drawing.Color.Red, .FormBorderStyle = FormBorderStyle.None,
            .StartPosition = FormStartPosition.Manual, .Bounds = New System.Drawing.Rectangle(40, 30, 64, 48)}
        marker.Show()
        Application.DoEvents()
        Dim server As New DesktopCaptureServer()
        server.Start()
        Dim videoTxt As String = Path.Combine(dir, "Display1", "video.txt")
        WaitFor(Function() File.Exists(videoTxt))
        Dim b As System.Drawing.Rectangle = Screen.PrimaryScreen.Bounds
        Assert.StartsWith(b.Width & " " & b.Height & " BGRA 30/1 frames=1 ", File.ReadAllText(videoTxt))
        Dim raw As Byte() = File.ReadAllBytes(Path.Combine(dir, "Display1", "video.raw"))
        Dim at As Integer = (50 * b.Width + 60) * 4
        Assert.Equal(New Byte() {0, 0, 255, 255}, raw.Skip(at).Take(4).ToArray())
        WaitFor(Function() server.Connections = 1)
        Assert.True(server.FPS >= 1)
        ' Unchanged frames are skipped: the server's once-a-second rebuild of its regions clears
        ' them, which sends about one frame a second, far below the 30 fps allowed.
        Threading.Thread.Sleep(2000)
        Assert.InRange(server.FPS, 0, 4)
        server.Stop()
        marker.Close()
        Assert.False(File.Exists(Path.Combine(dir, "Display1", "sender.txt")))
        Assert.True(File.Exists(receiver))
    End Sub

    ''' <summary>
    ''' Audio only gives one source with the audio and no video.
    ''' </summary>
    <Fact>
    Public Sub AudioOnlySourceCarriesAudioAndNoVideo()
        Dim dir As String = NewNdiDir()
        Watch(dir, "Display1")
        Dim server As New DesktopCaptureServer()
        Dim s As New DesktopSettingsBase With {.AudioOnly = True}
        server.Start()
        server.UpdateSettings(s)
        WaitFor(Function() File.Exists(Path.Combine(dir, "Display1", "audio.txt")))
        Assert.Equal("AudioOnly", server.CaptureProvider)
        Assert.StartsWith("48000 2 samples=", File.ReadAllText(Path.Combine(dir, "Display1", "audio.txt")))
        Assert.False(File.Exists(Path.Combine(dir, "Display1", "video.txt")))
        server.Stop()
    End Sub

    ''' <summary>
    ''' "none" chosen while nobody watches, so the audio thread is in its idle sleep, stops the old
    ''' device: a receiver that comes later gets no audio.
    ''' </summary>
    <Fact>
    Public Sub AudioDeviceChangedWhileUnwatchedLeavesNoOldCapture()
        Dim dir As String = NewNdiDir()
        Dim server As New DesktopCaptureServer()
        server.Start()
        Threading.Thread.Sleep(1300)
        server.UpdateSettings(New DesktopSettingsBase With {.AudioDevice = New NullAudioDevice().Name})
        Watch(dir, "Display1")
        Threading.Thread.Sleep(3000)
        Dim sent As Boolean = File.Exists(Path.Combine(dir, "Display1", "audio.txt"))
        server.Stop()
        Assert.False(sent)
    End Sub

    ''' <summary>
    ''' A 3x2 area inside rows of stride 16: CopyRGBA copies only when it differs from the previous
    ''' grab, and the clears zero the area and nothing past it.
    ''' </summary>
    <Fact>
    Public Sub PixelHelpersCompareCopyAndClearTheAreaOnly()
        Dim u As DesktopUtils = DesktopUtils.Create()
        Dim sz As New Size(3, 2)
        Dim src As IntPtr = Marshal.AllocHGlobal(32)
        Dim prev As IntPtr = Marshal.AllocHGlobal(32)
        Dim dst As IntPtr = Marshal.AllocHGlobal(24)
        Dim bytes(31) As Byte
        For n As Integer = 0 To 31
            bytes(n) = CByte(n + 1)
        Next
        Marshal.Copy(bytes, 0, src, 32)
        Marshal.Copy(bytes, 0, prev, 32)
        Assert.False(u.CopyRGBA(src, prev, 16, dst, 12, sz))
        Marshal.WriteByte(prev, 16 + 11, 0)
        Assert.True(u.CopyRGBA(src, prev, 16, dst, 12, sz))
        Dim copied(23) As Byte
        Marshal.Copy(dst, copied, 0, 24)
        Assert.Equal(bytes.Take(12).Concat(bytes.Skip(16).Take(12)), copied)
        Marshal.WriteByte(prev, 16 + 11, 28)
        Assert.False(u.CopyRGBA(src, prev, 16, dst, 12, sz))
        u.ClearRGBA(src, 16, sz)
        u.ClearDest(dst, 12, New Size(3, 1))
        Marshal.Copy(src, bytes, 0, 32)
        Assert.Equal(New Byte() {13, 14, 15, 16}, bytes.Skip(12).Take(4))
        Assert.Equal(0, bytes.Take(12).Concat(bytes.Skip(16).Take(12)).Max(Function(x) x))
        Assert.Equal(32, bytes(31))
        Marshal.Copy(dst, copied, 0, 24)
        Assert.Equal(0, copied.Take(12).Max(Function(x) x))
        Assert.Equal(17, copied(12))
    End Sub

End Class
