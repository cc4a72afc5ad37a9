' Loads a PS4 package into the main form and handles the File and help menus and the parameter
' grid's edit events. Command-line arguments, the open dialog, a clipboard paste and Reload all
' lead to PkgLoader. PkgLoader first resets the form's shared m_ fields, byte buffers, grid and
' menus. It then reads the package header, walks the item record table to find the name table,
' param.sfo, icon and trophy data, and fills the grid and status text. Last, it re-enables menus
' from m_loaded, m_loadedcontents and official, which Clear, Reload and Open Location depend on
' through m_pkgfile.
Imports System.Text
Imports System.IO

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' eData is late-bound and enumerated as strings, so any enumerable of paths works; only the
    ''' first path that exists and ends in ".pkg" (case-insensitive) is loaded, and later ones are
    ''' ignored.
    ''' </summary>
    Private Sub OpenPkgThread(ByVal eData As Object)
        CheckForIllegalCrossThreadCalls = False

        For Each strItem As String In eData
            If File.Exists(strItem) AndAlso strItem.ToLower().EndsWith(".pkg") Then
                ' BeginInvoke runs PkgLoader on the form's thread: under Mono, a label set from here
                ' loses its repaint, and Invoke may still run inline while the form is loading.
                BeginInvoke(New Action(Of String)(AddressOf PkgLoader), strItem)

                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Load and Shown both pass the same command-line arguments, so whichever handler calls it
    ''' queues a load of the first matching package.
    ''' </summary>
    Private Sub OpenPkgFromArgsOnLoad()
        OpenPkgThread(My.Application.CommandLineArgs)
    End Sub

    Private Sub OpenPkgFromArgsOnShown()
        OpenPkgThread(My.Application.CommandLineArgs)
    End Sub

    ''' <summary>
    ''' Resize and ResizeEnd both relayout the file list, so the columns follow the window during a
    ''' drag and once more after it ends.
    ''' </summary>
    Private Sub Main_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ResizeListView()
    End Sub

    Private Sub Main_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        ResizeListView()
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        ' A single existing file is required, and the filter lists only packages by default while
        ' still allowing any file; PkgLoader rejects non-package files through its magic check.
        Dim ofd As New OpenFileDialog
        With ofd
            .CheckFileExists = True
            .Multiselect = False
            .Filter = "PS4 PKG Files (*.PKG)|*.PKG|All Files (*.*)|*.*"

            If .ShowDialog = DialogResult.OK Then
                PkgLoader(.FileName)
            End If
        End With

    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click
        If My.Computer.Clipboard.ContainsText() Then
            Dim filename = My.Computer.Clipboard.GetText()
            ' Clipboard text is split on carriage returns and each piece trimmed, so a CRLF list
            ' of paths yields clean paths; only the first existing .pkg path is loaded.
            For Each strItem As String In filename.Split(ControlChars.Cr)
                strItem = strItem.Trim
                If File.Exists(strItem) AndAlso strItem.ToLower.EndsWith(".pkg") Then
                    PkgLoader(strItem)
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub ReloadToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReloadToolStripMenuItem.Click
        ' Without an existing file from the last load, Reload does nothing rather than clearing
        ' the form.
        If Not File.Exists(m_pkgfile) Then
            Return
        End If

        ClearCtrls()
        PkgLoader(m_pkgfile)
    End Sub

    Private Sub ClearToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearToolStripMenuItem.Click

        Try
            ' Any exception from stopping the background thread is ignored so the clear always
            ' goes on.
            If (m_thread IsNot Nothing AndAlso m_thread.IsAlive) Then m_thread.Abort()
        Catch ex As Exception
        End Try

        ClearForSplitMerge()
        ClearCtrls()

    End Sub

    Private Sub OpenLocationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenLocationToolStripMenuItem.Click
        ' On Windows Explorer opens with the package selected; on Linux only its containing folder
        ' is opened.
        If isLinux() = False Then
            System.Diagnostics.Process.Start("explorer", "/select," & m_pkgfile)
        Else
            OpenWithDesktop(Path.GetDirectoryName(m_pkgfile))
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub ReadmeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReadmeToolStripMenuItem.Click
        Try
            ' The readme is looked up next to the executable; any failure to open it is logged and
            ' shown rather than thrown.
            OpenWithDesktop(Path.GetDirectoryName(Application.ExecutablePath) & Path.DirectorySeparatorChar & "Readme.txt")
        Catch ex As Exception
            logger.AppendLine(ex.Message)
            MessageBox.Show(ex.Message, "Opening Readme File Failed!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub HomepageToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HomepageToolStripMenuItem.Click
        Try
            ' Open failures are logged and shown in a message box, as for the other links.
            OpenWithDesktop("https://homepage.example/")
        Catch ex As Exception
            logger.AppendLine(ex.Message)
            MessageBox.Show(ex.Message, "Opening Homepage Link Failed!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub DonateToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DonateToolStripMenuItem.Click
        Try
            OpenWithDesktop("https://homepage.example/donate")
        Catch ex As Exception
            logger.AppendLine(ex.Message)
            MessageBox.Show(ex.Message, "Opening Donation Link Failed!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutToolStripMenuItem.Click
        Dim sb As StringBuilder = New StringBuilder
        sb.AppendLine("PS4PKGViewer v1.5").AppendLine()
        sb.AppendLine("Copyright © QUABETOR 2018")
        MessageBox.Show(sb.ToString(), "About", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub PkgLoader(ByVal filename As String)
        ' Both the open-dialog path and the BeginInvoke path run this method, and it updates
        ' controls directly throughout.
        CheckForIllegalCrossThreadCalls = False

        Dim listcount As Integer
        Dim fsize As Long

        Dim debugPkg As Boolean = False

        Try

            ' The previous package's state is wiped before anything is read, so a failed load
            ' leaves no stale title, buffers, digests or menus behind.
            m_loaded = False
            m_pkgfile = filename
            m_loadedcontents = False

            LabelName.BackColor = Control.DefaultBackColor
            ' m_loadedcontents was just set False, so this always picks the grey (244) background
            ' until contents load.
            TreeViewDirs.BackColor = If(m_loadedcontents, Color.FromArgb(254, 254, 254), Color.FromArgb(244, 244, 244))

            Utils.PkgCabinet = New List(Of PKGArchive)
            PkgCabinetFoldersCount = 0
            PkgCabinetFilesCount = 0
            PkgCabinetDecryptedSize = 0

            pkg_digests = New Digests

            sfo_byte = Nothing
            icon_byte = Nothing
            pic_byte = Nothing
            trp_byte = Nothing

            m_titleid = ""
            m_contentid = ""
            m_region = ""
            m_longname = ""
            m_status = ""
            m_passcode = String.Concat(Enumerable.Repeat("0", 32))

            TreeViewDirs.Nodes.Clear()
            ListViewFiles.Items.Clear()

            DataGridViewParams.SuspendLayout()
            DataGridViewParams.Rows.Clear()
            For Each clm As DataGridViewColumn In DataGridViewParams.Columns
                clm.SortMode = DataGridViewColumnSortMode.NotSortable
                clm.SortMode = DataGridViewColumnSortMode.Automatic
            Next
            DataGridViewParams.ResumeLayout()

            PkgCabinet.Clear()
            TextBoxExFind.Text = ""

            LabelName.Text = ""
            ToolStripStatusLabelStatus.Text = ""

            CopyLinksToolStripMenuItem.Tag = Nothing
            CopyLinksToolStripMenuItem.Enabled = False

            PictureBoxIcon.Image = My.Resources.icon
            PanelList.Enabled = False
            ExportFilesToolStripMenuItem.Enabled = False
            ExportFilesToolStripMenuItem.DropDownItems.Clear()

            ' The export menu always starts with an "All" item whose Tag is Nothing; per-file
            ' items tagged with their Names entry are added after the name table is parsed.
            Dim menu = New ToolStripMenuItem("All")
            menu.Tag = Nothing
            AddHandler menu.Click, AddressOf ExportAllItem_Click
            ExportFilesToolStripMenuItem.DropDownItems.Add(menu)

            CheckToolStripMenuItem.Enabled = False
            CopyLinksToolStripMenuItem.Enabled = False

            ExtractPackageToolStripMenuItem.Enabled = False
            CheckIntegrityToolStripMenuItem.Enabled = False

            PropertiesToolStripMenuItem.Enabled = False
            ClearToolStripMenuItem.Enabled = False
            OpenLocationToolStripMenuItem.Enabled = False
            ReloadToolStripMenuItem.Enabled = False

            ' Top-level menus stay disabled while loading so no second load or tool can start;
            ' DoEvents lets the cleared form repaint before the file is read.
            FileToolStripMenuItem.Enabled = False
            ToolsToolStripMenuItem.Enabled = False
            ExtraToolStripMenuItem.Enabled = False
            Application.DoEvents()

            If Not File.Exists(filename) Then
                Throw New Exception("File not found!")
            End If

            Dim entryList = New List(Of Names)
            Dim magicHeader As Byte() = {0, &H70, &H61, &H72, &H61, &H6D, &H2E, &H73, &H66, &H6F, 0}
            Dim nameBuilder As StringBuilder = New StringBuilder
            fsize = 0

            Using br As BinaryReader = New BinaryReader(File.OpenRead(filename))

                'the magic
                Dim magic As UInt32 = ReadUInt32(br)

                ' Any magic other than the expected constant is rejected; one specific other value
                ' gets the short message, and all remaining values get the hint about split
                ' packages.
                If magic <> &H7F434E54 Then
                    If magic = &H7F504B47 Then Throw New Exception("Not a valid PS4 package!")
                    Throw New Exception("Not a valid PS4 package! ( Make sure that this is a base PS4 package, not the splited one! )")
                End If

                'size of file
                fsize = br.BaseStream.Length
                ' The real file length is kept apart from the header's declared size (m_pkgsize)
                ' so the two can be compared below.
                m_actualsize = fsize

                'skip 4 bytes
                br.BaseStream.Seek(&H4, SeekOrigin.Begin)
                Dim fwtype = ReadUInt16(br)

                'skip to 0x18
                br.BaseStream.Seek(&H18, SeekOrigin.Begin)
                'read recTable Offset
                Dim recTableOffset As UInt32 = ReadUInt32(br)
                'read recTableSize
                Dim recTableSize As UInt32 = ReadUInt32(br)

                'skip to 0x2C
                br.BaseStream.Seek(&H2C, SeekOrigin.Begin)
                'read snd0 offset
                Dim pkg_snd0_offset As UInt32 = ReadUInt32(br)

                'skip to 0x40
                br.BaseStream.Seek(&H40, SeekOrigin.Begin)
                m_contentid = ReadASCIIString(br, &H24)

                If m_contentid.ToUpper.StartsWith("UP") Then
                    m_region = "( US )"
                ElseIf m_contentid.ToUpper.StartsWith("EP") Or m_contentid.ToUpper.StartsWith("IP") Then
                    m_region = "( EU )"
                ElseIf m_contentid.ToUpper.StartsWith("JP") Then
                    m_region = "( JP )"
                ElseIf m_contentid.ToUpper.StartsWith("HP") Or m_contentid.ToUpper.StartsWith("AP") Then
                    m_region = "( AS )"
                ElseIf m_contentid.ToUpper.StartsWith("KP") Then
                    m_region = "( KO )"
                End If

                'skip to 0x9C
                br.BaseStream.Seek(&H9C, SeekOrigin.Begin)
                Dim pkg_type As UInt16 = ReadUInt32(br)

                'skip to 0x77
                br.BaseStream.Seek(&H77, SeekOrigin.Begin)
                Dim pkg_debug As UInt16 = ReadUInt16(br)

                'skip to 0x92
                br.BaseStream.Seek(&H92, SeekOrigin.Begin)
                Dim pkg_region As UInt16 = ReadUInt16(br)

                'skip to 0x9E
                br.BaseStream.Seek(&H9E, SeekOrigin.Begin)
                Dim pkg_drm_type As UInt16 = ReadUInt16(br)

                'skip to 0x80
                br.BaseStream.Seek(&H80, SeekOrigin.Begin)
                Dim pkg_content_offset As UInt64 = ReadUInt64(br)

                'skip to 0x430
                br.BaseStream.Seek(&H430L, SeekOrigin.Begin)
                Dim pkg_size As UInt64 = ReadUInt64(br)
                m_pkgsize = pkg_size

                ' A package counts as official when the header word read at offset 4 is one of two
                ' values, or when the word at 0x77 matches the debug constant, which forces
                ' official.
                official = (Hex(fwtype) = Hex(&H8300) Or Hex(fwtype) = Hex(&H8100))
                debugPkg = (pkg_debug = &H1E43)

                If debugPkg Then official = True

                ' The item record table starts 0xB0 bytes past recTableOffset; each record is 32
                ' bytes: a 32-bit offset, a 32-bit size, then 24 skipped bytes.
                br.BaseStream.Seek(recTableOffset + &HB0, SeekOrigin.Begin)

                Dim itemlist = New Dictionary(Of Long, Long)
                Dim itemoffset As UInt32 = ReadUInt32(br)
                Dim itemsize As UInt32 = ReadUInt32(br)
                br.BaseStream.Seek(br.BaseStream.Position + 24, SeekOrigin.Begin)

                ' Records are collected until one has offset and size both zero or the stream
                ' ends; the terminating record is not added, and a repeated offset makes
                ' Dictionary.Add throw into the outer Catch.
                Do
                    itemlist.Add(itemoffset, itemsize)
                    itemoffset = ReadUInt32(br)
                    itemsize = ReadUInt32(br)
                    br.BaseStream.Seek(br.BaseStream.Position + 24, SeekOrigin.Begin)
                Loop While itemoffset + itemsize > 0 AndAlso br.BaseStream.Position < br.BaseStream.Length

                ' Scans items in order for the param.sfo identifier; listcount counts the items
                ' skipped before it, so after the loop it is the index of the param.sfo item in
                ' itemlist, and a failing item is logged and still counted.
                For Each vr In itemlist
                    Try
                        br.BaseStream.Seek(vr.Key, SeekOrigin.Begin)
                        Dim id = br.ReadUInt32()

                        br.BaseStream.Seek(vr.Key, SeekOrigin.Begin)

                        If id = &H46535000 AndAlso sfo_byte Is Nothing Then
                            ' The read length is clamped, so an item whose size runs past end of
                            ' file yields a shorter buffer instead of a failed read.
                            sfo_byte = ReadByte(br, ClampToStream(br, vr.Key, vr.Value))
                            Exit For
                        End If
                    Catch ex As Exception
                        logger.AppendLine(ex.Message)
                    End Try

                    listcount += 1
                Next

                Try
                    For Each vr In itemlist
                        br.BaseStream.Seek(vr.Key, SeekOrigin.Begin)

                        ' Finds the item that begins with magicHeader; that item holds the names
                        ' of the files, in record order.
                        If Contain(br.ReadBytes(magicHeader.Length), magicHeader) Then

                            br.BaseStream.Seek(vr.Key, SeekOrigin.Begin)
                            Dim buffer = br.ReadBytes(ClampToStream(br, vr.Key, vr.Value))

                            For i = 1 To buffer.Length - 1
                                If buffer(i) = &H0 Then
                                    ' Each zero byte (scanning from index 1) closes the name built
                                    ' since the previous one and pairs it with the record at
                                    ' listcount, so names are assigned to records starting from
                                    ' the param.sfo item found above.
                                    entryList.Add(New Names(entryList.Count, CULng(itemlist.Keys(listcount)), CULng(itemlist.Values(listcount)), nameBuilder.ToString))
                                    listcount += 1
                                    nameBuilder.Clear()
                                End If
                                nameBuilder.Append(HexToString(Hex(buffer(i))))
                            Next

                            Exit For
                        End If

                    Next
                Catch ex As Exception
                    logger.AppendLine(ex.Message)
                End Try

                For Each vr In entryList
                    menu = New ToolStripMenuItem(vr.Name)
                    menu.Tag = vr
                    AddHandler menu.Click, AddressOf ExportItem_Click
                    ExportFilesToolStripMenuItem.DropDownItems.Add(menu)
                Next

                ' A named param.sfo entry, when present, replaces the buffer found by the
                ' identifier scan.
                Dim entry = entryList.Find(AddressOf IsParamSfo)
                If entry IsNot Nothing Then
                    br.BaseStream.Seek(entry.Offset, SeekOrigin.Begin)
                    sfo_byte = ReadByte(br, ClampToStream(br, CLng(entry.Offset), CLng(entry.Size)))
                End If

                ' Icon lookup prefers icon0.png and falls back to icon1.png; the trophy lookup
                ' below likewise prefers trophy00 over trophy01.
                entry = entryList.Find(AddressOf IsIcon0)
                If entry IsNot Nothing Then
                    br.BaseStream.Seek(entry.Offset, SeekOrigin.Begin)
                    icon_byte = ReadByte(br, ClampToStream(br, CLng(entry.Offset), CLng(entry.Size)))
                Else
                    entry = entryList.Find(AddressOf IsIcon1)
                    If entry IsNot Nothing Then
                        br.BaseStream.Seek(entry.Offset, SeekOrigin.Begin)
                        icon_byte = ReadByte(br, ClampToStream(br, CLng(entry.Offset), CLng(entry.Size)))
                    End If
                End If

                entry = entryList.Find(AddressOf IsTrophy00)
                If entry IsNot Nothing Then
                    br.BaseStream.Seek(entry.Offset, SeekOrigin.Begin)
                    trp_byte = ReadByte(br, ClampToStream(br, CLng(entry.Offset), CLng(entry.Size)))
                Else
                    entry = entryList.Find(AddressOf IsTrophy01)
                    If entry IsNot Nothing Then
                        br.BaseStream.Seek(entry.Offset, SeekOrigin.Begin)
                        trp_byte = ReadByte(br, ClampToStream(br, CLng(entry.Offset), CLng(entry.Size)))
                    End If
                End If

                ' Everything from the grid to the title, the status line and m_longname depends on
                ' param.sfo; without it they stay as reset above.
                If sfo_byte IsNot Nothing AndAlso sfo_byte.Length > 0 Then

                    Dim sfo = New SfoLoader
                    sfo.Loadsfo(New MemoryStream(sfo_byte))

                    DataGridViewParams.SuspendLayout()

                    DataGridViewParams.Hide()

                    For Each vr In sfo.paramList
                        ' Each row's Tag keeps its sfo parameter object; the grid is hidden during
                        ' the fill to avoid repainting per row.
                        DataGridViewParams.Invoke(New MethodInvoker(Sub()
                                                                        Dim row = DataGridViewParams.Rows.Add(vr.name, vr.data)
                                                                        DataGridViewParams.Rows(row).Tag = vr
                                                                    End Sub))
                    Next

                    DataGridViewParams.Show()

                    DataGridViewParams.ResumeLayout()

                    LabelName.Text = sfo.GetParam("TITLE").data

                    m_name = sfo.GetParam("TITLE").data.ToString.Trim

                    m_titleid = sfo.GetParam("TITLE_ID").data
                    appver = sfo.GetParam("APP_VER").data
                    sysver = sfo.GetParam("SYSTEM_VER").data
                    ver = sfo.GetParam("VERSION").data

                    Text = "PS4 Package Viewer - " & LabelName.Text

                    Dim category As String = sfo.GetParam("CATEGORY").data
                    ' Underscores in the type name become backslashes for display; for patches the
                    ' shown version comes from APP_VER rather than VERSION.
                    Dim pkgtype = GetPkgType(category).ToString.Replace("_", "\")
                    Dim pkgver As String = If(sfo.ContainsParam("VERSION"), "- v" & sfo.GetParam("VERSION").data, "")

                    If pkgtype = "Patch" Then pkgver = If(sfo.ContainsParam("APP_VER"), "- v" & sfo.GetParam("APP_VER").data, "")
                    ' SYSTEM_VER is shown as its hex digits with a dot after the first: a value of
                    ' &H5050000 gives "5050000", then "5.050000", then "5.05".
                    Dim pkgsysver = If(sfo.ContainsParam("SYSTEM_VER"), "- System v" & Hex(sfo.GetParam("SYSTEM_VER").data).Insert(1, ".").Substring(0, 4), "")

                    Dim pkgofficial As String = "( Fake )"
                    If official Then
                        pkgofficial = If(debugPkg, "( Official - DP )", "( Official )")
                    End If

                    ' m_region is empty when the content ID prefix matched none of the known
                    ' codes, leaving a single space between type and version.
                    Dim pkgregion As String = If(m_region.Length > 1, " " & m_region & " ", " ")

                    m_status = pkgtype & Chr(32) & pkgofficial & pkgregion & pkgver & Chr(32) & pkgsysver

                    ' A file whose length equals the header's declared size is Good. Otherwise it
                    ' is Bad (Oversized or Undersized), except for a non-official add-on with
                    ' declared size 0 and at least one named entry, which is marked as a fake DLC
                    ' unlocker.
                    If fsize = m_pkgsize Then
                        m_pkgstatus = "Good"
                    Else
                        If Not official Then

                            If category.ToLower <> "ac" Then
                                m_pkgstatus = "Bad ( " & If(fsize > m_pkgsize, "Oversized", "Undersized") & " )"

                                ' A file exactly &H100000000 bytes (4 GiB) long is also flagged as
                                ' split.
                                m_status &= " ~ ( Corrupted Package" & If(m_actualsize = &H100000000L, " \ Splited )", " )")
                                LabelName.BackColor = Color.FromArgb(255, 92, 92)
                            ElseIf m_pkgsize = 0 AndAlso entryList.Count > 0 Then

                                m_fakedlc = True
                                m_pkgstatus = "N/A ( Fake DLC Unlocker > Check Package Integrity )"
                                m_status = m_status.Replace("( Fake )", "( Fake DLC Unlocker )")
                            Else
                                m_pkgstatus = "Bad ( " & If(fsize > m_pkgsize, "Oversized", "Undersized") & " )"

                                m_status &= " ~ ( Corrupted Package" & If(m_actualsize = &H100000000L, " \ Splited )", " )")
                                LabelName.BackColor = Color.FromArgb(255, 92, 92)
                            End If
                        Else
                            m_pkgstatus = "Bad ( " & If(fsize > m_pkgsize, "Oversized", "Undersized") & " )"

                            m_status &= " ~ ( Corrupted Package" & If(m_actualsize = &H100000000L, " \ Splited )", " )")
                            LabelName.BackColor = Color.FromArgb(255, 92, 92)
                        End If
                    End If

                    ' Dots are stripped after joining, so content ID X, APP_VER "01.02" and
                    ' VERSION "01.00" give "X-A0102-V0100".
                    m_longname = m_contentid & "-A" & appver & "-V" & ver
                    m_longname = m_longname.Replace(".", "")

                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status)
                End If

                ' Without an icon entry, the icon is taken from ICON0.PNG inside the trophy
                ' archive, when one was found.
                If icon_byte IsNot Nothing AndAlso icon_byte.Length > 0 Then
                    PictureBoxIcon.Image = BytesToImage(icon_byte)
                ElseIf (trp_byte IsNot Nothing AndAlso trp_byte.Length > 0) Then
                    Dim trp = New TRPReader
                    trp.Load(trp_byte)
                    icon_byte = trp.ExtractFileToMemory("ICON0.PNG")

                    If (icon_byte IsNot Nothing AndAlso icon_byte.Length > 0) Then
                        PictureBoxIcon.Image = BytesToImage(icon_byte)
                    End If
                End If

                ' Takes nine characters from index 7 of the content ID; a content ID shorter than
                ' 16 characters throws into the outer Catch.
                m_rootname = m_contentid.Substring(7, 9)

                ' Debug packages never have contents listed; otherwise ReExportDat must succeed
                ' before the contents are loaded.
                If Not debugPkg Then
                    If (list_content) Then
                        StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Loading Contents...")

                        If Not ReExportDat() Then
                            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Loading Contents Failed.")
                        Else
                            LoadPackageContents(m_pkgfile, m_rootname)
                        End If
                    End If
                Else
                    If (list_content) Then
                        StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Loading Contents Skipped.")
                    End If
                End If
            End Using

            ' m_loaded becomes True only after the reader is closed without an exception, and the
            ' menus below are enabled from it.
            m_loaded = True

            DataGridViewParams.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            DataGridViewParams.ScrollBars = ScrollBars.Both

            DataGridViewParams.Update()

            ClearToolStripMenuItem.Enabled = m_loaded
            OpenLocationToolStripMenuItem.Enabled = m_loaded
            ReloadToolStripMenuItem.Enabled = m_loaded
            ExportFilesToolStripMenuItem.Enabled = entryList.Count > 0
            CheckToolStripMenuItem.Enabled = m_loaded

            FileToolStripMenuItem.Enabled = m_loaded
            ToolsToolStripMenuItem.Enabled = m_loaded
            ExtraToolStripMenuItem.Enabled = m_loaded
            PropertiesToolStripMenuItem.Enabled = m_loaded

            ' With contents listing on, the list panel and extract/integrity items follow whether
            ' contents actually loaded; with it off, non-official packages get them enabled.
            If (list_content) Then
                PanelList.Enabled = m_loadedcontents
                ExtractPackageToolStripMenuItem.Enabled = m_loadedcontents
                CheckIntegrityToolStripMenuItem.Enabled = m_loadedcontents
            Else
                If Not official Then
                    ExtractPackageToolStripMenuItem.Enabled = m_loaded
                    CheckIntegrityToolStripMenuItem.Enabled = m_loaded
                End If
            End If

            ' This overrides the integrity item set just above: it ends up enabled only for a
            ' loaded, non-debug package.
            CheckIntegrityToolStripMenuItem.Enabled = If(m_loaded, If(debugPkg, False, True), False)

            TreeViewDirs.BackColor = If(m_loadedcontents, Color.FromArgb(254, 254, 254), Color.FromArgb(244, 244, 244))

            ' Cells are made editable here; the CellBeginEdit and CellValueChanged handlers below
            ' act on those edits.
            DataGridViewParams.ReadOnly = False
            DataGridViewParams.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2

            For Each row As DataGridViewRow In DataGridViewParams.Rows
                row.ReadOnly = False
                row.Cells(0).ReadOnly = False
                row.Cells(1).ReadOnly = False
            Next

            DataGridViewParams.Rows(0).Cells(0).Selected = False
        Catch ex As Exception
            ' On failure the top menus are re-enabled so another file can be opened, while tool
            ' items stay as set during the reset.
            m_loaded = False

            FileToolStripMenuItem.Enabled = True
            ToolsToolStripMenuItem.Enabled = True
            ExtraToolStripMenuItem.Enabled = True
            PanelList.Enabled = m_loadedcontents
            TreeViewDirs.BackColor = If(m_loadedcontents, Color.FromArgb(254, 254, 254), Color.FromArgb(244, 244, 244))

            ' Error number 57 is reported with a fixed message about the file being in use; any
            ' other failure shows its own message.
            If Err.Number = 57 Then
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, "File is being used by another process.")
            Else
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
            End If

            logger.AppendLine(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns size cut to the bytes left after offset, never below zero: with a 1000-byte file,
    ''' offset 900 and size 300 give 100; offset 1200 gives 0.
    ''' </summary>
    Private Function ClampToStream(ByVal br As BinaryReader, ByVal offset As Long, ByVal size As Long) As Long
        Dim remaining As Long = br.BaseStream.Length - offset
        If remaining < 0 Then remaining = 0
        Return Math.Min(size, remaining)
    End Function

    ''' <summary>
    ''' Name matches are exact and case-sensitive against the names parsed from the package's name
    ''' table.
    ''' </summary>
    Private Shared Function IsParamSfo(ByVal n As Names) As Boolean
        Return n.Name = "param.sfo"
    End Function

    Private Shared Function IsIcon0(ByVal n As Names) As Boolean
        Return n.Name = "icon0.png"
    End Function

    Private Shared Function IsIcon1(ByVal n As Names) As Boolean
        Return n.Name = "icon1.png"
    End Function

    Private Shared Function IsTrophy00(ByVal n As Names) As Boolean
        Return n.Name = "trophy/trophy00.trp"
    End Function

    Private Shared Function IsTrophy01(ByVal n As Names) As Boolean
        Return n.Name = "trophy/trophy01.trp"
    End Function

    Private Sub DataGridViewParams_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DataGridViewParams.CellBeginEdit
        ' Saves the selected cell's value before editing starts so CellValueChanged can compare
        ' against it.
        prv_value = DataGridViewParams.SelectedCells(0).Value
    End Sub

    Private Sub DataGridViewParams_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewParams.CellValueChanged

        ' When the value before the edit was not empty, the selected cell is set back to it, so
        ' that value is what the cell holds after the edit.
        If prv_value <> "" Then
            DataGridViewParams.SelectedCells(0).Value = prv_value
        End If

    End Sub

End Class
