' Resets the form between packages, saves and restores the option flags, and copies package
' entries out to disk. ClearCtrls rebuilds the export dropdown with an "All" item whose Tag is
' Nothing; every other dropdown item whose Tag is set is treated as a file entry with Name, Offset
' and Size members. The click handlers pass those entries to ExportFiles or ExportAllFiles, which
' seek into m_pkgfile and copy Size bytes. LoadCfg at load and SaveCfg at closing use the same
' five one-byte flags in the same order. Background work runs on m_thread, and a new task starts
' only when no earlier one is alive.
Imports System.IO
Imports System.Threading
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Items"
#End Region

#Region " Routines "
    ''' <summary>
    ''' Resets more than ClearCtrls does: it also restores the window title, drops the cached SFO,
    ''' icon, picture and trophy bytes and clears m_pkgfile. Until a new package is opened, the
    ''' export routines therefore have no source file.
    ''' </summary>
    Private Sub ClearForSplitMerge()
        ClearCtrls()

        Text = "PS4 Package Viewer"
        m_loaded = False
        m_loadedcontents = False

        PkgCabinet = New List(Of PKGArchive)
        PkgCabinetFoldersCount = 0
        PkgCabinetFilesCount = 0
        PkgCabinetDecryptedSize = 0

        pkg_digests = Nothing

        sfo_byte = Nothing
        icon_byte = Nothing
        pic_byte = Nothing
        trp_byte = Nothing

        m_pkgfile = ""
        m_titleid = ""
        m_contentid = ""
        m_region = ""
        m_longname = ""
        m_status = ""

        m_passcode = "00000000000000000000000000000000"

        TreeViewDirs.Nodes.Clear()
        ListViewFiles.Items.Clear()

        DataGridViewParams.SuspendLayout()
        DataGridViewParams.Rows.Clear()
        ' Each column is switched to NotSortable and back to Automatic to reset its sort state
        ' while leaving the column sortable by the user.
        For Each c As DataGridViewColumn In DataGridViewParams.Columns
            c.SortMode = DataGridViewColumnSortMode.NotSortable
            c.SortMode = DataGridViewColumnSortMode.Automatic
        Next
        DataGridViewParams.ResumeLayout()

        TextBoxExFind.Text = ""
        LabelName.Text = ""
        ToolStripStatusLabelStatus.Text = ""
    End Sub

    ''' <summary>
    ''' Returns the per-package fields and controls to their empty state and disables every menu
    ''' item that needs a loaded package. The export dropdown is emptied and given only the "All"
    ''' entry, so entries from the previous package cannot be exported.
    ''' </summary>
    Private Sub ClearCtrls()
        m_fakedlc = False
        m_pkgsize = 0
        m_actualsize = 0

        m_titleid = ""
        m_name = ""
        m_contentid = ""
        m_region = ""
        m_longname = ""
        m_pkgstatus = ""

        PkgCabinetFoldersCount = 0
        PkgCabinetFilesCount = 0
        PkgCabinetDecryptedSize = 0
        m_loaded = False
        m_loadedcontents = False

        PkgCabinet = New List(Of PKGArchive)
        PkgCabinetFoldersCount = 0
        PkgCabinetFilesCount = 0
        PkgCabinetDecryptedSize = 0

        pkg_digests = Nothing

        LabelName.Text = ""
        ToolStripStatusLabelStatus.Text = ""
        TextBoxExFind.Text = ""

        LabelName.BackColor = DefaultBackColor
        PictureBoxIcon.Image = My.Resources.icon

        DataGridViewParams.SuspendLayout()
        DataGridViewParams.Rows.Clear()
        DataGridViewParams.ResumeLayout()

        TreeViewDirs.Nodes.Clear()
        ListViewFiles.Items.Clear()

        CheckToolStripMenuItem.Enabled = False
        CopyLinksToolStripMenuItem.Tag = Nothing
        CopyLinksToolStripMenuItem.Enabled = False

        ClearToolStripMenuItem.Enabled = False
        OpenLocationToolStripMenuItem.Enabled = False
        ReloadToolStripMenuItem.Enabled = False

        ExtractPackageToolStripMenuItem.Enabled = False
        CheckIntegrityToolStripMenuItem.Enabled = False
        PropertiesToolStripMenuItem.Enabled = False

        ExportFilesToolStripMenuItem.Enabled = False
        ExportFilesToolStripMenuItem.DropDownItems.Clear()
        OpenLocationToolStripMenuItem.Enabled = False

        ' The Nothing Tag is how ExportAllFiles tells this entry apart from file entries, so the
        ' entry itself is never written out.
        Dim allfilestoolstriptoolcontextitem = New ToolStripMenuItem("All")
        allfilestoolstriptoolcontextitem.Tag = Nothing
        With allfilestoolstriptoolcontextitem
            AddHandler allfilestoolstriptoolcontextitem.Click, AddressOf ExportAllItem_Click
            ExportFilesToolStripMenuItem.DropDownItems.Add(allfilestoolstriptoolcontextitem)
        End With

        ' m_loadedcontents was set False a few lines above, so this always picks the darker F4
        ' grey here.
        TreeViewDirs.BackColor = If(m_loadedcontents = True, Color.FromArgb(&HFE, &HFE, &HFE), Color.FromArgb(&HF4, &HF4, &HF4))
        PanelList.Enabled = False
    End Sub

    ''' <summary>
    ''' n is late-bound and must expose Name, Offset and Size. For a Name of "sce_sys/icon0.png",
    ''' the dialog suggests "icon0.png" and offers the filter "icon0.png|*.png" followed by All
    ''' Files.
    ''' </summary>
    Private Sub ExportFiles(ByVal n As Object)
        Dim fsd As New SaveFileDialog
        With fsd
            .CheckPathExists = True
            .FileName = Path.GetFileName(n.Name)
            .Filter = Path.GetFileName(n.Name).ToLower & "|*" &
                          Path.GetExtension(n.Name).ToLower & "|All Files (*.*)|*.*"
            If .ShowDialog() = DialogResult.OK Then
                Try
                    ' The existing file is deleted first because the CreateNew mode below throws
                    ' if the target already exists.
                    If File.Exists(.FileName) Then File.Delete(.FileName)
                    Using s As New FileStream(m_pkgfile, FileMode.Open, FileAccess.Read, FileShare.Read)
                        s.Seek(n.Offset, SeekOrigin.Begin)
                        Using d As New FileStream(.FileName, FileMode.CreateNew, FileAccess.Write, FileShare.Read)
                            ' The array bound is Size - 1, so the array length equals Size and the
                            ' whole entry is held in memory. A Size of 0 gives an empty array. A
                            ' Size beyond Integer range makes CInt throw, and the Catch below
                            ' reports it.
                            Dim buffer As Byte() = New Byte(CInt(n.Size - 1)) {}
                            Dim read As Integer = s.Read(buffer, 0, buffer.Length)
                            ' Only the byte count that Read returned is written.
                            d.Write(buffer, 0, read)
                        End Using
                    End Using
                Catch ex As Exception
                    ' Errors are shown in the status strip and logged but not rethrown, so a
                    ' failed export leaves the form usable.
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
                    logger.AppendLine(ex.Message)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes each file entry of the dropdown under "&lt;chosen folder&gt;\&lt;package base
    ''' name&gt;" and keeps the entry's relative path. One source stream is reused, with a seek per
    ''' entry.
    ''' </summary>
    Private Sub ExportAllFiles()
        Dim fbd As New FolderBrowserDialogEx
        With fbd
            .Description = "Choose output folder to extract files:"
            .NewStyle = True
            .ShowEditBox = True
            .ShowBothFilesAndFolders = False 'False to show only directories
            .ShowFullPathInEditBox = True
            .ShowNewFolderButton = True
            .SelectedPath = Path.GetDirectoryName(m_pkgfile)
            If .ShowDialog() = DialogResult.OK Then
                Try
                    ' Example: choosing C:\out for D:\games\X.pkg gives C:\out\X.
                    Dim pkgdir As String = .SelectedPath & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile)
                    If Not Directory.Exists(pkgdir) Then Directory.CreateDirectory(pkgdir)
                    ' pkgroot ends in exactly one separator, so the prefix test below cannot match
                    ' a sibling folder such as C:\out\X2.
                    Dim pkgroot As String = Path.GetFullPath(pkgdir).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
                    Using s As New FileStream(m_pkgfile, FileMode.Open, FileAccess.Read, FileShare.Read)
                        ' Every dropdown item must be a ToolStripMenuItem. Any other kind of item
                        ' fails the loop's cast, and the Catch below reports the error.
                        For Each menuitem As ToolStripMenuItem In ExportFilesToolStripMenuItem.DropDownItems
                            Dim currfileinfo = menuitem.Tag
                            If menuitem.Tag IsNot Nothing Then
                                ' Forward slashes in the entry text become folder levels. For
                                ' example, "sce_sys/param.sfo" becomes C:\out\X\sce_sys\param.sfo.
                                Dim currfilename As String = (pkgdir & Path.DirectorySeparatorChar & menuitem.Text).Replace("/", Path.DirectorySeparatorChar)
                                ' An entry whose resolved path leaves the package folder, for
                                ' example through "..", is skipped without notice.
                                If Not Path.GetFullPath(currfilename).StartsWith(pkgroot, StringComparison.OrdinalIgnoreCase) Then Continue For

                                ' Missing parent folders for nested entries are created before the
                                ' file is opened.
                                If Not Directory.Exists(Path.GetDirectoryName(currfilename)) Then Directory.CreateDirectory(Path.GetDirectoryName(currfilename))
                                s.Seek(currfileinfo.Offset, SeekOrigin.Begin)
                                ' Create overwrites a file left by an earlier export.
                                Using d As New FileStream(currfilename, FileMode.Create, FileAccess.Write, FileShare.Read)
                                    ' The buffer is sized the same way as in ExportFiles, so a
                                    ' Size of 0 writes an empty file.
                                    Dim buffer As Byte() = New Byte(CInt(currfileinfo.Size - 1)) {}
                                    Dim read As Integer = s.Read(buffer, 0, buffer.Length)
                                    d.Write(buffer, 0, read)
                                End Using
                            End If
                        Next
                    End Using
                Catch ex As Exception
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
                    logger.AppendLine(ex.Message)
                End Try
            End If
        End With
    End Sub

#End Region

#Region " Events "

#Region " Context Menu "
    ''' <summary>
    ''' Finds the sender among its parent's items and passes that item's Tag to ExportFiles. The Tag
    ''' must be an entry object with Name, Offset and Size.
    ''' </summary>
    Private Sub ExportItem_Click(sender As Object, e As EventArgs)
        If TypeOf sender Is ToolStripMenuItem Then
            For Each item As ToolStripMenuItem In DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Items
                If item Is sender Then
                    ExportFiles(item.Tag)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Uses the same sender lookup as ExportItem_Click. The item's Tag is ignored, because
    ''' ExportAllFiles reads every entry from the dropdown itself.
    ''' </summary>
    Private Sub ExportAllItem_Click(sender As Object, e As EventArgs)
        If TypeOf sender Is ToolStripMenuItem Then
            For Each item As ToolStripMenuItem In DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Items
                If item Is sender Then
                    ExportAllFiles()
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' The item's Tag is converted with CStr, so it must hold the text to copy.
    ''' </summary>
    Private Sub CopyToClipBoard_Click(sender As Object, e As EventArgs)
        If TypeOf sender Is ToolStripMenuItem Then
            For Each item As ToolStripMenuItem In DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Items
                If item Is sender Then
                    My.Computer.Clipboard.SetText(CStr(item.Tag))
                    Exit For
                End If
            Next
        End If
    End Sub
#End Region

#Region " CFG "
    ''' <summary>
    ''' Overwrites Readme.txt beside the executable on every start. A failure, such as a read-only
    ''' folder, is only logged.
    ''' </summary>
    Private Sub WriteReadme()
        Try
            My.Computer.FileSystem.WriteAllText(System.IO.Path.GetDirectoryName(Application.ExecutablePath) & System.IO.Path.DirectorySeparatorChar & "Readme.txt", My.Resources.Readme, False)
        Catch ex As Exception
            logger.AppendLine(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' BinaryReader.Read decodes one character and returns -1 at the end of the stream. The single
    ''' bytes 0 and 1 written by SaveCfg decode as 0 and 1, and the reads follow the order SaveCfg
    ''' writes. A flag is only ever set to True: a 0, or a missing byte in a short file, leaves the
    ''' field and its check mark as they were.
    ''' </summary>
    Private Sub LoadCfg()
        Try
            If System.IO.File.Exists(bin) Then
                Using BR As New System.IO.BinaryReader(System.IO.File.OpenRead(bin))
                    If BR.Read = 1 Then
                        save_update = True
                        SaveResultsToolStripMenuItem.Checked = save_update
                    End If
                    If BR.Read = 1 Then
                        list_content = True
                        ListContentsToolStripMenuItem.Checked = list_content
                    End If
                    If BR.Read = 1 Then
                        ask_pass = True
                        AskForPassToolStripMenuItem.Checked = ask_pass
                    End If
                    If BR.Read = 1 Then
                        hide_image = True
                        HideImageToolStripMenuItem.Checked = hide_image
                    End If
                    If BR.Read = 1 Then
                        single_structure = True
                        SingleStructureToolStripMenuItem.Checked = single_structure
                    End If
                End Using
            End If
        Catch ex As Exception
            logger.AppendLine(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' BitConverter.GetBytes gives the four bytes of the Integer. On little-endian systems the
    ''' first byte is 1 or 0, and only that byte is written. File.OpenWrite does not truncate, but
    ''' an existing five-byte file is fully replaced because every save writes five bytes.
    ''' </summary>
    Private Sub SaveCfg()
        Try
            Using BW As New System.IO.BinaryWriter(File.OpenWrite(bin))
                BW.BaseStream.Write(If(save_update, BitConverter.GetBytes(1), BitConverter.GetBytes(0)), 0, 1)
                BW.BaseStream.Write(If(list_content, BitConverter.GetBytes(1), BitConverter.GetBytes(0)), 0, 1)
                BW.BaseStream.Write(If(ask_pass, BitConverter.GetBytes(1), BitConverter.GetBytes(0)), 0, 1)
                BW.BaseStream.Write(If(hide_image, BitConverter.GetBytes(1), BitConverter.GetBytes(0)), 0, 1)
                BW.BaseStream.Write(If(single_structure, BitConverter.GetBytes(1), BitConverter.GetBytes(0)), 0, 1)
            End Using
        Catch ex As Exception
            logger.AppendLine(ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The order matters: LoadCfg runs before the .dat check, whose branches can then clear check
    ''' marks that LoadCfg set.
    ''' </summary>
    Private Sub MyBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ResizeRedraw = True
        AutoScaleMode = AutoScaleMode.Font

        AllowDrop = True
        PictureBoxIcon.AllowDrop = True
        DataGridViewParams.AllowDrop = True

        ListViewTheme.SetTheme(ListViewFiles)
        ListViewTheme.SetTheme(TreeViewDirs)

        WriteReadme()
        LoadCfg()

        ImageListIcons.Images.Add("folder", SetBitmapBackgroundSize(My.Resources.folderImg, New Size(18, 18)))
        ImageListIcons.Images.Add("file", SetBitmapBackgroundSize(My.Resources.fileImg, New Size(18, 18)))
        ImageListIcons.Images.Add("back", SetBitmapBackgroundSize(My.Resources.backImg, New Size(18, 18)))
        ImageListIcons.Images.Add("png", SetBitmapBackgroundSize(My.Resources.pngImg, New Size(18, 18)))
        ImageListIcons.Images.Add("sfo", SetBitmapBackgroundSize(My.Resources.sfoImg, New Size(18, 18)))
        ImageListIcons.Images.Add("mp4", SetBitmapBackgroundSize(My.Resources.mp4Img, New Size(18, 18)))
        ImageListIcons.Images.Add("wav", SetBitmapBackgroundSize(My.Resources.wavImg, New Size(18, 18)))

        TreeViewDirs.BackColor = Color.FromArgb(&HF4, &HF4, &HF4)

        ' This looks for a file beside the executable with the same base name and a .dat
        ' extension. For example, Viewer.exe uses Viewer.dat.
        ' This runs after LoadCfg, so these unchecked marks replace any that LoadCfg restored.
        If Not File.Exists(dat) Then
            ' Only the menu check marks are cleared here. The list_content, hide_image and
            ' ask_pass fields keep whatever LoadCfg set.
            ExtraToolStripMenuItem.Enabled = False
            ExtraToolStripMenuItem.Visible = False
            ListContentsToolStripMenuItem.Checked = False
            HideImageToolStripMenuItem.Checked = False
            AskForPassToolStripMenuItem.Checked = False
        Else
            ' A .dat file that Decompress turns into Nothing is handled exactly like a missing
            ' one.
            If Decompress(File.ReadAllBytes(dat)) Is Nothing Then
                ExtraToolStripMenuItem.Enabled = False
                ExtraToolStripMenuItem.Visible = False
                ListContentsToolStripMenuItem.Checked = False
                HideImageToolStripMenuItem.Checked = False
                AskForPassToolStripMenuItem.Checked = False
            End If
        End If

        ' An existing thread that has finished leads to OpenPkgFromArgsOnLoad. No thread at all
        ' leads to OpenPkgFromArgsOnShown. A thread that is still alive means nothing is started.
        If m_thread IsNot Nothing Then
            If Not m_thread.IsAlive Then
                m_thread = New Thread(AddressOf OpenPkgFromArgsOnLoad)
                m_thread.Name = "OpenPkgThread"
                m_thread.Start()
            End If
        Else
            m_thread = New Thread(AddressOf OpenPkgFromArgsOnShown)
            m_thread.Name = "OpenPkgThread"
            m_thread.Start()
        End If
    End Sub

    Private Sub MyBase_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' frm_loading is cleared once, when the form is first displayed.
        frm_loading = False
    End Sub

    Private Sub MyBase_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Settings are saved before the user is asked, so they are written even if the close is
        ' then cancelled.
        SaveCfg()

        If m_thread IsNot Nothing AndAlso m_thread.IsAlive Then
            If MessageBox.Show("Do you want to abort current task?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Try
                    ' rp is terminated before the thread is aborted. An exception from either call
                    ' is logged, and the close goes on.
                    If rp IsNot Nothing Then rp.Terminate()
                    m_thread.Abort()
                Catch ex As Exception
                    logger.AppendLine(ex.Message)
                End Try
            Else
                ' Answering No keeps the form open and the task running.
                e.Cancel = True

            End If
        End If

        ' Temporary files and folders left by package tasks are removed on close; the running task
        ' still uses them when the close is cancelled.
        If e.Cancel Then Exit Sub
        ' The temporary files and folders are only removed when the close really proceeds.
        DeleteFiles({exe_orbis_tmp, exe_di_tmp, exe_sc_tmp, paramsfo_tmp})
        DeleteFolders({dir_ext_tmp, dir_tmp}, True)
    End Sub

    ''' <summary>
    ''' Uses the same guard as the load handler: a drop made while a task is running is ignored. The
    ''' DragEventArgs object is handed to the new thread.
    ''' </summary>
    Private Sub MyBase_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop, DataGridViewParams.DragDrop, PictureBoxIcon.DragDrop, TreeViewDirs.DragDrop, ListViewFiles.DragDrop
        If m_thread IsNot Nothing Then
            If Not m_thread.IsAlive Then
                m_thread = New Thread(AddressOf DragDropThread)
                m_thread.Name = "DragDropThread"
                m_thread.Start(e)
            End If
        Else
            m_thread = New Thread(AddressOf DragDropThread)
            m_thread.Name = "DragDropThread"
            m_thread.Start(e)
        End If
    End Sub

    Private Sub MyBase_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter, DataGridViewParams.DragEnter, PictureBoxIcon.DragEnter, TreeViewDirs.DragEnter, ListViewFiles.DragEnter
        ' Only file drops get the Copy effect. Any other data keeps the default None effect, so no
        ' DragDrop is raised for it.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub DragDropThread(ByVal eData As Object)
        ' This static switch turns off cross-thread checks for every control. PkgLoader runs on the
        ' form's own thread: under Mono, controls changed from here while the form paints them crash.
        Control.CheckForIllegalCrossThreadCalls = False
        ' eData is late-bound and must be the DragEventArgs passed in. Only the first existing
        ' file ending in ".pkg" (any case) is loaded, so dropping "a.txt" and "B.PKG" loads B.PKG.
        For Each filename As String In eData.Data.GetData(DataFormats.FileDrop)
            If File.Exists(filename) AndAlso filename.ToLower.EndsWith(".pkg") Then
                ' Invoke blocks until PkgLoader returns, so m_thread stays alive throughout the
                ' load. This keeps the IsAlive guards from starting another task meanwhile.
                Invoke(New Action(Of String)(AddressOf PkgLoader), filename)
                Exit For
            End If
        Next
    End Sub
#End Region

End Class
