' Holds process-wide state and helpers shared by the rest of the program: file paths, details of
' the package currently loaded, option flags, and the list of opened archives live in public
' module fields. ExportDat and ReExportDat inflate the .dat file beside the executable with
' Decompress, read its header with ReadUInt32, and write three embedded executables into a per-run
' temp folder. The other helpers read big-endian integers and fixed-length fields from streams,
' convert between hex and bytes, pull IDs and URLs out of text with regular expressions, and run
' TreeView and StatusStrip updates on the control's own thread.
Imports System.IO
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Drawing.Drawing2D

Module Utils

    ''' <summary>
    ''' Lets SelectFoundedNode pass itself to Control.Invoke when it is called from a worker thread.
    ''' </summary>
    Private Delegate Sub SelectFoundedNodeCallback(ByVal treeview As TreeView, ByVal findstr As String, ByVal searchall As Boolean)

    Public logit As Boolean = False
    Public logger As Text.StringBuilder = New Text.StringBuilder
    ''' <summary>
    ''' Built from the executable's folder and base name, so C:\x\tool.exe gives C:\x\tool.bin here
    ''' and C:\x\tool.dat on the next line.
    ''' </summary>
    Public bin As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath) + System.IO.Path.DirectorySeparatorChar + System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) + ".bin"
    Public dat As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath) + System.IO.Path.DirectorySeparatorChar + System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) + ".dat"
    ''' <summary>
    ''' Evaluated once when the module is first used, so the random folder name stays fixed for the
    ''' whole run and every temp path below shares it; it always ends in a separator, so names can
    ''' be appended directly.
    ''' </summary>
    Public dir_tmp As String = System.IO.Path.GetTempPath().TrimEnd(System.IO.Path.DirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar + System.IO.Path.GetRandomFileName + System.IO.Path.DirectorySeparatorChar
    Public dir_ext_tmp As String = dir_tmp + "ext" + System.IO.Path.DirectorySeparatorChar
    Public exe_orbis_tmp As String = dir_tmp + "ps4pub.exe"
    Public exe_di_tmp As String = dir_ext_tmp + "di.exe"
    Public exe_sc_tmp As String = dir_ext_tmp + "sc.exe"
    Public paramsfo_tmp As String = dir_tmp + "param.sfo"
    Public frm_loading As Boolean = True

    Public sfo_byte As Byte() = Nothing
    Public icon_byte As Byte() = Nothing
    Public pic_byte As Byte() = Nothing
    Public trp_byte As Byte() = Nothing

    Public m_pkgfile As String
    Public m_pkgsize As Long
    Public m_actualsize As Long
    Public m_pkgstatus As String
    Public m_loaded As Boolean
    Public m_loadedcontents As Boolean
    Public m_status As String
    Public m_fakedlc As Boolean

    Public official As Boolean
    Public m_name As String
    Public m_titleid As String
    Public m_contentid As String
    Public m_longname As String
    Public m_region As String
    Public appver As String
    Public ver As String
    Public sysver As String
    Public m_thread As System.Threading.Thread
    Public m_error As Boolean
    Public m_passcode As String = "00000000000000000000000000000000"

    Public save_update As Boolean
    Public list_content As Boolean
    Public ask_pass As Boolean
    Public hide_image As Boolean
    Public single_structure As Boolean

    Public m_rootname As String
    Public m_currentpath As String
    Public m_selthread As System.Threading.Thread

    Public PkgCabinet As New List(Of PKGArchive)
    Public PkgCabinetFoldersCount As Integer
    Public PkgCabinetFilesCount As Integer
    Public PkgCabinetDecryptedSize As Long

    Public rp As RunProcess
    Public pkg_digests As Digests

    Public Structure Digests
        Dim content_digest As String
        Dim game_digest As String
        Dim header_digest As String
        Dim system_digest As String
        Dim major_param_digest As String
        Dim param_digest As String
        Dim trophy_digest As String
        Dim package_digest As String
    End Structure

    ''' <summary>
    ''' Unknown is the value GetPkgType returns for any code it does not list.
    ''' </summary>
    Public Enum PKGType
        Game
        App
        Addon_Theme
        Patch
        PS2Classic
        NonGameBigApp_Patch
        NonGameMini_Patch
        BGApp_Patch
        VideoServiceWebApp_Patch
        PSCloudBetaApp_Patch
        Unknown
    End Enum

    ''' <summary>
    ''' Matching is exact and case-sensitive, so "gp" gives Patch, "GP" gives Unknown, and two codes
    ''' each map to App and to PS2Classic.
    ''' </summary>
    Function GetPkgType(str As String) As PKGType
        Select Case str
            Case "gde", "gdk" : Return PKGType.App
            Case "gd" : Return PKGType.Game
            Case "ac" : Return PKGType.Addon_Theme
            Case "gp" : Return PKGType.Patch
            Case "gdo", "gd0" : Return PKGType.PS2Classic
            Case "gpc" : Return PKGType.NonGameBigApp_Patch
            Case "gpd" : Return PKGType.BGApp_Patch
            Case "gpe" : Return PKGType.NonGameMini_Patch
            Case "gpk" : Return PKGType.VideoServiceWebApp_Patch
            Case "gpl" : Return PKGType.PSCloudBetaApp_Patch
        End Select
        Return PKGType.Unknown
    End Function


    ''' <summary>
    ''' The first alternative matches a full hyphenated ID, whose second block is four letters and
    ''' five digits; the second matches just that block plus "_" and two digits. Both fill the
    ''' titleid group, so "ABCD12345_00" returns "ABCD12345". IgnoreCase also accepts lowercase, and
    ''' a string with no match gives Nothing.
    ''' </summary>
    Function GetTitleIdFromString(str As String) As String
        Dim rx As Regex = New Regex("((?<val>[A-Z-0-9]{6})[-](?<titleid>[A-Z]{4}[0-9]{5})[_][0-9]{2}[-][A-Z-0-9]{16}[-][A-Z-0-9]{5}[-][A-Z-0-9]{5})|((?<titleid>[A-Z]{4}[0-9]{5})[_][0-9]{2})", RegexOptions.IgnoreCase)
        Dim mc As Match = rx.Match(str)
        If mc.Success Then
            Return mc.Groups("titleid").Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Nodes.Find compares the string to node Name keys, not to visible text; searchall also
    ''' searches below the top level. Only the first hit is selected, and with no hit the selection
    ''' stays as it was.
    ''' </summary>
    Public Sub SelectFoundedNode(treeview As TreeView, findstr As String, searchall As Boolean)
        ' Off the UI thread the call re-enters itself through Invoke and blocks until the UI
        ' thread has run it.
        If treeview.InvokeRequired = True Then
            Dim d As New SelectFoundedNodeCallback(AddressOf SelectFoundedNode)
            treeview.Invoke(d, New Object() {treeview, findstr, searchall})
        Else
            Dim nodes() As TreeNode = treeview.Nodes.Find(findstr, searchall)
            If nodes IsNot Nothing AndAlso nodes.Length > 0 Then
                treeview.SelectedNode = nodes(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads eight bytes and reverses them, so on a little-endian machine the value is read
    ''' big-endian: 00 00 00 00 00 00 01 00 gives 256. The untyped parameter is late-bound, so any
    ''' object with a Read(buffer, offset, count) method works, including the BinaryReader used by
    ''' ExportDat.
    ''' </summary>
    Function ReadUInt64(stream) As ULong
        Dim bb As Byte() = New Byte(7) {}
        stream.Read(bb, 0, 8)
        Array.Reverse(bb, 0, 8)
        Return BitConverter.ToUInt64(bb, 0)
    End Function

    ''' <summary>
    ''' Big-endian like ReadUInt64: bytes 00 00 01 02 give 258.
    ''' </summary>
    Function ReadUInt32(stream) As UInteger
        Dim bb As Byte() = New Byte(3) {}
        stream.Read(bb, 0, 4)
        Array.Reverse(bb, 0, 4)
        Return BitConverter.ToUInt32(bb, 0)
    End Function

    ''' <summary>
    ''' Only the first two bytes are filled and reversed, so 01 02 gives 258.
    ''' </summary>
    Function ReadUInt16(stream) As UInt16
        Dim bb As Byte() = New Byte(3) {}
        stream.Read(bb, 0, 2)
        Array.Reverse(bb, 0, 2)
        Return BitConverter.ToUInt16(bb, 0)
    End Function

    ''' <summary>
    ''' Reads exactly length bytes and decodes them as ASCII; any zero padding stays in the returned
    ''' string.
    ''' </summary>
    Function ReadASCIIString(stream As Object, length As Integer) As String
        Dim bytes(length - 1) As Byte
        stream.Read(bytes, 0, bytes.Length)
        Return Text.Encoding.ASCII.GetString(bytes)
    End Function

    Function ReadByte(stream As Object, length As Integer) As Byte()
        Dim bytes(length - 1) As Byte
        stream.Read(bytes, 0, bytes.Length)
        Return bytes
    End Function

    ''' <summary>
    ''' Nothing in gives Nothing out. The MemoryStream is not disposed here, because an image that
    ''' GDI+ loads from a stream may still read it while the image is alive.
    ''' </summary>
    Function BytesToImage(ImgBytes() As Byte) As Image
        Dim ReturnImage As Image = Nothing
        If ImgBytes IsNot Nothing Then
            Dim MS As MemoryStream = New MemoryStream(ImgBytes)
            ReturnImage = Image.FromStream(MS)
        End If
        Return ReturnImage
    End Function

    Function isLinux() As Boolean
        ' True only when paths use "/" and the reported OS name does not contain "Microsoft
        ' Windows".
        If Path.DirectorySeparatorChar = "/" AndAlso Not My.Computer.Info.OSFullName.Contains("Microsoft Windows") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Opens a folder, file or URL with the desktop's default program. On Linux that is xdg-open,
    ''' which Mono's shell execute never reaches.
    ''' </summary>
    Sub OpenWithDesktop(target As String)
        If isLinux() Then
            ' The target is wrapped in quotes so a path with spaces reaches xdg-open as one
            ' argument.
            Process.Start(New ProcessStartInfo("xdg-open", """" & target & """") With {.UseShellExecute = False})
        Else
            Process.Start(target)
        End If
    End Sub

    ''' <summary>
    ''' Despite the name, this tests byte-for-byte equality: both arrays must be non-empty and the
    ''' same length, so two empty arrays give False.
    ''' </summary>
    Function Contain(a As Byte(), b As Byte()) As Boolean
        If a Is Nothing OrElse b Is Nothing OrElse a.Length <= 0 OrElse b.Length <= 0 Then Return False
        If a.Length <> b.Length Then Return False
        For n As Integer = 0 To a.Length - 1
            If a(n) <> b(n) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each two-digit pair becomes one character through Chr, so "414243" gives "ABC". The loop
    ''' stops at Length - 2, so an odd last digit is ignored.
    ''' </summary>
    Function HexToString(hex As String) As String
        Dim txt As Text.StringBuilder = New Text.StringBuilder(hex.Length \ 2)
        For i As Integer = 0 To hex.Length - 2 Step 2
            txt.Append(Chr(Convert.ToByte(hex.Substring(i, 2), 16)))
        Next
        Return txt.ToString
    End Function

    Function GetJsonManifestValue(str As String) As String
        Dim rx As Regex = New Regex("(?<val>(\bhttp)).+(\.\bjson)", RegexOptions.IgnoreCase)
        Dim mc As Match = rx.Match(str)
        If mc.Success Then
            Return mc.Value.Replace("\/", "/")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same greedy rule as GetJsonManifestValue, but ending at the last ".xml".
    ''' </summary>
    Function GetJsonPlaygoValue(str As String) As String
        Dim rx As Regex = New Regex("(?<val>(\bhttp)).+(\.\bxml)", RegexOptions.IgnoreCase)
        Dim mc As Match = rx.Match(str)
        If mc.Success Then
            Return mc.Value.Replace("\/", "/")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Collects every "url":"http….pkg" pair. The lazy (.+?) keeps each match inside one quoted
    ''' value, and quotes are stripped, but escaped "\/" sequences are left unchanged.
    ''' </summary>
    Function GetJsonManifestPkgValue(str As String) As String
        Dim stb As Text.StringBuilder = New Text.StringBuilder
        Dim rx As Regex = New Regex("(?<val>[""""]\burl[""""])[:](?<value>[""""]\bhttp(.+?)\.\bpkg[""""])", RegexOptions.IgnoreCase)
        Dim mcs As MatchCollection = rx.Matches(str)
        If mcs.Count > 0 Then
            For Each mc As Object In mcs
                stb.Append(mc.Groups("value").Value.Replace("""", "")).Append(vbCrLf)
            Next
            ' Drops the final two-character line break added after each match, so two matches give
            ' "a.pkg" + vbCrLf + "b.pkg".
            Return stb.ToString.Substring(0, stb.ToString.Length - 2)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns only the first span from "http" to the last ".pkg" on that line, with escaped
    ''' slashes restored.
    ''' </summary>
    Function GetJsonDPValue(str As String) As String
        Dim rx As Regex = New Regex("(?<val>(\bhttp)).+(\.\bpkg)", RegexOptions.IgnoreCase)
        Dim mc As Match = rx.Match(str)
        If mc.Success Then
            Return mc.Value.Replace("\/", "/")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The name goes into the pattern as given, and at least one whitespace character must follow
    ''' the colon. The value runs to the last quote on the line, and every quote is then removed, so
    ''' "title": "Foo" gives Foo.
    ''' </summary>
    Function GetJsonValue(str As String, name As String) As String
        Dim rx As Regex = New Regex("(?<name>[""""](\b%name%)[""""])[:]\s+(?<value>[""""].+[""""])".Replace("%name%", name), RegexOptions.IgnoreCase)
        Dim mc As Match = rx.Match(str)
        If mc.Success Then
            Return mc.Groups("value").Value.Replace("""", "")
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Draws the image at its original size in the centre of a new transparent bitmap, one pixel
    ''' left and one pixel down. A 60×40 image on a 100×100 canvas lands at X = 50 − 30 − 1 = 19 and
    ''' Y = 50 − 20 + 1 = 31. An image larger than the canvas gets negative offsets and is cropped.
    ''' </summary>
    Function SetBitmapBackgroundSize(img As Image, imgsize As System.Drawing.Size) As Bitmap
        If img Is Nothing Then Return Nothing
        Dim resized As Bitmap = New Bitmap(imgsize.Width, imgsize.Height)
        Dim canvas As Graphics = Graphics.FromImage(resized)
        Dim X As Double = imgsize.Width / 2 - img.Width / 2 - 1
        Dim Y As Double = imgsize.Height / 2 - img.Height / 2 + 1
        canvas.DrawImage(img, New Rectangle(X, Y, img.Width, img.Height))
        canvas.Dispose()
        Return resized
    End Function

    Sub StatusStripTextUpdate(statusstrip As StatusStrip, toolstripstatuslabel As ToolStripStatusLabel, text As String)
        ' A worker thread re-enters through Invoke, so the label is only ever set on the UI
        ' thread.
        If statusstrip.InvokeRequired Then
            statusstrip.Invoke(New MethodInvoker(Sub() Utils.StatusStripTextUpdate(statusstrip, toolstripstatuslabel, text)))
        Else
            toolstripstatuslabel.Text = text
            statusstrip.Update()
        End If
        ' Runs on both paths so pending paint messages are handled and the new text shows during
        ' long work.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' With first set, only the root node is expanded. Otherwise, if the root has children, the
    ''' root and its first two children are expanded. Any exception is caught and ignored, and
    ''' expansions already made stay in place.
    ''' </summary>
    Sub ExpandFirstNodesInvoker(tv As TreeView, first As Boolean)
        Try
            If tv.InvokeRequired Then
                tv.Invoke(New MethodInvoker(Sub() Utils.ExpandFirstNodesInvoker(tv, first)))
            Else
                If tv.Nodes.Count > 0 Then
                    If first Then
                        tv.Nodes(0).Expand()
                    Else
                        If tv.Nodes(0).Nodes.Count > 0 Then
                            tv.Nodes(0).Expand()
                            tv.Nodes(0).Nodes(0).Expand()
                            tv.Nodes(0).Nodes(1).Expand()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The inflated .dat starts with three big-endian offset/size pairs, one each for ps4pub.exe,
    ''' di.exe and sc.exe, and each file is read from its offset. Existing temp files are
    ''' overwritten. If the .dat is missing it returns False. Any exception also returns False,
    ''' including a null Decompress result reaching the MemoryStream constructor.
    ''' </summary>
    Function ExportDat() As Boolean
        Try
            If File.Exists(dat) Then
                ' The ext subfolder is created as well, because two of the three outputs go there.
                Directory.CreateDirectory(dir_tmp)
                Directory.CreateDirectory(dir_ext_tmp)
                Using br As BinaryReader = New BinaryReader(New MemoryStream(Decompress(File.ReadAllBytes(dat))))
                    Dim ps4pub_offset As UInt32 = ReadUInt32(br)
                    Dim ps4pub_size As UInt32 = ReadUInt32(br)
                    Dim di_offset As UInt32 = ReadUInt32(br)
                    Dim di_size As UInt32 = ReadUInt32(br)
                    Dim sc_offset As UInt32 = ReadUInt32(br)
                    Dim sc_size As UInt32 = ReadUInt32(br)
                    br.BaseStream.Seek(ps4pub_offset, SeekOrigin.Begin)
                    File.WriteAllBytes(exe_orbis_tmp, br.ReadBytes(ps4pub_size))
                    br.BaseStream.Seek(di_offset, SeekOrigin.Begin)
                    File.WriteAllBytes(exe_di_tmp, br.ReadBytes(di_size))
                    br.BaseStream.Seek(sc_offset, SeekOrigin.Begin)
                    File.WriteAllBytes(exe_sc_tmp, br.ReadBytes(sc_size))
                End Using
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True at once when all three temp executables exist. Otherwise it reads the same
    ''' header as ExportDat and writes only the files that are missing, so files already in place
    ''' are kept.
    ''' </summary>
    Function ReExportDat() As Boolean
        Try
            If (File.Exists(exe_orbis_tmp) AndAlso File.Exists(exe_di_tmp) AndAlso File.Exists(exe_sc_tmp)) Then
                Return True
            Else
                If File.Exists(dat) Then
                    If Not Directory.Exists(dir_tmp) Then Directory.CreateDirectory(dir_tmp)
                    If Not Directory.Exists(dir_ext_tmp) Then Directory.CreateDirectory(dir_ext_tmp)
                    Using br As BinaryReader = New BinaryReader(New MemoryStream(Decompress(File.ReadAllBytes(dat))))
                        Dim ps4pub_offset As UInt32 = ReadUInt32(br)
                        Dim ps4pub_size As UInt32 = ReadUInt32(br)
                        Dim di_offset As UInt32 = ReadUInt32(br)
                        Dim di_size As UInt32 = ReadUInt32(br)
                        Dim sc_offset As UInt32 = ReadUInt32(br)
                        Dim sc_size As UInt32 = ReadUInt32(br)
                        If Not File.Exists(exe_orbis_tmp) Then
                            br.BaseStream.Seek(ps4pub_offset, SeekOrigin.Begin)
                            File.WriteAllBytes(exe_orbis_tmp, br.ReadBytes(ps4pub_size))
                        End If
                        If Not File.Exists(exe_di_tmp) Then
                            br.BaseStream.Seek(di_offset, SeekOrigin.Begin)
                            File.WriteAllBytes(exe_di_tmp, br.ReadBytes(di_size))
                        End If
                        If Not File.Exists(exe_sc_tmp) Then
                            br.BaseStream.Seek(sc_offset, SeekOrigin.Begin)
                            File.WriteAllBytes(exe_sc_tmp, br.ReadBytes(sc_size))
                        End If
                    End Using
                    Return True
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Each path is tried on its own and errors are ignored, so one locked file does not stop the
    ''' rest from being deleted.
    ''' </summary>
    Sub DeleteFiles(files As String())
        For Each f As String In files
            Try
                If File.Exists(f) Then File.Delete(f)
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' With recursive False, Directory.Delete throws on a non-empty folder; that error is swallowed
    ''' and the loop goes on.
    ''' </summary>
    Sub DeleteFolders(folders As String(), recursive As Boolean)
        For Each fl As String In folders
            Try
                If Directory.Exists(fl) Then Directory.Delete(fl, recursive)
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Gives uppercase hex with no separators, so {10, 255} becomes "0AFF".
    ''' </summary>
    Function BytesToHex(bytes As Byte()) As String
        Return BitConverter.ToString(bytes).Replace("-", "")
    End Function
    ''' <summary>
    ''' Each pair of characters parses to one byte, so "0aff" gives {10, 255}.
    ''' </summary>
    Function HexToBytes(hexstr As String) As Byte()
        Dim ms As Byte() = New Byte(hexstr.Length \ 2 - 1) {}
        For i As Integer = 0 To hexstr.Length - 1 Step 2
            ms(i \ 2) = Byte.Parse(hexstr(i).ToString + hexstr(i + 1).ToString, Globalization.NumberStyles.HexNumber)
        Next
        Return ms
    End Function

    ''' <summary>
    ''' Null and empty give False, and a "0x" prefix or any whitespace also fails the match.
    ''' </summary>
    Function IsHex(strInput As String) As Boolean
        Dim rxHex As Regex = New Regex("^[a-fA-F0-9]+$")
        Dim bIsHex As Boolean = False
        If String.IsNullOrEmpty(strInput) Then
            bIsHex = False
        Else
            bIsHex = rxHex.IsMatch(strInput)
        End If
        Return bIsHex
    End Function

    ''' <summary>
    ''' Expects raw Deflate data with no zlib or gzip header and inflates it in 4 KB chunks until
    ''' Read returns 0. Any error gives Nothing, which callers then pass on.
    ''' </summary>
    Function Decompress(bytes As Byte()) As Byte()
        Try
            Dim decompressedStream As MemoryStream = New MemoryStream()
            Dim decompressorStream As IO.Compression.DeflateStream = New IO.Compression.DeflateStream(New MemoryStream(bytes), IO.Compression.CompressionMode.Decompress, False)

            Dim buffer As Byte() = New Byte(4095) {}
            While True
                Dim size As Integer = decompressorStream.Read(buffer, 0, buffer.Length)
                If size > 0 Then
                    decompressedStream.Write(buffer, 0, size)
                Else
                    Exit While
                End If
            End While
            decompressorStream.Close()

            Return decompressedStream.ToArray()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


End Module
