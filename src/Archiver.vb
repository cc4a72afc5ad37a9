''' <summary>
''' Holds one entry's index, name, offset, size and bytes; the constructor converts the unsigned
''' size to Long, which overflows above Long.MaxValue.
''' </summary>
Public Class Archiver
    Public Index As Integer
    Public Name As String
    Public Offset As Long
    Public Size As Long
    Public Bytes As Byte()

    Public Sub New(ByVal m_Index As Integer, ByVal m_Name As String, ByVal m_Offset As UInteger, ByVal m_Size As ULong, ByVal m_Bytes As Byte())
        Index = m_Index
        Name = m_Name
        Size = CLng(m_Size)
        Offset = m_Offset
        Bytes = m_Bytes
    End Sub
End Class
