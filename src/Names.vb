''' <summary>
''' Plain record of an entry's index, unsigned offset and size, and name, filled by the constructor.
''' </summary>
Friend Class Names
    Public Index As Integer
    Public Offset As ULong
    Public Size As ULong
    Public Name As String

    Public Sub New(ByVal m_Index As Integer, ByVal m_Offset As ULong, ByVal m_Size As ULong, ByVal m_Name As String)
        Index = m_Index
        Offset = m_Offset
        Size = m_Size
        Name = m_Name
    End Sub
End Class
