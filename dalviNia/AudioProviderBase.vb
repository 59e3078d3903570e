''' <summary>
''' Audio backend for one platform, chosen by HAL.
''' </summary>
Public MustInherit Class AudioProviderBase

    ''' <summary>
    ''' The devices that can be captured; may be Nothing.
    ''' </summary>
    Public MustOverride Function GetDevices() As AudioDevice()

    Public MustOverride Function Create(device As AudioDevice) As AudioCaptureBase

    Public Shared Function Create() As AudioProviderBase
        Return HAL.CreateAudioProvider()
    End Function

End Class

''' <summary>
''' An audio device, known by its name. Settings.AudioDevice holds that name.
''' </summary>
Public Class AudioDevice

    Private m_Name As String

    Public Sub New(name As String)
        m_Name = name
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

End Class

''' <summary>
''' The settings dialog's "no audio" entry. Its name matches no device, so the audio thread finds
''' nothing to capture.
''' </summary>
Public Class NullAudioDevice
    Inherits AudioDevice

    Public Sub New()
        MyBase.New("(none)")
    End Sub

End Class
