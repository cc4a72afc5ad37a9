''' <summary>
''' Read-only record of a package's content ID, title ID, QA digest, SHA-1 hash, type, state, full
''' path, size and real size. Values enter only through the nine-argument constructor and are
''' exposed by properties that have no setters, and the fields are private, so an instance cannot
''' change after it is built. The parameterless constructor leaves every string Nothing and both
''' sizes zero, so callers reading such an instance must handle null strings. Size and RealSize are
''' stored independently, and nothing here relates one to the other.
''' </summary>
Public Class PKGProperties
    Private m_ContentID As String
    Private m_TitleID As String
    Private m_QADigest As String
    Private m_SHA1Hash As String
    Private m_Type As String
    Private m_State As String
    Private m_FullPath As String
    Private m_Size As ULong
    Private m_RealSize As ULong

    Sub New()

    End Sub

    Sub New(ByVal ContentID As String, ByVal TitleID As String, ByVal QADigest As String, ByVal SHA1Hash As String, ByVal Type As String, ByVal State As String, ByVal FullPath As String, ByVal Size As ULong, ByVal RealSize As ULong)
        m_ContentID = ContentID
        m_TitleID = TitleID
        m_QADigest = QADigest
        m_SHA1Hash = SHA1Hash
        m_Type = Type
        m_State = State
        m_FullPath = FullPath
        m_Size = Size
        m_RealSize = RealSize
    End Sub

    ReadOnly Property ContentID() As String
        Get
            Return m_ContentID
        End Get
    End Property

    ReadOnly Property TitleID() As String
        Get
            Return m_TitleID
        End Get
    End Property

    ReadOnly Property QADigest() As String
        Get
            Return m_QADigest
        End Get
    End Property

    ReadOnly Property SHA1Hash() As String
        Get
            Return m_SHA1Hash
        End Get
    End Property

    ReadOnly Property Type() As String
        Get
            Return m_Type
        End Get
    End Property

    ReadOnly Property State() As String
        Get
            Return m_State
        End Get
    End Property

    ReadOnly Property FullPath() As String
        Get
            Return m_FullPath
        End Get
    End Property

    ReadOnly Property Size() As ULong
        Get
            Return m_Size
        End Get
    End Property

    ReadOnly Property RealSize() As ULong
        Get
            Return m_RealSize
        End Get
    End Property
End Class
