' Parses a binary parameter file into an ordered list of named entries, with case-insensitive
' lookup and a text dump. Both Loadsfo overloads check a 20-byte header and then handle each entry
' in turn. For each one they seek to its 16-byte index record and read it through Param.Load. They
' follow its offsets into the key table for the null-terminated name and into the data table for
' the value. Values are kept as strings: decimal for 32-bit integers, decoded UTF-8 text, or
' uppercase hex for other types. Every load appends to paramList without clearing it, and
' GetParam, ContainsParam and ToString all read that shared list.
Imports System.IO
Imports System.Text

Public Class SfoLoader
    Public paramList As New List(Of Param)()

    ''' <summary>
    ''' One index record plus its decoded name and value; padding is set only on the last entry
    ''' read.
    ''' </summary>
    Public Class Param
        Public nameOffset As UShort = 0
        Public nameType As Byte = 4
        Public dataType As Byte
        Public dataLength As UInteger = 0
        Public dataCapacity As UInteger
        Public dataOffset As UInteger
        Public name As String
        Public data As Object
        Public padding As Integer

        ''' <summary>
        ''' Codes compared against dataType; any other type code is kept as hex.
        ''' </summary>
        Public Enum Type
            [String] = 2
            [UInt32] = 4
        End Enum

        ''' <summary>
        ''' Reads exactly 16 bytes in record order (2+1+1+4+4+4), matching the 0x10 stride the
        ''' loaders seek by.
        ''' </summary>
        Public Sub Load(ByVal br As BinaryReader)
            nameOffset = br.ReadUInt16()
            nameType = br.ReadByte()
            dataType = br.ReadByte()
            dataLength = br.ReadUInt32()
            dataCapacity = br.ReadUInt32()
            dataOffset = br.ReadUInt32()
        End Sub
    End Class

    Public Sub Loadsfo(ByVal sfoStream As Stream)
        ' Disposing the reader at the end also closes the caller's stream; format and read errors
        ' propagate to the caller.
        Using br As BinaryReader = New BinaryReader(sfoStream)

            If br.ReadUInt32() <> &H46535000UI OrElse br.ReadUInt32() <> &H101UI Then
                Throw New Exception("Not a SFO file!")
            End If

            Dim keyTableOffset As UInteger = br.ReadUInt32()
            Dim dataTableOffset As UInteger = br.ReadUInt32()
            Dim numEntries As UInteger = br.ReadUInt32()

            For index As Integer = 0 To numEntries - 1
                Dim sfoParam As Param = New Param()
                ' The header is five 32-bit fields, so record i starts at 20 + 16*i, e.g. the
                ' third record (index 2) at 52.
                br.BaseStream.Seek(20 + index * &H10I, SeekOrigin.Begin)

                sfoParam.Load(br)
                br.BaseStream.Seek(keyTableOffset + sfoParam.nameOffset, SeekOrigin.Begin)

                'read until param name ending is reached
                Do
                Loop While br.ReadByte() <> &H0I

                'get length of name
                Dim nameLength As Long = br.BaseStream.Position - keyTableOffset - CInt(sfoParam.nameOffset) - 1L
                ' The scan leaves the position one past the terminator, so with the key table at
                ' 0x100, nameOffset 0 and name TITLE it stops at 0x106 and the length is 5.
                ' Seeking back lets the name be read without its null.
                br.BaseStream.Seek(keyTableOffset + sfoParam.nameOffset, SeekOrigin.Begin)
                sfoParam.name = Encoding.UTF8.GetString(br.ReadBytes(CInt(nameLength)))
                br.BaseStream.Seek(dataTableOffset + sfoParam.dataOffset, SeekOrigin.Begin)

                ' Only for the last entry: the gap between the end of its name and the data table.
                ' For example, key table 0x100, nameOffset 0x20, a 7-character name and data table
                ' 0x130 give 9; name.Length counts characters.
                If index + 1 = numEntries Then
                    sfoParam.padding = CInt(dataTableOffset - (keyTableOffset + sfoParam.nameOffset + sfoParam.name.Length))
                End If

                If sfoParam.dataType = Param.Type.UInt32 Then
                    sfoParam.data = br.ReadUInt32().ToString()
                ElseIf sfoParam.dataType = Param.Type.String Then

                    ' At capacity 0x80 the whole stored length is read and embedded nulls are
                    ' removed; otherwise length minus one drops the trailing terminator.
                    If sfoParam.dataCapacity = &H80UI Then
                        sfoParam.data = Encoding.UTF8.GetString(ReadBytesBounded(br, CInt(sfoParam.dataLength))).Replace(vbNullChar, "")
                    Else
                        sfoParam.data = Encoding.UTF8.GetString(ReadBytesBounded(br, CInt(sfoParam.dataLength) - 1))
                    End If
                Else
                    sfoParam.data = BytesToHex(ReadBytesBounded(br, CInt(sfoParam.dataLength)))
                End If

                paramList.Add(sfoParam)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Unlike the stream overload, this does nothing for a missing path and reports failures in a
    ''' message box instead of throwing. Entries read before a failure stay in paramList.
    ''' </summary>
    Public Sub Loadsfo(ByVal sfoFile As String)
        Try

            If File.Exists(sfoFile) Then

                Using br As BinaryReader = New BinaryReader(File.OpenRead(sfoFile))

                    If br.ReadUInt32() <> &H46535000UI OrElse br.ReadUInt32() <> &H101UI Then
                        Throw New Exception("Not a SFO file!")
                    End If

                    Dim keyTableOffset As UInteger = br.ReadUInt32()
                    Dim dataTableOffset As UInteger = br.ReadUInt32()
                    Dim numEntries As UInteger = br.ReadUInt32()

                    For index As Integer = 0 To numEntries - 1
                        Dim sfoParam As Param = New Param()
                        br.BaseStream.Seek(20 + index * &H10I, SeekOrigin.Begin)

                        sfoParam.Load(br)
                        br.BaseStream.Seek(keyTableOffset + sfoParam.nameOffset, SeekOrigin.Begin)

                        'read until param name ending is reached
                        Do
                        Loop While br.ReadByte() <> &H0I

                        'get length of name
                        Dim nameLength As Long = br.BaseStream.Position - keyTableOffset - CInt(sfoParam.nameOffset) - 1L
                        br.BaseStream.Seek(keyTableOffset + sfoParam.nameOffset, SeekOrigin.Begin)
                        sfoParam.name = Encoding.UTF8.GetString(br.ReadBytes(CInt(nameLength)))
                        br.BaseStream.Seek(dataTableOffset + sfoParam.dataOffset, SeekOrigin.Begin)

                        If index + 1 = numEntries Then
                            sfoParam.padding = CInt(dataTableOffset - (keyTableOffset + sfoParam.nameOffset + sfoParam.name.Length))
                        End If

                        If sfoParam.dataType = Param.Type.UInt32 Then
                            sfoParam.data = br.ReadUInt32().ToString()
                        ElseIf sfoParam.dataType = Param.Type.String Then

                            If sfoParam.dataCapacity = &H80UI Then
                                sfoParam.data = Encoding.UTF8.GetString(ReadBytesBounded(br, CInt(sfoParam.dataLength))).Replace(vbNullChar, "")
                            Else
                                sfoParam.data = Encoding.UTF8.GetString(ReadBytesBounded(br, CInt(sfoParam.dataLength) - 1))
                            End If
                        Else
                            sfoParam.data = BytesToHex(ReadBytesBounded(br, CInt(sfoParam.dataLength)))
                        End If

                        paramList.Add(sfoParam)
                    Next
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Function BytesToHex(ByVal bytes_Input As Byte()) As String
        ' Each byte becomes two uppercase hex digits, zero-padded, e.g. 0x0A gives "0A" and 0xFF
        ' gives "FF".
        Dim sb_Output As New StringBuilder(bytes_Input.Length * 2)

        For Each byte_Current As Byte In bytes_Input

            If Hex(byte_Current).Length = 1 Then
                sb_Output.Append("0" & Hex(byte_Current))
            Else
                sb_Output.Append("" & Hex(byte_Current))
            End If

        Next

        Return sb_Output.ToString()
    End Function

    ''' <summary>
    ''' Clamps count to the bytes left in the stream, so a length running past the end yields a
    ''' shorter array.
    ''' </summary>
    Private Shared Function ReadBytesBounded(ByVal br As BinaryReader, ByVal count As Integer) As Byte()
        Dim remaining As Long = br.BaseStream.Length - br.BaseStream.Position
        If count > remaining Then
            count = CInt(Math.Max(0L, remaining))
        End If
        Return br.ReadBytes(count)
    End Function

    ''' <summary>
    ''' Matches names ignoring case and returns the first hit. On a miss it returns a fresh Param
    ''' whose name and data are Nothing.
    ''' </summary>
    Public Function GetParam(ByVal name As String) As Param

        For Each sfoParam As Param In paramList

            If sfoParam.name.ToUpper() = name.ToUpper() Then
                Return sfoParam
            End If
        Next

        Return New Param()
    End Function

    ''' <summary>
    ''' True only when the found value is non-empty text. A miss gives Nothing, which CStr turns
    ''' into an empty string, and any conversion failure is swallowed into False.
    ''' </summary>
    Public Function ContainsParam(ByVal name As String) As Boolean

        Try

            If Not String.IsNullOrEmpty(CStr(GetParam(name).data)) Then
                Return True
            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' One line per entry in load order: the name padded to 16 columns, then " : " and the value.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder()

        For Each sfoParam As Param In paramList
            sb.Append(FormatSeparators(sfoParam.name)).Append(" : ").Append(sfoParam.data).AppendLine()
        Next

        Return sb.ToString()
    End Function

    Private Function FormatSeparators(ByVal str As String) As String
        Dim sb As New StringBuilder()
        sb.Append(str)

        ' Names of 16 or more characters come back unchanged.
        While sb.ToString().Length < 16
            sb.Append(" ")
        End While

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Round-trips through an ASCII encoder whose replacement is empty, so characters outside ASCII
    ''' are dropped rather than substituted.
    ''' </summary>
    Private Function ConvertToAscii(ByVal str As String)
        Return Encoding.ASCII.GetString(Encoding.Convert(Encoding.UTF8, Encoding.GetEncoding(Encoding.ASCII.EncodingName, New EncoderReplacementFallback(String.Empty), New DecoderExceptionFallback()), Encoding.UTF8.GetBytes(str)))
    End Function
End Class
