''' <summary>
''' Holds the capture server's options. By default the cursor is shown, the audio device is
''' Loopback, the frame rate is capped at 30, GPU is on, and audio-only and minimise are off. The
''' constructor calls the overridable Load so a subclass can fill the fields; here Load and Save do
''' nothing, so the defaults stand. The server compares incoming settings with this object field by
''' field and restarts threads for device, frame rate, GPU or audio-only changes.
''' </summary>
Public Class DesktopSettingsBase

    Protected m_ShowCursor As Boolean = True
    Protected m_AudioDevice As String = "Loopback"
    Protected m_MaximumFrameRate As Single = 30
    Protected m_Minimise As Boolean = False
    Protected m_GPU As Boolean = True
    Protected m_AudioOnly As Boolean = False

    Public Property GPU As Boolean
        Get
            Return m_GPU
        End Get
        Set(value As Boolean)
            m_GPU = value
        End Set
    End Property

    Public Property ShowCursor As Boolean
        Get
            Return m_ShowCursor
        End Get
        Set(value As Boolean)
            m_ShowCursor = value
        End Set
    End Property

    Public Property AudioDevice As String
        Get
            Return m_AudioDevice
        End Get
        Set(value As String)
            m_AudioDevice = value
        End Set
    End Property

    Public Property MaximumFrameRate As Single
        Get
            Return m_MaximumFrameRate
        End Get
        Set(value As Single)
            m_MaximumFrameRate = value
        End Set
    End Property

    Public Property Minimise As Boolean
        Get
            Return m_Minimise
        End Get
        Set(value As Boolean)
            m_Minimise = value
        End Set
    End Property

    Public Property AudioOnly As Boolean
        Get
            Return m_AudioOnly
        End Get
        Set(value As Boolean)
            m_AudioOnly = value
        End Set
    End Property

    Public Overridable Sub [Save]()

    End Sub

    Public Overridable Sub Load()

    End Sub

    Public Sub New()
        Load()
    End Sub

End Class
