' Hosts a DesktopCaptureServer for the lifetime of the window: the Load handler prepares libraries
' and the firewall, starts the server and queues a background update check, and the Closed handler
' stops it. A timer polls the server for frame rate, provider, connection count and error text,
' caching that text in m_ErrorLog so a click on the status label can show it in a log dialog. The
' update check runs on a thread-pool thread and hands its results back to the UI thread with
' BeginInvoke.
Imports dalviNia


Public Class frmmain

	Private m_Server As DesktopCaptureServer
	''' <summary>
	''' Last error text read by the timer; Nothing or empty means no error, which also stops the
	''' status label click from opening the log.
	''' </summary>
	Private m_ErrorLog As String = Nothing

	Public Sub New()

		HAL.SetDPIAware()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

    Private Sub timFPS_Tick(sender As Object, e As System.EventArgs) Handles timFPS.Tick

		' The server is only created in Load, so ticks before that leave the labels unchanged.
		If m_Server IsNot Nothing Then
			lblFPS.Text = m_Server.FPS & " FPS"
			lblProvider.Text = m_Server.CaptureProvider
			m_ErrorLog = m_Server.ErrorLog
			If String.IsNullOrEmpty(m_ErrorLog) = False Then
				lblStatus.Text = "Error (click here for more info)"
				lblStatus.ForeColor = Color.Red
			Else
				lblStatus.Text = "Ready (" & m_Server.Connections & " connections)"
			End If
		End If

    End Sub

    Private Sub cmdSettings_Click(sender As System.Object, e As System.EventArgs) Handles cmdSettings.Click
        If frmSettings.ShowDialog = Windows.Forms.DialogResult.OK Then

            m_Server.UpdateSettings(frmSettings.Settings)

        End If
    End Sub

    Private Sub frmmain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If m_Server IsNot Nothing Then
                ' Exceptions raised while stopping are swallowed so the close still completes.
                m_Server.Stop()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmmain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

		Try
			HAL.LoadLibraries()
			Firewall.CheckFirewall()
			m_Server = New DesktopCaptureServer
			m_Server.Start()

			If m_Server.Settings.Minimise = True Then
				Me.WindowState = FormWindowState.Minimized
			End If
			Me.Text = Me.Text & " - " & My.Application.Info.Version.ToString()
			Threading.ThreadPool.QueueUserWorkItem(New Threading.WaitCallback(AddressOf CheckUpdates))
		Catch ex As Exception
			' Any setup failure shows this message and then End terminates the whole application.
			MsgBox("An error has occurred setting up Desktop Capture" & vbCrLf & ex.Message, MsgBoxStyle.Critical)
			End
		End Try

	End Sub

	Private Sub CheckUpdates()
		Try
			Dim mUpdates As New Updates
			If mUpdates.IsUpdateAvailable = True Then
				' This runs on a worker thread, so the link label is filled through BeginInvoke on
				' the form's UI thread.
				Me.BeginInvoke(Sub()
									lnkUpdate.Tag = mUpdates.Link
									lnkUpdate.Text = mUpdates.VersionString
									lnkUpdate.Visible = True
								End Sub)
			End If
		Catch ex As Exception

		End Try
	End Sub

    Private Sub lblStatus_Click(sender As Object, e As System.EventArgs) Handles lblStatus.Click

        If String.IsNullOrEmpty(m_ErrorLog) = False Then
            frmLog.txtLog.Text = m_ErrorLog
            frmLog.ShowDialog()
        End If

    End Sub

	Private Sub lnkUpdate_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkUpdate.LinkClicked
		Try
			' Tag holds the link that CheckUpdates stored; any error while opening it is ignored.
			Updates.BrowseLink(lnkUpdate.Tag)
		Catch ex As Exception

		End Try
	End Sub
End Class
