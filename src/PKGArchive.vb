' Describes one listed entry as either a file or a folder, with its parent folder, name, full path
' and a size held as text.
Imports System.Windows.Forms
Imports System.IO
Public Class PKGArchive
    Public Enum DataType
        File = 0
        Folder = 1
    End Enum
    Public Folder As String
    Public Name As String
    Public FullPath As String
    Public Type As DataType
    Public Size As String

    Public Sub New(ByVal m_Folder As String, ByVal m_Name As String, ByVal m_FullPath As String, ByVal m_Type As DataType, ByVal m_Size As String)
        Folder = m_Folder
        Name = m_Name
        FullPath = m_FullPath
        Size = m_Size
        Type = m_Type
    End Sub
End Class
