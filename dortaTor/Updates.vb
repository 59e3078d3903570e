''' <summary>
''' Fetches the update server's version of this program and tells whether it is newer.
''' </summary>
Public Class Updates

    ' Over https, so the version and the link are the update server's own.
    Private Const m_URL As String = "https://updates.example/download/desktopcaptureversion.xml"
    Private m_Version As Version = New Version(0, 0, 0, 0)
    Private m_Link As String

    Public Sub New()
        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, references inside the document to outside resources are not fetched.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(m_URL)
        ' The // paths take the first matching element at any depth; New Version throws on text
        ' not in major.minor[.build[.revision]] form.
        Dim elm As Xml.XmlNode = xmlDoc.SelectSingleNode("//version")
        If Not elm Is Nothing Then
            m_Version = New Version(elm.InnerText)
            elm = xmlDoc.SelectSingleNode("//url")
            If Not elm Is Nothing Then
                m_Link = elm.InnerText
            Else
                Throw New Exception("XML does not contain link information.")
            End If
        Else
            Throw New Exception("XML does not contain version information.")
        End If
    End Sub

    Public ReadOnly Property VersionString As String
        Get
            Return "Update Available " & m_Version.ToString
        End Get
    End Property

    Public Function IsUpdateAvailable() As Boolean
        ' Version compares component by component, and an absent component counts lower: a server
        ' value of 1.2 is older than a program version of 1.2.0.0.
        If m_Version > My.Application.Info.Version Then Return True
        Return False
    End Function

    Public Shared Sub BrowseLink(url As String)
        Dim target As Uri = Nothing
        ' Only absolute http or https addresses pass; a relative path or a file: URI throws.
        If Not Uri.TryCreate(url, UriKind.Absolute, target) OrElse
           (target.Scheme <> Uri.UriSchemeHttp AndAlso target.Scheme <> Uri.UriSchemeHttps) Then
            Throw New ArgumentException("Link is not a web address.", "url")
        End If

        Dim psi As New System.Diagnostics.ProcessStartInfo
        ' Shell execute hands the address to the system's default handler for web links.
        psi.UseShellExecute = True
        psi.FileName = target.AbsoluteUri
        System.Diagnostics.Process.Start(psi)
    End Sub

    Public ReadOnly Property Version As Version
        Get
            Return m_Version
        End Get
    End Property

    Public ReadOnly Property Link As String
        Get
            Return m_Link
        End Get
    End Property

End Class
