Imports dalviNia

Public Class AudioTests

    ''' <summary>
    ''' A tone played into the loopback sink comes back through the provider as planar 48 kHz
    ''' stereo floats.
    ''' </summary>
    <Fact>
    Public Sub LoopbackCaptureGivesThePlayedTone()
        Dim p As AudioProviderBase = AudioProviderBase.Create()
        Assert.Contains("Loopback", p.GetDevices().Select(Function(d) d.Name))
        Dim c As AudioCaptureBase = p.Create(New AudioDevice("Loopback"))
        Dim tone As String = IO.Path.Combine(IO.Path.GetTempPath(), "tone.wav")
        ' sox writes a two-second, 48 kHz stereo 440 Hz sine at half volume; paplay plays it while
        ' the loop below reads.
        Process.Start("sox", "-n -r 48000 -c 2 " & tone & " synth 2 sine 440 vol 0.5").WaitForExit()
        Dim play As Process = Process.Start("paplay", tone)
        Dim data As New AudioCaptureData()
        Dim peak As Single = 0
        Dim total As Integer = 0
        ' A hundred reads 20 ms apart span about the tone's two seconds.
        For n As Integer = 1 To 100
            Assert.Equal(AudioCaptureResult.Completed, c.Capture(data))
            For i As Integer = 0 To data.Samples * data.Channels - 1
                peak = Math.Max(peak, Math.Abs(data.Data(i)))
            Next
            total += data.Samples
            Threading.Thread.Sleep(20)
        Next
        play.WaitForExit()
        Assert.Equal(48000, data.SampleRate)
        Assert.Equal(2, data.Channels)
        ' More than 48000 samples means over one second of the tone was captured.
        Assert.True(total > 48000)
        ' At volume 0.5 the float samples peak near 0.5.
        Assert.InRange(peak, 0.4F, 0.6F)
    End Sub

    <Fact>
    Public Sub InterleavedSamplesBecomePlanarFloats()
        Dim data As New AudioCaptureData()
        ' Three interleaved 16-bit stereo frames; each sample is divided by 32768, so 16384 gives
        ' 0.5 and -32768 gives -1.0.
        Dim pcm As Short() = {16384, -16384, -32768, 8192, 0, 32767}
        Dim h As Runtime.InteropServices.GCHandle = Runtime.InteropServices.GCHandle.Alloc(pcm, Runtime.InteropServices.GCHandleType.Pinned)
        data.SetInterleaved(h.AddrOfPinnedObject(), 16, 44100, 2, 3)
        h.Free()
        ' The left channel comes first (0.5, -1, 0), then the right (-0.5, 0.25, 32767/32768).
        Assert.Equal(New Single() {0.5F, -1.0F, 0, -0.5F, 0.25F, 32767 / 32768.0F}, data.Data.Take(6))
        Dim f As Single() = {0.1F, 0.2F, 0.3F, 0.4F, 0.5F, 0.6F}
        h = Runtime.InteropServices.GCHandle.Alloc(f, Runtime.InteropServices.GCHandleType.Pinned)
        data.SetInterleaved(h.AddrOfPinnedObject(), 32, 48000, 3, 2)
        h.Free()
        ' Two 32-bit float frames of three channels give channel 0 as 0.1, 0.4, channel 1 as 0.2,
        ' 0.5 and channel 2 as 0.3, 0.6.
        Assert.Equal(New Single() {0.1F, 0.4F, 0.2F, 0.5F, 0.3F, 0.6F}, data.Data.Take(6))
        Assert.Equal(3, data.Channels)
        Assert.Equal(2, data.Samples)
    End Sub

End Class
