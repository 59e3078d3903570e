''' <summary>
''' Abstract display whose rectangle comes from subclasses. By default Name is the one-based index,
''' so index 0 gives Display1, and UniqueID is the zero-based index. The capture server names each
''' display's sender with Name.
''' </summary>
Public MustInherit Class DesktopDisplay

    Private m_Index As Integer

    Public MustOverride Function GetRectangle() As Rectangle

    Public Sub New(displayIndex As Integer)
        m_Index = displayIndex
    End Sub

    Public ReadOnly Property Index As Integer
        Get
            Return m_Index
        End Get
    End Property

    Public Overridable ReadOnly Property Name As String
        Get
            Return "Display" + (m_Index + 1).ToString
        End Get
    End Property

    Public Overridable ReadOnly Property UniqueID As Int64
        Get
            Return m_Index
        End Get
    End Property

End Class
