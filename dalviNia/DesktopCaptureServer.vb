' Streams whole displays and single windows to per-source senders built by NDISendBase, using
' three background threads. The update thread owns the display and window lists. About once a
' second it refreshes the windows, decides per display which rectangle to grab and which
' sub-rectangles feed which senders, and publishes that plan as a new m_Sets array. The capture
' thread grabs each display in the current plan once and copies every region into its instance's
' buffer before sending, while the audio thread sends each audio block to every instance in the
' plan. Per-instance locks keep those sends apart from DisposeWindow, and UpdateSettings restarts
' threads when settings they read at start change.
Imports System.Threading
Imports System.Threading.Thread
Public Class DesktopCaptureServer

    ''' <summary>
    ''' One capture source: a display (Display and Capture set) or a window (Window set, Capture
    ''' left Nothing), with its sender and an unmanaged frame buffer shared by every region that
    ''' feeds it.
    ''' </summary>
    Private Class CaptureInstance
        Public Display As DesktopDisplay
        Public Capture As DesktopCaptureBase
        Public Window As DesktopWindow
        Public NDI As NDISendBase
        ''' <summary>
        ''' For a display, its rectangle; for a window, its rectangle in the same space, so the
        ''' update thread can test it with a display's Contains.
        ''' </summary>
        Public Rectangle As Rectangle
        Public Buffer As IntPtr
        ''' <summary>
        ''' The size that was asked for, not the size allocated; stays 0 while no buffer exists.
        ''' </summary>
        Public BufferLength As Integer
        Protected m_VideoLock As New Object
        Protected m_AudioLock As New Object
        ''' <summary>
        ''' Disposes the capture first, then the sender and buffer; in the shown code it is only
        ''' called by the update thread after the capture thread has ended.
        ''' </summary>
        Public Sub DisposeAll()
            If Capture IsNot Nothing Then
                Capture.Dispose()
                Capture = Nothing
            End If
            DisposeWindow()
        End Sub
        Public ReadOnly Property VideoLock As Object
            Get
                Return m_VideoLock
            End Get
        End Property
        Public ReadOnly Property AudioLock As Object
            Get
                Return m_AudioLock
            End Get
        End Property
        Public Sub CreateBuffer(length As Integer)
            DisposeBuffer()
            ' The allocation is 16384 bytes larger than the recorded BufferLength, and the capture
            ' thread compares frame size against BufferLength alone.
            Buffer = System.Runtime.InteropServices.Marshal.AllocHGlobal(length + 16384)
            BufferLength = length
        End Sub
        ''' <summary>
        ''' Clearing BufferLength to 0 makes the capture thread's next size check reallocate before
        ''' any copy into the freed memory.
        ''' </summary>
        Private Sub DisposeBuffer()
            If (Buffer <> System.IntPtr.Zero) Then
                System.Runtime.InteropServices.Marshal.FreeHGlobal(Buffer)
                Buffer = System.IntPtr.Zero
                BufferLength = 0
            End If
        End Sub
        ''' <summary>
        ''' Takes the video lock, then the audio lock, each waiting at most 500 ms, so a send in
        ''' progress finishes before the sender goes away. If either wait times out, the sender and
        ''' buffer are left as they are.
        ''' </summary>
        Public Sub DisposeWindow()
            If Monitor.TryEnter(m_VideoLock, 500) Then
                Try
                    If Monitor.TryEnter(m_AudioLock, 500) Then
                        Try
                            If NDI IsNot Nothing Then
                                NDI.Dispose()
                                NDI = Nothing
                            End If
                            DisposeBuffer()
                        Finally
                            Monitor.Exit(m_AudioLock)
                        End Try
                    End If
                Finally
                    Monitor.Exit(m_VideoLock)
                End Try
            End If
        End Sub
    End Class


    ''' <summary>
    ''' One grab from one display: the rectangle to capture, relative to the display's origin, and
    ''' the regions cut out of that frame.
    ''' </summary>
    Private Class CaptureSet
        Public Capture As DesktopCaptureBase
        Public Rectangle As Rectangle
        Public Regions As CaptureRegion()
    End Class

    ''' <summary>
    ''' Ties a sender instance to a sub-rectangle of a grabbed frame. Rectangle.Empty means the
    ''' whole frame.
    ''' </summary>
    Private Class CaptureRegion
        Public SubRectangle As Rectangle
        Public Instance As CaptureInstance
        ''' <summary>
        ''' True on creation, so the first copy clears both the destination and the previous-frame
        ''' data. The update thread builds new regions on each pass, so every newly published plan
        ''' clears once more.
        ''' </summary>
        Public Clear As Boolean = True
        Public Sub New(i As CaptureInstance, r As Rectangle)
            SubRectangle = r
            Instance = i
        End Sub
    End Class



    Private m_Displays As New List(Of CaptureInstance)
    Private m_Windows As New List(Of CaptureInstance)
    ''' <summary>
    ''' Replaced as a whole by the update thread, never changed in place. Readers copy the reference
    ''' once per loop, so a swap mid-loop does not affect them. It is Nothing before the first pass
    ''' and after the update thread ends.
    ''' </summary>
    Private m_Sets As CaptureSet()
    Private m_UpdateThread As System.Threading.Thread
    Private m_CaptureThread As System.Threading.Thread
    Private m_AudioThread As System.Threading.Thread
    ''' <summary>
    ''' Shared stop flag for the update and capture threads.
    ''' </summary>
    Private m_ExitThread As Boolean
    Private m_ExitAudioThread As Boolean
    ''' <summary>
    ''' Frames in which at least one region was sent with data, counted since the last read of FPS.
    ''' </summary>
    Private m_FPS As Integer = 0
    ''' <summary>
    ''' A window contained in several displays' rectangles is counted once for each.
    ''' </summary>
    Private m_Connections As Integer = 0
    Private m_Settings As DesktopSettingsBase
    Private m_ErrorLog As New System.Text.StringBuilder()
    Private m_Utils As DesktopUtils
    Private m_CaptureProvider As String

    Public ReadOnly Property CaptureProvider As String
        Get
            Return m_CaptureProvider
        End Get
    End Property

    Public Sub New()
        HAL.PreventSleep()
        m_Settings = HAL.CreateSettings()
        m_Utils = DesktopUtils.Create()
    End Sub

    Public ReadOnly Property Settings As DesktopSettingsBase
        Get
            Return m_Settings
        End Get
    End Property

    ''' <summary>
    ''' StartCapture does nothing while the video threads exist, but StartAudio always creates a new
    ''' audio thread.
    ''' </summary>
    Public Sub Start()
        StartCapture()
        StartAudio()
    End Sub

    Private Sub StartCapture()
        If m_UpdateThread Is Nothing Then
            ' Reset before the threads start, since Stop leaves it True.
            m_ExitThread = False
            m_UpdateThread = New System.Threading.Thread(AddressOf _UpdateThread)
            m_UpdateThread.IsBackground = True
            m_UpdateThread.Start()
            m_CaptureThread = New System.Threading.Thread(AddressOf _CaptureThread)
            m_CaptureThread.IsBackground = True
            m_CaptureThread.Start()
        End If
    End Sub

    Private Sub StartAudio()
        m_ExitAudioThread = False
        m_AudioThread = New System.Threading.Thread(AddressOf _AudioThread)
        m_AudioThread.IsBackground = True
        m_AudioThread.Start()
    End Sub

    ''' <summary>
    ''' The capture thread is joined first. The update thread disposes every instance when it exits,
    ''' after the capture thread has ended.
    ''' A join that times out still clears the reference; the threads are background threads.
    ''' </summary>
    Private Sub StopCapture()
        If m_UpdateThread IsNot Nothing Then
            m_ExitThread = True
            m_CaptureThread.Join(2000)
            m_UpdateThread.Join(3000)
            m_UpdateThread = Nothing
            m_CaptureThread = Nothing
        End If
    End Sub

    Public Sub [Stop]()
        StopAudio()
        StopCapture()
    End Sub

    Private Sub StopAudio()
        If m_AudioThread IsNot Nothing Then
            m_ExitAudioThread = True
            ' Waits out the thread's one-second idle sleep: StartAudio clears the flag, so a thread
            ' still running would go on sending from the old device.
            m_AudioThread.Join()
            m_AudioThread = Nothing
        End If
    End Sub

    Public Sub UpdateSettings(s As DesktopSettingsBase)
        ' Only the audio thread reads the device name, and only when it starts, so a change
        ' restarts just that thread.
        If (s.AudioDevice <> m_Settings.AudioDevice) Then
            m_Settings.AudioDevice = s.AudioDevice
            StopAudio()
            StartAudio()
        End If
        ' Copied into the settings object the captures were given, with no restart.
        If (s.ShowCursor <> m_Settings.ShowCursor) Then
            m_Settings.ShowCursor = s.ShowCursor
        End If
        ' The provider choice and each sender's frame rate are read when the update thread starts,
        ' so a change to any of these restarts every thread.
        If ((s.MaximumFrameRate <> m_Settings.MaximumFrameRate) Or
            (s.GPU <> m_Settings.GPU) Or
            (s.AudioOnly <> m_Settings.AudioOnly)) Then
            m_Settings.MaximumFrameRate = s.MaximumFrameRate
            m_Settings.GPU = s.GPU
            m_Settings.AudioOnly = s.AudioOnly
            [Stop]()
            Start()
        End If
    End Sub

    ''' <summary>
    ''' Exits without sending anything if there is no provider or no device whose Name equals the
    ''' setting exactly; when several devices match, the last one wins.
    ''' </summary>
    Private Sub _AudioThread()

        Try
            Dim p As AudioProviderBase = Nothing
            p = AudioProviderBase.Create()
            If (p IsNot Nothing) Then
                Dim d As AudioDevice = Nothing
                Dim devices As AudioDevice() = p.GetDevices()
                If (devices IsNot Nothing) Then
                    For Each dev As AudioDevice In devices
                        If String.Equals(dev.Name, m_Settings.AudioDevice) Then
                            d = dev
                        End If
                    Next
                End If
                If d IsNot Nothing Then
                    Dim w As AudioCaptureBase = p.Create(d)
                    Dim audioData As New AudioCaptureData()
                    While Not m_ExitAudioThread
                        Dim [set] As CaptureSet() = m_Sets
                        ' With no plan published, it polls once a second. This is the idle sleep
                        ' StopAudio waits out.
                        If ([set] IsNot Nothing AndAlso [set].Length > 0) Then
                            ' A result other than Completed loops straight back without sleeping.
                            Dim result As AudioCaptureResult = w.Capture(audioData)
                            If (result = AudioCaptureResult.Completed) Then
                                If (audioData.Samples > 0) Then
                                    For Each s As CaptureSet In [set]
                                        For Each r As CaptureRegion In s.Regions
                                            Dim i As CaptureInstance = r.Instance
                                            SyncLock i.AudioLock
                                                If i.NDI IsNot Nothing Then
                                                    ' Each instance stamps the same block with its own
                                                    ' timestamp, and sends whether or not it has
                                                    ' connections.
                                                    i.NDI.SendAudio(audioData.Data, audioData.SampleRate, audioData.Channels, audioData.Samples, i.NDI.GenerateAudioTimestamp(audioData.SampleRate, audioData.Samples))
                                                End If
                                            End SyncLock
                                        Next
                                    Next
                                Else
                                    ' A completed capture with zero samples waits 5 ms before
                                    ' polling again.
                                    System.Threading.Thread.Sleep(5)
                                End If
                            End If
                        Else
                            System.Threading.Thread.Sleep(1000)
                        End If
                    End While
                End If
            End If
        Catch ex As System.Exception
                    WriteLog(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Grabs every set of the current plan in turn and, for each region whose sender has
    ''' connections, copies the frame into the instance buffer and sends it. It paces itself on the
    ''' result of the last set grabbed.
    ''' </summary>
    Private Sub _CaptureThread()
        Try

            Dim data As New DesktopCaptureData()
            Dim res As DesktopCaptureResult = DesktopCaptureResult.Completed
            While Not m_ExitThread
                Dim [set] As CaptureSet() = m_Sets
                If ([set] IsNot Nothing AndAlso [set].Length > 0) Then
                    ' Starts as Error, so a plan whose sets all lack a capture falls into the 200
                    ' ms back-off below.
                    res = DesktopCaptureResult.Error
                    Dim captured As Boolean = False
                    For Each s As CaptureSet In [set]
                        If (s.Capture IsNot Nothing) Then
                            res = s.Capture.Capture(data, s.Rectangle)
                            If (res = DesktopCaptureResult.Completed) Then
                                For Each r As CaptureRegion In s.Regions
                                    Dim i As CaptureInstance = r.Instance
                                    SyncLock i.VideoLock
                                        If (i.NDI IsNot Nothing) Then
                                            ' Checked again here because connections can drop
                                            ' between plan rebuilds.
                                            If (i.NDI.Connections() > 0) Then
                                                Dim rec As Rectangle = r.SubRectangle
                                                ' Display regions carry an empty sub-rectangle and
                                                ' take the whole frame.
                                                If (rec = Rectangle.Empty) Then
                                                    rec = New Rectangle(Point.Empty, data.Size)
                                                End If
                                                ' The source has 4 bytes per pixel. With Stride 7680
                                                ' and rec at (100, 10), the offset is 7680 * 10 +
                                                ' 100 * 4 = 77200 bytes.
                                                Dim offsetSrc As Integer = (data.Stride * rec.Y) + (rec.X * 4)
                                                Dim src As IntPtr = New System.IntPtr(data.Data.ToInt64() + offsetSrc)
                                                Dim prevSrc As IntPtr = New System.IntPtr(data.DataPrev.ToInt64() + offsetSrc)
                                                ' Width 640 at 4 destination bytes per pixel gives
                                                ' stride 2560; with height 480 the length is 1228800
                                                ' bytes.
                                                Dim dstStride = rec.Width * m_Utils.DestBytesPerPixel
                                                Dim length As Integer = dstStride * rec.Height
                                                ' The buffer only grows, so a smaller region reuses
                                                ' the larger allocation.
                                                If (length > i.BufferLength) Then
                                                    i.CreateBuffer(length)
                                                    r.Clear = True
                                                End If
                                                If (r.Clear) Then
                                                    r.Clear = False
                                                    m_Utils.ClearDest(i.Buffer, dstStride, rec.Size)
                                                    m_Utils.ClearRGBA(prevSrc, data.Stride, rec.Size)
                                                End If
                                                If (m_Utils.CopyRGBA(src, prevSrc, data.Stride, i.Buffer, dstStride, rec.Size)) Then
                                                    i.NDI.SendVideo(i.Buffer, rec.Size, dstStride, i.NDI.GenerateVideoTimestamp())
                                                    captured = True
                                                Else
                                                    ' When CopyRGBA returns False, the sender is still
                                                    ' called, with IntPtr.Zero as the frame.
                                                    i.NDI.SendVideo(IntPtr.Zero, rec.Size, dstStride, i.NDI.GenerateVideoTimestamp())
                                                End If
                                            End If
                                        End If
                                    End SyncLock
                                Next
                            End If
                        End If
                    Next
                    ' Only the last set's result decides: any result but RegionNotReady or
                    ' Completed sleeps 200 ms, and RegionNotReady loops at once. Completed either
                    ' counts a frame or waits one frame period when nothing was sent.
                    If ((res <> DesktopCaptureResult.RegionNotReady) And (res <> DesktopCaptureResult.Completed)) Then
                        System.Threading.Thread.Sleep(200)
                    ElseIf (res = DesktopCaptureResult.Completed) Then
                        If (captured) Then
                            System.Threading.Interlocked.Increment(m_FPS)
                        Else
                            WaitOneFrame()
                        End If
                    End If
                Else
                    System.Threading.Thread.Sleep(1000)
                End If
            End While
        Catch ex As System.Exception
            WriteLog(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' At 30 frames per second, 1000 / 30 = 33.33 rounds to 33 on the Int64 conversion, so it
    ''' sleeps 32 ms. A rate of 0 or below means no wait.
    ''' </summary>
    Private Sub WaitOneFrame()
        If m_Settings.MaximumFrameRate > 0 Then
            Dim delay As Int64 = (1000.0F / m_Settings.MaximumFrameRate)
            System.Threading.Thread.Sleep(delay - 1)
        End If
    End Sub

    Public ReadOnly Property FPS As Integer
        Get
            ' Reading resets the count, so the value is per interval between reads.
            Return System.Threading.Interlocked.Exchange(m_FPS, 0)
        End Get
    End Property

    Public ReadOnly Property Connections As Integer
        Get
            Return m_Connections
        End Get
    End Property

    Public ReadOnly Property ErrorLog As String
        Get
            ' Locked because all three threads append to the log.
            SyncLock m_ErrorLog
                Return m_ErrorLog.ToString()
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Builds the sources, then rebuilds and publishes the capture plan until stopped, and finally
    ''' disposes everything once the capture thread has ended.
    ''' </summary>
    Private Sub _UpdateThread()
        Try
            Dim p As DesktopProviderBase = Nothing

            If (m_Settings.AudioOnly) Then
                p = New AudioOnlyCaptureProvider()
            Else
                ' The GPU setting is passed as the accelerated flag; gpu is always False here.
                p = DesktopProviderBase.Create(False, m_Settings.GPU)
            End If

            If (p IsNot Nothing) Then
                ' GDICaptureProvider becomes GDI.
                m_CaptureProvider = p.GetType().Name.Replace("CaptureProvider", "")
            End If

            ' Displays are listed once per thread start; a display added later appears only after
            ' a restart.
            For Each d As DesktopDisplay In p.GetDisplays()
                Dim i As New CaptureInstance()
                i.Display = d
                i.Capture = p.Create(d, m_Settings)
                i.NDI = NDISendBase.Create(d.Name, m_Settings.MaximumFrameRate)
                i.Window = Nothing
                i.Rectangle = d.GetRectangle()
                m_Displays.Add(i)
            Next
            While Not m_ExitThread
                Dim w As DesktopWindow() = p.GetWindows()
                If (w IsNot Nothing) Then
                    For Each d As DesktopWindow In w
                        Dim found As Boolean = False
                        For Each i As CaptureInstance In m_Windows
                            If (i.Window.UniqueID = d.UniqueID) Then
                                found = True
                                Dim newRect = d.GetRectangle()
                                ' A zero or negative size keeps the last good rectangle.
                                If (newRect <> i.Rectangle) Then
                                    If (newRect.Width > 0 And newRect.Height > 0) Then
                                        i.Rectangle = newRect
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                        ' A new window gets a sender but no capture of its own; it is fed from a
                        ' display grab.
                        If (Not found) Then
                            Dim i As New CaptureInstance()
                            i.Window = d
                            i.Rectangle = d.GetRectangle()
                            i.NDI = NDISendBase.Create(d.Name, m_Settings.MaximumFrameRate)
                            m_Windows.Add(i)
                        End If
                    Next
                    ' Walks backwards so RemoveAt does not shift entries not yet visited. A
                    ' removed window may still be in the published plan until the next swap;
                    ' DisposeWindow's locks and the Nothing checks on NDI cover that.
                    For n As Integer = m_Windows.Count - 1 To 0 Step -1
                        Dim i As CaptureInstance = m_Windows(n)
                        Dim r As Boolean = False
                        For Each d As DesktopWindow In w
                            If (d.UniqueID = i.Window.UniqueID) Then
                                r = True
                                Exit For
                            End If
                        Next
                        If (Not r) Then
                            m_Windows.RemoveAt(n)
                            i.DisposeWindow()
                        End If
                    Next
                End If

                Dim [set] As New List(Of CaptureSet)
                Dim total As Integer = 0
                For Each i As CaptureInstance In m_Displays
                    ' A capture reported invalid is recreated and the display rectangle is read
                    ' again, aligned within itself. At align 16, width 1366 rounds up to 1376,
                    ' which passes the right edge, so it becomes 1360.
                    If (i.Capture.IsInvalid()) Then
                        i.Capture = p.Create(i.Display, m_Settings)
                        Dim rr = i.Display.GetRectangle()

                        i.Rectangle = ModRec(rr, rr)
                    End If
                    Dim s As New CaptureSet()
                    s.Capture = i.Capture
                    Dim r As New List(Of CaptureRegion)
                    ' A watched display grabs its full rectangle through one region with an empty
                    ' sub-rectangle.
                    If (i.NDI.Connections() > 0) Then
                        s.Rectangle = i.Rectangle
                        Dim c As New CaptureRegion(i, New Rectangle())
                        total += i.NDI.Connections()
                        r.Add(c)
                    Else
                        ' Otherwise it grabs only the union of the watched windows lying wholly
                        ' inside it. Windows (100,100,200,100) and (400,300,100,100) give
                        ' (100,100,400,300). With none, rec stays empty and the set is dropped
                        ' below.
                        Dim rec As New Rectangle()
                        For Each i2 As CaptureInstance In m_Windows
                            If (i2.NDI.Connections() > 0 AndAlso i.Rectangle.Contains(i2.Rectangle)) Then
                                If (rec = Rectangle.Empty) Then
                                    rec = i2.Rectangle
                                Else
                                    rec = Rectangle.Union(rec, i2.Rectangle)
                                End If
                            End If
                        Next
                        s.Rectangle = ModRec(rec, i.Rectangle)
                    End If
                    ' Window regions are added even when the display itself is also watched.
                    For Each i2 As CaptureInstance In m_Windows

                        If (i2.NDI.Connections() > 0 AndAlso i.Rectangle.Contains(i2.Rectangle)) Then
                            ' Aligned inside the grabbed rectangle, so the region never reaches past the
                            ' frame it is cut from.
                            Dim rec = ModRec(i2.Rectangle, s.Rectangle)
                            ' Makes the region relative to the grabbed rectangle.
                            rec.X -= s.Rectangle.X
                            rec.Y -= s.Rectangle.Y
                            Dim c As New CaptureRegion(i2, rec)
                            total += i2.NDI.Connections()
                            r.Add(c)
                        End If
                    Next

                    ' Makes the grab relative to the display's origin. A display at (1920,0) with
                    ' a grab at (2020,100) gives (100,100).
                    s.Rectangle.X -= i.Rectangle.X
                    s.Rectangle.Y -= i.Rectangle.Y
                    ' Displays with no regions are left out, so the capture thread does not grab
                    ' them.
                    If (r.Count > 0) Then
                        s.Regions = r.ToArray()
                        [set].Add(s)
                    End If
                Next

                m_Sets = [set].ToArray()
                m_Connections = total
                ' Two 500 ms sleeps, each preceded by a flag check, so a stop is seen within about
                ' half a second.
                For n As Integer = 1 To 2
                    If (m_ExitThread) Then
                        Exit For
                    End If
                    System.Threading.Thread.Sleep(500)
                Next
            End While
            ' The capture thread sees the same flag and may still be grabbing: the captures are
            ' disposed once it has ended.
            m_CaptureThread.Join()
            For Each i As CaptureInstance In m_Displays
                i.DisposeAll()
            Next
            m_Displays.Clear()
            For Each i As CaptureInstance In m_Windows
                i.DisposeAll()
            Next
            m_Windows.Clear()
            m_Sets = Nothing

        Catch ex As System.Exception
        WriteLog(ex.ToString())
        End Try
    End Sub

    Private Sub WriteLog(message As String)
        SyncLock m_ErrorLog
            m_ErrorLog.AppendLine(message)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Rounds width and height up to a multiple of PixelAlign. While that passes the container's
    ''' right or bottom edge, one PixelAlign is taken off. With align 16, width 1000 becomes 1008, or
    ''' 992 if past the edge. Position is never changed.
    ''' </summary>
    Private Function ModRec(rec As Rectangle, containerRec As Rectangle) As Rectangle
        Dim pixelAlign = m_Utils.PixelAlign
        While (rec.Width Mod pixelAlign <> 0)
            rec.Width += 1
        End While
        While (rec.Height Mod pixelAlign <> 0)
            rec.Height += 1
        End While
        While (rec.Right > containerRec.Right)
            rec.Width -= pixelAlign
        End While
        While (rec.Bottom > containerRec.Bottom)
            rec.Height -= pixelAlign
        End While
        Return rec
    End Function

End Class
