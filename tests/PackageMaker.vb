Imports System.Drawing
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Writes a package in the layout the viewer reads (big-endian header, 32-byte entry records,
''' names entry, param.sfo, icon0.png and trophy/trophy00.trp), with a digests entry holding each
''' entry's SHA-256 and an image key whose first 16 bytes are the passcode.
''' </summary>
Friend Class PackageMaker
    Public ContentId As String = "UP0000-CUSA12345_00-TESTPACKAGE00000"
    Public Title As String = "Test Game"
    Public Category As String = "gd"
    Public AppVer As String = "01.00"
    Public Official As Boolean = True
    Public Debug As Boolean = False
    Public Icon0 As Boolean = True
    Public Trophy As Boolean = True
    Public Passcode As Byte() = New Byte(15) {}
    ''' <summary>The package size at 0x430; -1 writes the file's own length.</summary>
    Public SizeField As Long = -1

    Public Shared ReadOnly IconColor As Color = Color.FromArgb(255, 200, 40, 40)
    Public Shared ReadOnly TrophyIconColor As Color = Color.FromArgb(255, 40, 40, 200)

    Public Function Write(ByVal path As String) As String
        ' Each entry is (id, name, data); the first five carry no name.
        Dim entries As New List(Of Tuple(Of UInteger, String, Byte()))
        entries.Add(Tuple.Create(&H1UI, "", New Byte() {}))
        entries.Add(Tuple.Create(&H10UI, "", Enumerable.Repeat(CByte(&H11), 64).ToArray))
        ' The image key is the 16 passcode bytes followed by 16 zero bytes, 32 in all.
        entries.Add(Tuple.Create(&H20UI, "", Passcode.Concat(New Byte(15) {}).ToArray))
        entries.Add(Tuple.Create(&H80UI, "", Enumerable.Repeat(CByte(&H22), 32).ToArray))
        entries.Add(Tuple.Create(&H100UI, "", Enumerable.Repeat(CByte(&H33), 32).ToArray))
        Dim named As New List(Of Tuple(Of UInteger, String, Byte()))
        named.Add(Tuple.Create(&H1000UI, "param.sfo", Sfo()))
        If Icon0 Then named.Add(Tuple.Create(&H1200UI, "icon0.png", Png(IconColor)))
        If Trophy Then named.Add(Tuple.Create(&H1400UI, "trophy/trophy00.trp", Trp("ICON0.PNG", Png(TrophyIconColor))))
        ' The names blob starts with a zero byte so offset 0 reads as an empty name; each name is
        ' appended with a NUL and its start recorded, e.g. param.sfo at 1, icon0.png at 11,
        ' trophy/trophy00.trp at 21.
        Dim names As New List(Of Byte) From {0}
        ' Six zeros cover the five unnamed entries and the names entry, which is added next, so
        ' nameoffsets(i) lines up with entries(i) once the named entries follow.
        Dim nameoffsets As New List(Of Integer) From {0, 0, 0, 0, 0, 0}
        For Each n In named
            nameoffsets.Add(names.Count)
            names.AddRange(Encoding.ASCII.GetBytes(n.Item2 & vbNullChar))
        Next
        entries.Add(Tuple.Create(&H200UI, "", names.ToArray))
        entries.AddRange(named)
        ' Each entry contributes 32 digest bytes in entry order; the digests entry itself gets
        ' zeros and only then receives the finished list, so no other hash changes.
        Using sha As SHA256 = SHA256.Create()
            Dim digests As New List(Of Byte)
            For Each e In entries
                digests.AddRange(If(e.Item1 = &H1UI, New Byte(31) {}, sha.ComputeHash(e.Item3)))
            Next
            entries(0) = Tuple.Create(&H1UI, "", digests.ToArray)
        End Using
        Const table As Integer = &H1000
        Dim data As New MemoryStream
        Dim records As New MemoryStream
        ' Data starts after the 0x1000 header, 32 bytes per record and one extra 32-byte zero
        ' block; with all nine entries that is 0x1000 + 32 * 10 = 0x1140.
        Dim offset As Integer = table + 32 * (entries.Count + 1)
        For i As Integer = 0 To entries.Count - 1
            ' Each record is 32 bytes: id, name offset, 8 zero bytes, data offset, data size, 8
            ' zero bytes.
            BE(records, entries(i).Item1, 4) : BE(records, nameoffsets(i), 4) : BE(records, 0, 8)
            BE(records, offset + data.Length, 4) : BE(records, entries(i).Item3.Length, 4) : BE(records, 0, 8)
            data.Write(entries(i).Item3, 0, entries(i).Item3.Length)
            ' "-length And 15" is the count of bytes to the next multiple of 16, e.g. a length of
            ' 70 gets 10 bytes of padding.
            data.Write(New Byte(15) {}, 0, CInt(-data.Length And 15))
        Next
        ' The header is a fixed 0x1000-byte zeroed buffer; fields are written at set positions and
        ' the gaps stay zero.
        Dim header As New MemoryStream(New Byte(table - 1) {})
        BE(header, &H7F434E54, 4)
        BE(header, If(Official, &H8100, 0), 2)
        header.Position = &H10 : BE(header, entries.Count, 4)
        header.Position = &H18 : BE(header, table, 4)
        ' Exactly 36 bytes are copied, so ContentId must be at least 36 ASCII characters.
        header.Position = &H40 : header.Write(Encoding.ASCII.GetBytes(ContentId), 0, 36)
        header.Position = &H77 : BE(header, If(Debug, &H1E43, 0), 2)
        ' By default the size field is the full file length: header, records, the 32-byte block
        ' and the data, matching what is written below.
        header.Position = &H430 : BE(header, If(SizeField >= 0, SizeField, table + records.Length + 32 + data.Length), 8)
        Using f As FileStream = File.Create(path)
            header.WriteTo(f) : records.WriteTo(f) : f.Write(New Byte(31) {}, 0, 32) : data.WriteTo(f)
        End Using
        Return path
    End Function

    Private Shared Sub BE(ByVal s As Stream, ByVal value As Long, ByVal size As Integer)
        ' Writes the low size bytes of value, most significant first; e.g. 0x1234 with size 4
        ' gives 00 00 12 34.
        For i As Integer = size - 1 To 0 Step -1
            s.WriteByte(CByte((value >> (8 * i)) And 255))
        Next
    End Sub

    Public Shared Function Png(ByVal color As Color) As Byte()
        ' An 8×8 image filled with one colour; the tests read pixel (4, 4) to tell the colours
        ' apart.
        Using bmp As New Bitmap(8, 8), ms As New MemoryStream
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(color)
            End Using
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>A trophy file holding one named entry.</summary>
    Public Shared Function Trp(ByVal name As String, ByVal bytes As Byte()) As Byte()
        Dim ms As New MemoryStream
        ' Header words: a fixed first value, 3, the total length (0x80 plus the data), one entry,
        ' and the entry table at 0x40.
        BE(ms, &HDCA24D00UI, 4) : BE(ms, 3, 4) : BE(ms, &H80 + bytes.Length, 8) : BE(ms, 1, 4) : BE(ms, &H40, 4)
        ms.Position = &H40
        ' The name is padded with NULs and exactly 32 bytes are written.
        ms.Write(Encoding.ASCII.GetBytes(name.PadRight(32, vbNullChar)), 0, 32)
        ' The single entry record: data at 0x80, its length, then zero.
        BE(ms, &H80, 8) : BE(ms, bytes.Length, 8) : BE(ms, 0, 4)
        ' Setting Position past the end of a MemoryStream and then writing fills the gap with
        ' zeros.
        ms.Position = &H80
        ms.Write(bytes, 0, bytes.Length)
        Return ms.ToArray
    End Function

    ''' <summary>param.sfo (little-endian): strings as UTF-8, SYSTEM_VER as UInt32.</summary>
    Private Function Sfo() As Byte()
        Dim params = New List(Of Tuple(Of String, Object)) From {
            Tuple.Create(Of String, Object)("APP_VER", AppVer), Tuple.Create(Of String, Object)("CATEGORY", Category),
            Tuple.Create(Of String, Object)("CONTENT_ID", ContentId), Tuple.Create(Of String, Object)("SYSTEM_VER", &H5050000UI),
            Tuple.Create(Of String, Object)("TITLE", Title), Tuple.Create(Of String, Object)("TITLE_ID", ContentId.Substring(7, 9)),
            Tuple.Create(Of String, Object)("VERSION", "01.00")}
        Dim index As New MemoryStream, keys As New MemoryStream, data As New MemoryStream
        Dim w As New BinaryWriter(index)
        For Each p In params
            ' UInteger values become 4 little-endian bytes with format &H404; strings become UTF-8
            ' plus a NUL with format &H204.
            Dim value As Byte() = If(TypeOf p.Item2 Is UInteger, BitConverter.GetBytes(CUInt(p.Item2)), Encoding.UTF8.GetBytes(p.Item2 & vbNullChar))
            ' Capacity rounds the length up to a multiple of 4, e.g. "01.00" plus NUL is 6 bytes,
            ' so 8.
            Dim capacity As Integer = ((value.Length + 3) \ 4) * 4
            w.Write(CUShort(keys.Length)) : w.Write(CUShort(If(TypeOf p.Item2 Is UInteger, &H404, &H204)))
            w.Write(value.Length) : w.Write(capacity) : w.Write(CInt(data.Length))
            ' p.Item1.Length + 1 counts bytes, which holds because keys are ASCII.
            keys.Write(Encoding.ASCII.GetBytes(p.Item1 & vbNullChar), 0, p.Item1.Length + 1)
            data.Write(value, 0, value.Length) : data.Write(New Byte(3) {}, 0, capacity - value.Length)
        Next
        ' The key table is padded to a multiple of 4 so the data table starts aligned.
        keys.Write(New Byte(3) {}, 0, CInt(-keys.Length And 3))
        Dim ms As New MemoryStream
        Dim hw As New BinaryWriter(ms)
        ' A 20-byte header of five little-endian Int32s; each index entry is 16 bytes, so with 7
        ' params the keys start at 20 + 112 = 132.
        hw.Write(&H46535000) : hw.Write(&H101) : hw.Write(CInt(20 + index.Length)) : hw.Write(CInt(20 + index.Length + keys.Length)) : hw.Write(params.Count)
        index.WriteTo(ms) : keys.WriteTo(ms) : data.WriteTo(ms)
        Return ms.ToArray
    End Function
End Class
