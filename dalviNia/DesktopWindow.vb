''' <summary>
''' Abstract window with a 64-bit ID and a name fixed at construction. The capture server matches
''' windows across polls by UniqueID and reads GetRectangle on each pass.
''' </summary>
Public MustInherit Class DesktopWindow

    Protected m_UniqueID As Int64
    Private m_Name As String

    Public MustOverride Function GetRectangle() As Rectangle

    Public Sub New(id As Int64, name As String)
        m_UniqueID = id
        m_Name = name
    End Sub

    Public ReadOnly Property UniqueID As Int64
        Get
            Return m_UniqueID
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

End Class
