Imports Microsoft.Win32
Imports System.Globalization
''' <summary>
''' The settings kept between runs on Windows, under HKEY_CURRENT_USER. Load runs from the base
''' constructor, before any field initialiser here, so this class has none.
''' </summary>
Public Class Win32Settings
    Inherits DesktopSettingsBase

    Private Const m_KeyName As String = "Software\calneRel\Desktop Capture"

    ''' <summary>
    ''' A missing key or value keeps the default. The frame rate is an invariant string and the
    ''' Booleans "True" or "False", so each reads back as it was saved.
    ''' </summary>
    Public Overrides Sub Load()
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(m_KeyName)
            If (key IsNot Nothing) Then
                m_ShowCursor = CBool(key.GetValue("ShowCursor", m_ShowCursor))
                m_AudioDevice = CStr(key.GetValue("AudioDevice", m_AudioDevice))
                m_MaximumFrameRate = Convert.ToSingle(key.GetValue("MaximumFrameRate", m_MaximumFrameRate), CultureInfo.InvariantCulture)
                m_Minimise = CBool(key.GetValue("Minimise", m_Minimise))
                m_GPU = CBool(key.GetValue("GPU", m_GPU))
                m_AudioOnly = CBool(key.GetValue("AudioOnly", m_AudioOnly))
            End If
        End Using
    End Sub

    Public Overrides Sub [Save]()
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(m_KeyName)
            key.SetValue("ShowCursor", m_ShowCursor.ToString())
            key.SetValue("AudioDevice", m_AudioDevice)
            key.SetValue("MaximumFrameRate", m_MaximumFrameRate.ToString("R", CultureInfo.InvariantCulture))
            key.SetValue("Minimise", m_Minimise.ToString())
            key.SetValue("GPU", m_GPU.ToString())
            key.SetValue("AudioOnly", m_AudioOnly.ToString())
        End Using
    End Sub

End Class
