Imports System.IO
Imports dalviNia
Imports dortaTor

Public Class FormTests

    Private Shared Sub Pump(condition As Func(Of Boolean))
        WaitFor(Function()
                    Application.DoEvents()
                    Return condition()
                End Function)
    End Sub

    ''' <summary>
    ''' Calls action on the UI thread once the modal dialog that is about to open has shown.
    ''' </summary>
    Private Shared Sub WhenShown(dialog As Form, action As Action)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               If (dialog.Visible) Then
                                   t.Stop()
                                   action()
                               End If
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' The main window starts the server and shows its state, version and provider; closing it
    ''' stops the server. The settings dialog lists "none" first, and choosing it stops the audio
    ''' while the video goes on.
    ''' </summary>
    <Fact>
    Public Sub MainWindowRunsTheServerAndSettingsChangeIt()
        Dim dir As String = NewNdiDir()
        Watch(dir, "Display1")
        Dim audioTxt As String = Path.Combine(dir, "Display1", "audio.txt")
        Dim main As New frmmain()
        main.Show()
        Pump(Function() main.lblProvider.Text = "OSX" AndAlso main.lblStatus.Text = "Ready (1 connections)" AndAlso File.Exists(audioTxt))
        Assert.Equal("calneRel Desktop Capture for NDI - 1.0.0.0", main.Text)
        Dim items As Object() = Nothing
        WhenShown(dortaTor.My.MyProject.Forms.frmSettings, Sub()
                                             items = dortaTor.My.MyProject.Forms.frmSettings.cboAudioSource.Items.Cast(Of Object).ToArray()
                                             dortaTor.My.MyProject.Forms.frmSettings.cboAudioSource.SelectedIndex = 0
                                             dortaTor.My.MyProject.Forms.frmSettings.cmdOK.PerformClick()
                                         End Sub)
        main.cmdSettings.PerformClick()
        Assert.IsType(Of NullAudioDevice)(items(0))
        Assert.Contains("Loopback", items.Select(Function(d) CType(d, AudioDevice).Name))
        Threading.Thread.Sleep(700)
        Dim audio As String = File.ReadAllText(audioTxt)
        Threading.Thread.Sleep(700)
        Assert.Equal(audio, File.ReadAllText(audioTxt))
        Assert.True(File.Exists(Path.Combine(dir, "Display1", "sender.txt")))
        main.Close()
        Assert.False(File.Exists(Path.Combine(dir, "Display1", "sender.txt")))
    End Sub

    ''' <summary>
    ''' A server thread's failure turns the status red, and a click shows the log.
    ''' </summary>
    <Fact>
    Public Sub ServerErrorShowsInStatusAndLog()
        Dim f As String = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("NDI_STANDIN_DIR", Path.Combine(f, "x"))
        Dim main As New frmmain()
        main.Show()
        Pump(Function() main.lblStatus.Text = "Error (click here for more info)")
        Assert.Equal(System.Drawing.Color.Red, main.lblStatus.ForeColor)
        Dim log As String = Nothing
        WhenShown(dortaTor.My.MyProject.Forms.frmLog, Sub()
                                       log = dortaTor.My.MyProject.Forms.frmLog.txtLog.Text
                                       dortaTor.My.MyProject.Forms.frmLog.Close()
                                   End Sub)
        GetType(frmmain).GetMethod("lblStatus_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, {main.lblStatus, EventArgs.Empty})
        Assert.Contains("NDI sender could not be created: Display1", log)
        main.Close()
        File.Delete(f)
    End Sub

    ''' <summary>
    ''' The server holds the computer awake for as long as this process lives.
    ''' </summary>
    <Fact>
    Public Sub ServerKeepsTheComputerAwake()
        Dim args As String = "caffeinate" & ControlChars.NullChar & "-i" & ControlChars.NullChar & "-w" & ControlChars.NullChar & Process.GetCurrentProcess().Id & ControlChars.NullChar
        Dim held As Func(Of Integer) = Function() Directory.GetDirectories("/proc").Count(Function(p) File.Exists(p & "/cmdline") AndAlso File.ReadAllText(p & "/cmdline").Contains(args))
        Dim before As Integer = held()
        Dim server As New DesktopCaptureServer()
        ' The new process shows its own command line once it has started caffeinate.
        WaitFor(Function() held() = before + 1, 3)
    End Sub

    ''' <summary>
    ''' Every colour of the button derives from BackColor; ForeColor and FlatStyle stay.
    ''' </summary>
    <Fact>
    Public Sub ButtonColoursDeriveFromBackColor()
        Dim b As New UIButton With {.BackColor = System.Drawing.Color.FromArgb(20, 100, 200), .ForeColor = System.Drawing.Color.Red, .FlatStyle = FlatStyle.Standard}
        Assert.Equal(System.Drawing.Color.FromArgb(24, 150, 255), b.FlatAppearance.MouseOverBackColor)
        Assert.Equal(System.Drawing.Color.FromArgb(24, 150, 255), b.FlatAppearance.MouseDownBackColor)
        Assert.Equal(System.Drawing.Color.White, b.ForeColor)
        Assert.Equal(FlatStyle.Flat, b.FlatStyle)
    End Sub

End Class
