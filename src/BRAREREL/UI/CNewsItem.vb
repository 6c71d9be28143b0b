' Holds one news entry as four separate strings: title, date, link and description. Each property
' reads and writes its own field without checking or converting it, so NewsDate keeps whatever
' text it is given rather than a parsed date.
Namespace BRAREREL.UI
Public Class CNewsItem
    Dim m_title As String
    Dim m_date As String
    Dim m_link As String
    Dim m_description As String

    Public Property Title() As String
        Get
            Return m_title
        End Get
        Set(ByVal Value As String)
            m_title = Value
        End Set
    End Property
    Public Property NewsDate() As String
        Get
            Return m_date
        End Get
        Set(ByVal Value As String)
            m_date = Value
        End Set
    End Property
    Public Property Link() As String
        Get
            Return m_link
        End Get
        Set(ByVal Value As String)
            m_link = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_description
        End Get
        Set(ByVal Value As String)
            m_description = Value
        End Set
    End Property
End Class
End Namespace
