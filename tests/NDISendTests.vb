Imports System.IO
Imports dalviNia

Public Class NDISendTests

    ''' <summary>
    ''' 29.97 goes out as 30000/1001; video timestamps step one frame at that rate.
    ''' </summary>
    <Fact>
    Public Sub NtscRateIsAFractionAndVideoTimestampsStepOneFrame()
        Dim dir As String = NewNdiDir()
        Using ndi As NDISendBase = NDISendBase.Create("Rate", 29.97F)
            Dim px(63) As Byte
            Dim h As Runtime.InteropServices.GCHandle = Runtime.InteropServices.GCHandle.Alloc(px, Runtime.InteropServices.GCHandleType.Pinned)
            Assert.Equal(0L, ndi.GenerateVideoTimestamp())
            Assert.Equal(333666L, ndi.GenerateVideoTimestamp())
            ndi.SendVideo(h.AddrOfPinnedObject(), New Size(4, 4), 16, ndi.GenerateVideoTimestamp())
            h.Free()
            Assert.Equal("4 4 BGRA 30000/1001 frames=1 timecode=667333", File.ReadAllText(Path.Combine(dir, "Rate", "video.txt")).Trim())
        End Using
    End Sub

    ''' <summary>
    ''' Video is clocked: frames go out no faster than the sender's rate, which is what holds
    ''' capture to MaximumFrameRate.
    ''' </summary>
    <Fact>
    Public Sub VideoIsPacedToTheFrameRate()
        NewNdiDir()
        Using ndi As NDISendBase = NDISendBase.Create("Paced", 10)
            Dim px(3) As Byte
            Dim h As Runtime.InteropServices.GCHandle = Runtime.InteropServices.GCHandle.Alloc(px, Runtime.InteropServices.GCHandleType.Pinned)
            Dim watch As Stopwatch = Stopwatch.StartNew()
            For n As Integer = 1 To 4
                ndi.SendVideo(h.AddrOfPinnedObject(), New Size(1, 1), 4, 0)
            Next
            h.Free()
            Assert.InRange(watch.ElapsedMilliseconds, 290, 1000)
        End Using
    End Sub

    ''' <summary>
    ''' Audio timestamps count the samples sent so far; samples go out planar.
    ''' </summary>
    <Fact>
    Public Sub AudioTimestampsCountSamples()
        Dim dir As String = NewNdiDir()
        Using ndi As NDISendBase = NDISendBase.Create("Audio", 30)
            Assert.Equal(0L, ndi.GenerateAudioTimestamp(48000, 480))
            Assert.Equal(100000L, ndi.GenerateAudioTimestamp(48000, 960))
            Assert.Equal(300000L, ndi.GenerateAudioTimestamp(48000, 480))
            ndi.SendAudio(New Single() {1, 2, 3, -1, -2, -3}, 48000, 2, 3, 300000)
            Assert.Equal("48000 2 samples=3 timecode=300000", File.ReadAllText(Path.Combine(dir, "Audio", "audio.txt")).Trim())
            Dim raw As Byte() = File.ReadAllBytes(Path.Combine(dir, "Audio", "audio.raw"))
            Assert.Equal(-1.0F, BitConverter.ToSingle(raw, 12))
        End Using
    End Sub

End Class
