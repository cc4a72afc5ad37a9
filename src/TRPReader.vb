Imports System.IO
Imports System.Text

''' <summary>
''' Reads a trophy file (.trp, big-endian): a 0x40-byte header (magic 0xDCA24D00, version, file
''' size, entry count, entry size) followed by 0x40-byte entries, each a NUL-padded 32-byte name,
''' a data offset and a data size. A file with another magic holds no entries.
''' </summary>
Public Class TRPReader
    Private m_bytes As Byte()
    Private m_entries As New List(Of Names)

    Public Sub Load(ByVal bytes As Byte())
        m_bytes = bytes
        m_entries.Clear()
        Using br As New BinaryReader(New MemoryStream(bytes))
            If ReadUInt32(br) <> &HDCA24D00UI Then Return
            br.BaseStream.Seek(&H10, SeekOrigin.Begin)
            Dim count As UInteger = ReadUInt32(br)
            Dim size As UInteger = ReadUInt32(br)
            For i As Integer = 0 To CInt(count) - 1
                br.BaseStream.Seek(&H40 + i * size, SeekOrigin.Begin)
                Dim name As String = Encoding.ASCII.GetString(br.ReadBytes(32)).TrimEnd(ControlChars.NullChar)
                Dim offset As ULong = ReadUInt64(br)
                m_entries.Add(New Names(i, offset, ReadUInt64(br), name))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The named entry's bytes, cut at the end of the file, or Nothing when no entry has that name.
    ''' </summary>
    Public Function ExtractFileToMemory(ByVal name As String) As Byte()
        Dim entry As Names = m_entries.Find(Function(n) n.Name = name)
        If entry Is Nothing OrElse entry.Offset > CULng(m_bytes.Length) Then Return Nothing
        Dim data As Byte() = New Byte(CInt(Math.Min(entry.Size, CULng(m_bytes.Length) - entry.Offset)) - 1) {}
        Array.Copy(m_bytes, CLng(entry.Offset), data, 0, data.Length)
        Return data
    End Function
End Class
