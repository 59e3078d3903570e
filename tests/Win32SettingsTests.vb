Imports Microsoft.Win32
Public Class Win32SettingsTests
    ''' <summary>
    ''' Registry path under the current user that Win32Settings reads and writes; the test edits and
    ''' removes it directly.
    ''' </summary>
    Private Const KeyName As String = "Software\calneRel\Desktop Capture"

    <Fact>
    Public Sub SaveThenLoadRoundTripsAndMissingValueKeepsDefault()
        Try
            Dim s As New dalviNia.Win32Settings()
            s.ShowCursor = False
            s.AudioDevice = "Microphone (USB)"
            s.MaximumFrameRate = 59.94F
            s.Minimise = True
            s.GPU = False
            s.AudioOnly = True
            s.Save()

            ' A fresh instance must load the values that Save wrote, so its constructor reads from
            ' the registry.
            Dim r As New dalviNia.Win32Settings()
            Assert.False(r.ShowCursor)
            Assert.Equal("Microphone (USB)", r.AudioDevice)
            Assert.Equal(59.94F, r.MaximumFrameRate)
            Assert.True(r.Minimise)
            Assert.False(r.GPU)
            Assert.True(r.AudioOnly)

            ' Only AudioDevice is deleted, so its value falls back to "Loopback" while
            ' MaximumFrameRate still loads.
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName, True)
                key.DeleteValue("AudioDevice")
            End Using
            Dim m As New dalviNia.Win32Settings()
            Assert.Equal("Loopback", m.AudioDevice)
            Assert.Equal(59.94F, m.MaximumFrameRate)
        Finally
            ' Removes the key even after a failed assert; passing False keeps an absent key from
            ' throwing.
            Registry.CurrentUser.DeleteSubKeyTree(KeyName, False)
        End Try
    End Sub
End Class
