' Stand-in for the package publishing tool (ps4pub.exe) that the viewer unpacks from its .dat
' file and runs. The real tool decrypts a package's image with its passcode; this one cannot. It
' works on what a package holds in the clear: the entry table and the names entry. It lists,
' extracts and verifies the named entries under folder Sc0, and shows the encrypted image as
' folder Image0 holding only its sce_sys folder, with no files. Each command asks for the passcode,
' taken to be the first 16 bytes of the image key entry (id 0x0020) as 32 hex digits, or 32 zeros
' without one.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Module Program
    Private Class Entry
        Public Id As UInteger
        Public Name As String
        Public Offset As Long
        Public Size As Long
    End Class

    Private m_package As String
    Private m_entries As New List(Of Entry)

    Function Main(ByVal args As String()) As Integer
        Console.Out.NewLine = vbCrLf
        Dim passcode As String = Nothing
        Dim positional As New List(Of String)
        Dim i As Integer = 1
        While i < args.Length
            If args(i) = "--passcode" Then
                passcode = args(i + 1)
                i += 1
            ElseIf args(i).StartsWith("--") Then
                i += 1
            Else
                positional.Add(args(i))
            End If
            i += 1
        End While
        Try
            ' "PKG:INPATH" names one path inside the package.
            Dim inpath As String = Nothing
            m_package = positional(0)
            If Not File.Exists(m_package) AndAlso m_package.LastIndexOf(":"c) > 0 Then
                inpath = m_package.Substring(m_package.LastIndexOf(":"c) + 1).Trim("/"c)
                m_package = m_package.Substring(0, m_package.LastIndexOf(":"c))
            End If
            ReadEntries()
            Select Case args(0)
                Case "img_file_list"
                    If Not CheckPasscode(passcode) Then Return 1
                    ListContents()
                    Return 0
                Case "img_extract"
                    If Not CheckPasscode(passcode) Then Return 1
                    Return Extract(inpath, positional(1))
                Case "img_verify"
                    If Not CheckPasscode(passcode) Then Return 1
                    Return Verify()
            End Select
            Console.WriteLine("Error: unknown command " & args(0))
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
        End Try
        Return 1
    End Function

    Private Function ReadUInt(ByVal br As BinaryReader, ByVal size As Integer) As ULong
        Dim value As ULong = 0
        For Each b As Byte In br.ReadBytes(size)
            value = (value << 8) Or b
        Next
        Return value
    End Function

    ''' <summary>
    ''' Reads the entry table (count at 0x10, offset at 0x18, 32-byte records) and names each
    ''' record by its name offset into the names entry (id 0x0200); offset 0 is the empty name.
    ''' </summary>
    Private Sub ReadEntries()
        Using br As New BinaryReader(File.OpenRead(m_package))
            If ReadUInt(br, 4) <> &H7F434E54UL Then Throw New Exception("Not a package: " & m_package)
            br.BaseStream.Seek(&H10, SeekOrigin.Begin)
            Dim count As Integer = CInt(ReadUInt(br, 4))
            br.BaseStream.Seek(&H18, SeekOrigin.Begin)
            Dim table As Long = CLng(ReadUInt(br, 4))
            Dim nameoffsets As New List(Of Integer)
            For n As Integer = 0 To count - 1
                br.BaseStream.Seek(table + n * 32, SeekOrigin.Begin)
                Dim e As New Entry With {.Id = CUInt(ReadUInt(br, 4))}
                nameoffsets.Add(CInt(ReadUInt(br, 4)))
                br.BaseStream.Seek(8, SeekOrigin.Current)
                e.Offset = CLng(ReadUInt(br, 4))
                e.Size = CLng(ReadUInt(br, 4))
                m_entries.Add(e)
            Next
            Dim names As Entry = m_entries.Find(Function(e) e.Id = &H200UI)
            Dim table_names As Byte() = If(names Is Nothing, New Byte() {}, ReadData(names))
            For n As Integer = 0 To count - 1
                Dim start As Integer = nameoffsets(n)
                Dim finish As Integer = start
                While finish < table_names.Length AndAlso table_names(finish) <> 0
                    finish += 1
                End While
                m_entries(n).Name = If(start < table_names.Length, Encoding.ASCII.GetString(table_names, start, finish - start), "")
            Next
        End Using
    End Sub

    Private Function ReadData(ByVal e As Entry) As Byte()
        Using fs As FileStream = File.OpenRead(m_package)
            fs.Seek(e.Offset, SeekOrigin.Begin)
            Dim data As Byte() = New Byte(CInt(Math.Max(0, Math.Min(e.Size, fs.Length - e.Offset))) - 1) {}
            fs.Read(data, 0, data.Length)
            Return data
        End Using
    End Function

    Private Function CheckPasscode(ByVal passcode As String) As Boolean
        Dim key As Entry = m_entries.Find(Function(e) e.Id = &H20UI)
        Dim expected As String = If(key Is Nothing, New String("0"c, 32), BitConverter.ToString(ReadData(key), 0, 16).Replace("-", ""))
        If String.Equals(passcode, expected, StringComparison.OrdinalIgnoreCase) Then Return True
        Console.WriteLine("Passcode mismatch.")
        Return False
    End Function

    ''' <summary>
    ''' Every folder and file of the package, as "Sc0/..." and "Image0/..." paths.
    ''' </summary>
    Private Function Contents() As SortedDictionary(Of String, Entry)
        Dim paths As New SortedDictionary(Of String, Entry)(StringComparer.Ordinal)
        paths("Sc0") = Nothing
        paths("Image0") = Nothing
        paths("Image0/sce_sys") = Nothing
        For Each e As Entry In m_entries.FindAll(Function(x) x.Name <> "")
            Dim path As String = "Sc0/" & e.Name
            paths(path) = e
            While path.LastIndexOf("/"c) > 3
                path = path.Substring(0, path.LastIndexOf("/"c))
                paths(path) = Nothing
            End While
        Next
        Return paths
    End Function

    Private Sub ListContents()
        Dim stamp As String = File.GetLastWriteTime(m_package).ToString("yyyy-MM-dd HH:mm:ss")
        For Each p In Contents()
            If p.Value Is Nothing Then
                Console.WriteLine("D" & "0".PadLeft(13) & " " & New String(" "c, 19) & " " & p.Key)
            Else
                Console.WriteLine("F" & p.Value.Size.ToString.PadLeft(13) & " " & stamp & " " & p.Key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' No inpath writes the whole package under the folder outpath. An inpath naming a file writes
    ''' it to the file outpath; one naming a folder writes what it holds under the folder outpath.
    ''' </summary>
    Private Function Extract(ByVal inpath As String, ByVal outpath As String) As Integer
        Dim paths As SortedDictionary(Of String, Entry) = Contents()
        Dim prefix As String = ""
        If inpath IsNot Nothing Then
            If Not paths.ContainsKey(inpath) Then
                Console.WriteLine("Error: " & inpath & " is not in the package.")
                Return 1
            End If
            If paths(inpath) IsNot Nothing Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(outpath)))
                File.WriteAllBytes(outpath, ReadData(paths(inpath)))
                Console.WriteLine("Image extract succeeded")
                Return 0
            End If
            prefix = inpath & "/"
        End If
        Directory.CreateDirectory(outpath)
        For Each p In paths
            If Not p.Key.StartsWith(prefix) Then Continue For
            Dim target As String = Path.Combine(outpath, p.Key.Substring(prefix.Length).Replace("/"c, Path.DirectorySeparatorChar))
            If p.Value Is Nothing Then
                Directory.CreateDirectory(target)
            Else
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.WriteAllBytes(target, ReadData(p.Value))
            End If
        Next
        Console.WriteLine("Image extract succeeded")
        Return 0
    End Function

    ''' <summary>
    ''' Checks the file's length against the package size at 0x430, and each entry's SHA-256
    ''' against the digests entry (id 0x0001), one 32-byte digest per record in table order.
    ''' </summary>
    Private Function Verify() As Integer
        Dim faults As Integer = 0
        Using br As New BinaryReader(File.OpenRead(m_package))
            br.BaseStream.Seek(&H430, SeekOrigin.Begin)
            Dim size As ULong = ReadUInt(br, 8)
            If size <> CULng(br.BaseStream.Length) Then
                Console.WriteLine("Package size " & size & " does not match the file's length " & br.BaseStream.Length & ".")
                faults += 1
            End If
        End Using
        Dim digests As Entry = m_entries.Find(Function(e) e.Id = &H1UI)
        If digests Is Nothing Then
            Console.WriteLine("The package has no digests entry.")
            faults += 1
        Else
            Dim table As Byte() = ReadData(digests)
            Using sha As SHA256 = SHA256.Create()
                For n As Integer = 0 To m_entries.Count - 1
                    If m_entries(n) Is digests Then Continue For
                    Dim digest As Byte() = sha.ComputeHash(ReadData(m_entries(n)))
                    If table.Length < (n + 1) * 32 OrElse Not digest.SequenceEqual(table.Skip(n * 32).Take(32)) Then
                        Console.WriteLine("Digest mismatch in entry " & n & " (id 0x" & Hex(m_entries(n).Id) & ").")
                        faults += 1
                    End If
                Next
            End Using
        End If
        If faults = 0 Then
            Console.WriteLine("Check Integrity Process successfully finished.")
            Return 0
        End If
        Console.WriteLine("Check Integrity Process finished with error(s).")
        Return 1
    End Function
End Module
