' Edits a set of desktop capture settings in a dialog. Load creates the settings object, copies
' its values into the check boxes and fills the audio and frame rate lists, selecting the stored
' choices. OK copies the controls back, saves and closes with OK, while Cancel closes without
' saving. The public Settings field links the two and stays Nothing if creating it fails, in which
' case OK behaves as Cancel.
Imports dalviNia

Public Class frmSettings

    Public Settings As DesktopSettingsBase = Nothing

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            Settings = HAL.CreateSettings()

            chkShowCursor.Checked = Settings.ShowCursor
            chkMinimise.Checked = Settings.Minimise
            chkGPU.Checked = Settings.GPU
            chkAudioOnly.Checked = Settings.AudioOnly

            ' Audio Source
            cboAudioSource.Items.Clear()
            cboAudioSource.DisplayMember = "Name"
            Dim aProv As AudioProviderBase = HAL.CreateAudioProvider()
            Dim audioDevices() As AudioDevice = aProv.GetDevices()
            If audioDevices IsNot Nothing Then
                ' The null device is added first and selected, so a stored name matching no device
                ' leaves it selected; each later match overwrites the index, so with duplicate
                ' names the last one wins.
                cboAudioSource.Items.Add(New NullAudioDevice)
                cboAudioSource.SelectedIndex = 0
                For Each Dev As AudioDevice In audioDevices
                    cboAudioSource.Items.Add(Dev)
                    If Dev.Name = Settings.AudioDevice Then
                        cboAudioSource.SelectedIndex = cboAudioSource.Items.Count - 1
                    End If
                Next
            End If

            ' FramerateControls
            cboMaxFrameRate.SelectedIndex = 0
            For i As Integer = 0 To cboMaxFrameRate.Items.Count - 1
                ' Items are compared as text with the stored rate rounded to two decimals in
                ' invariant culture, so 29.97 matches only an item reading "29.97"; with no match
                ' the first item stays selected.
                If cboMaxFrameRate.Items(i).ToString = Math.Round(CDbl(Settings.MaximumFrameRate), 2).ToString(Globalization.CultureInfo.InvariantCulture) Then
                    cboMaxFrameRate.SelectedIndex = i
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' A failure skips every later step, so those controls keep their designer values.
            MsgBox("Load Settings Error" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        ' Loading failed before there were settings, so OK keeps nothing, as Cancel does.
        If Settings Is Nothing Then
            cmdCancel_Click(sender, e)
            Return
        End If

        Settings.ShowCursor = chkShowCursor.Checked

        ' When the device list was Nothing nothing is selected here, and the stored device is left
        ' as it was.
        Dim ad As AudioDevice = CType(cboAudioSource.SelectedItem, AudioDevice)
        If ad IsNot Nothing Then Settings.AudioDevice = ad.Name

        Dim fr As Single = 30
        Dim parsed As Single
        ' Invariant culture because the items always use "." as the decimal separator. No selected
        ' item keeps the default.
        If Single.TryParse(CStr(cboMaxFrameRate.SelectedItem), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, parsed) Then fr = parsed
        Settings.MaximumFrameRate = fr

        Settings.Minimise = chkMinimise.Checked

        Settings.GPU = chkGPU.Checked

        Settings.AudioOnly = chkAudioOnly.Checked

        Settings.Save()

        DialogResult = Windows.Forms.DialogResult.OK
        Close()

    End Sub
End Class
