' Handles the menu commands that extract files from the loaded package, check its integrity, merge
' split packages and switch the window's layout. Each extract path works out a target folder from
' the current list or tree selection. It then calls Extract, which disables the menus and starts
' ExtractAllThread or ExtractSingleThread on m_thread. It pumps window messages until that thread
' ends. Both workers and CheckIntegrityThread run the external tool through RunProcess, append its
' output to logger and pick a status message by searching that output for fixed phrases. They
' share m_thread, m_error, rp and m_status with the rest of the form.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Default extraction target is a folder beside the package, named after it without its
    ''' extension. For "D:\pkgs\GAME.pkg" that is "D:\pkgs\GAME\". Selected list items take priority
    ''' over the tree selection.
    ''' </summary>
    Private Sub ExtractToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExtractToolStripMenuItem.Click
        If ListViewFiles.SelectedItems.Count > 0 Then
            If ListViewFiles.SelectedItems.Count = 1 Then
                ' The folder is created here because the single-file case passes a full file path
                ' with singlefile True, and ExtractSingleThread then makes only that path's parent
                ' directory.
                Dim outpath As String = Path.GetDirectoryName(m_pkgfile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile)
                Directory.CreateDirectory(outpath)
                ' The item's display Text names the output file, while the worker finds the item
                ' inside the package through its Tag.
                Extract(m_pkgfile, Path.GetDirectoryName(m_pkgfile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar & ListViewFiles.SelectedItems(0).Text, False, True)
            Else
                ' Several selected items: the folder path keeps its trailing separator so
                ' ExtractSingleThread can append each item's package path to it.
                Extract(m_pkgfile, Path.GetDirectoryName(m_pkgfile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, False, False)
            End If
        Else
            ' With nothing in the list selected, only a tree node that has children triggers an
            ' extraction; a leaf node does nothing here.
            If TreeViewDirs.SelectedNode IsNot Nothing AndAlso TreeViewDirs.SelectedNode.Nodes.Count > 0 Then
                ' Nodes(0) is the tree's first top-level node; when it is selected the whole
                ' package is extracted with the all flag instead of a single path.
                If TreeViewDirs.Nodes(0).IsSelected Then
                    Extract(m_pkgfile, Path.GetDirectoryName(m_pkgfile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, True, False)
                Else
                    Extract(m_pkgfile, Path.GetDirectoryName(m_pkgfile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, False, False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' With exactly one plain file selected, a save dialog names the output file; in every other
    ''' case a folder dialog picks the base folder.
    ''' </summary>
    Private Sub ExtractToToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExtractToToolStripMenuItem.Click
        ' SubItems(1).Tag marks folders and the parent-folder "..." entry, which cannot be saved
        ' as a single file.
        If ListViewFiles.SelectedItems.Count = 1 AndAlso ListViewFiles.SelectedItems(0).SubItems(1).Tag <> "Folder" AndAlso ListViewFiles.SelectedItems(0).SubItems(1).Tag <> "..." Then
            Dim filename As String = Path.GetFileName(ListViewFiles.SelectedItems(0).Text), extension As String = Path.GetExtension(filename)
            Dim saveFileDialog As New SaveFileDialog
            With saveFileDialog
                .CheckPathExists = True
                .OverwritePrompt = True
                .InitialDirectory = Path.GetDirectoryName(m_pkgfile)
                .FileName = ListViewFiles.SelectedItems(0).Text
                ' A name with no extension leaves the filter unset, since Substring(1, ...) on an
                ' empty extension would fail.
                If extension.Length > 0 Then
                    ' The filter pairs a label with a pattern. For "param.sfo" it becomes
                    ' "SFO|*.sfo|param.sfo|param.sfo": the upper-case extension without its dot,
                    ' then the file's own name.
                    .Filter = extension.Substring(1, extension.Length - 1).ToUpper & "|*" & extension & "|" & filename & "|" & filename
                End If
                If .ShowDialog = DialogResult.OK Then
                    ' The chosen file name is passed as the full output path with singlefile True,
                    ' so the worker writes exactly there.
                    Extract(m_pkgfile, .FileName, False, True)
                End If
            End With
        Else
            With New FolderBrowserDialogEx()
                .ShowNewFolderButton = True
                .ShowFullPathInEditBox = True
                .ShowEditBox = True
                .Description = "Select the output path for the extracted file(s) :"
                .SelectedPath = Path.GetDirectoryName(m_pkgfile)
                If .ShowDialog() = DialogResult.OK Then ' continue selected
                    ' The tree selection is checked before the list here, the reverse of the plain
                    ' Extract command. ListViewFiles_SelectedIndexChanged clears the tree
                    ' selection, which keeps the two from being set at once.
                    If Not TreeViewDirs.SelectedNode Is Nothing Then
                        If TreeViewDirs.SelectedNode.Nodes.Count > 0 Then
                            If TreeViewDirs.Nodes(0).IsSelected Then
                                Extract(m_pkgfile, .SelectedPath & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, True, False)
                            Else
                                Extract(m_pkgfile, .SelectedPath & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, False, False)
                            End If
                        Else
                            ' A selected leaf node extracts only its own path under the chosen
                            ' folder, unlike the plain Extract command, which ignores leaf nodes.
                            Extract(m_pkgfile, .SelectedPath & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, False, False)
                        End If
                    ElseIf ListViewFiles.SelectedItems.Count > 0 Then
                        Extract(m_pkgfile, .SelectedPath & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, False, False)
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Runs one extraction on m_thread and blocks until it finishes, keeping the window responsive
    ''' by calling Application.DoEvents in a loop. all selects ExtractAllThread. Otherwise
    ''' ExtractSingleThread receives singlefile, which decides whether outpath is a folder or a
    ''' file.
    ''' </summary>
    Private Sub Extract(ByVal filename As String, ByVal outpath As String, ByVal all As Boolean, Optional ByVal singlefile As Boolean = False)
        Try
            Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Extracting File(s)...")
            ' The menus and list panel stay disabled for the whole run so no second extraction or
            ' reload can start while m_thread is alive.
            FileToolStripMenuItem.Enabled = False
            ToolsToolStripMenuItem.Enabled = False
            ExtraToolStripMenuItem.Enabled = False
            PanelList.Enabled = False
            ' Lets the window repaint the status text and disabled state before the worker starts.
            Application.DoEvents()

            ' m_error is reset per run; the worker sets it when it catches an exception.
            m_error = False
            If all Then
                m_thread = New System.Threading.Thread(Sub() ExtractAllThread(filename, outpath))
                m_thread.Name = "ExtractAllThread"
            Else
                m_thread = New System.Threading.Thread(Sub() ExtractSingleThread(filename, outpath, singlefile))
                m_thread.Name = "ExtractSingleThread"
            End If
            m_thread.Start()
            ' This loop is what makes Extract synchronous for its callers: it returns only after
            ' the worker thread has ended.
            Do While m_thread.IsAlive
                Application.DoEvents()
            Loop
            FileToolStripMenuItem.Enabled = True
            ToolsToolStripMenuItem.Enabled = True
            ExtraToolStripMenuItem.Enabled = True
            ' The list panel is re-enabled only when contents were loaded. The tree's near-white
            ' versus light-grey background shows the same state.
            PanelList.Enabled = m_loadedcontents
            TreeViewDirs.BackColor = If(m_loadedcontents, Color.FromArgb(254, 254, 254), Color.FromArgb(244, 244, 244))
        Catch ex As Exception
            logger.AppendLine(ex.Message)
            m_error = True
        End Try
    End Sub

    ''' <summary>
    ''' Extracts the whole package into outpath, which must end with a separator. That trailing
    ''' separator is removed for the tool's argument and kept for the folder renames under
    ''' single_structure.
    ''' </summary>
    Private Sub ExtractAllThread(filename As String, outpath As String)
        Control.CheckForIllegalCrossThreadCalls = False

        Try
            Dim exe As String
            Dim command As String
            Dim outpath2 As String = outpath
            ' Both slash kinds become the platform separator before the last character is dropped.
            ' "D:\out\GAME\" becomes "D:\out\GAME". An empty outpath makes Substring throw, which
            ' the outer Catch reports.
            outpath2 = outpath2.Replace("\", Path.DirectorySeparatorChar).Replace("/", Path.DirectorySeparatorChar)
            outpath2 = outpath2.Substring(0, outpath2.Length - 1)
            If Not Directory.Exists(outpath2) Then
                Directory.CreateDirectory(outpath2)
            End If

            rp = New RunProcess()

            exe = exe_orbis_tmp
            ' The tmp path loses its final character, and the package and output paths are quoted
            ' so spaces survive in the tool's command line.
            command = "img_extract --passcode 00000000000000000000000000000000 --tmp_path ""%tmp%"" ""%pkg%"" ""%outpath%""".Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).Replace("%pkg%", filename).Replace("%outpath%", outpath2).Replace("00000000000000000000000000000000", m_passcode)
            Dim temp As String = rp.RunProc(exe, command, Nothing, False)
            logger.AppendLine(temp)

            ' Success or failure is read only from the tool's text output. Output containing
            ' neither phrase leaves the "Extracting File(s)..." status unchanged.
            If temp.Contains("Image extract succeeded") Then
                ' Rename extracted folders
                If single_structure Then
                    ' These paths use the untrimmed outpath, so its trailing separator joins the
                    ' folder names. With outpath "D:\out\GAME\", src00 is "D:\out\GAME\Sc0".
                    Dim src01 As String = outpath & m_titleid

                    Dim src00 As String = outpath & "Sc0"
                    Dim src10 As String = outpath & "Image0"
                    Dim dest10 As String = outpath & "Image0" & Path.DirectorySeparatorChar & "sce_sys"
                    Try
                        ' Order matters: Sc0 is first moved to Image0\sce_sys, then Image0 as a
                        ' whole is renamed to the title id folder. Reversing the moves would leave
                        ' sce_sys in a new Image0 folder outside the title folder.
                        My.Computer.FileSystem.MoveDirectory(src00, dest10, True)
                        My.Computer.FileSystem.MoveDirectory(src10, src01, True)
                    Catch es As Exception
                        ' The files are out, but not in the single-structure layout.
                        logger.AppendLine(es.Message)
                        Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ " & es.Message)
                        ' Leaving here keeps the error message in the status bar instead of
                        ' overwriting it with "Extracting Complete."
                        Exit Sub
                    End Try
                End If
                Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Extracting Complete.")
            ElseIf temp.Contains("Error") Then
                Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Error While Extracting Files.")
            End If
        Catch ex As Exception
            m_error = True
            Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ " & ex.Message)
            logger.AppendLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Extracts each selected list item, or the selected tree node when the list has no selection.
    ''' Each target runs as a separate tool call, and the results are tallied into one status
    ''' message.
    ''' </summary>
    Private Sub ExtractSingleThread(filename As String, outpath As String, Optional singlefile As Boolean = False)
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            ' succeeded counts runs whose output says the extract succeeded. failed counts runs
            ' whose output contains "Error".
            Dim failed As Integer, succeeded As Integer

            Dim estring As New System.Text.StringBuilder
            If ListViewFiles.SelectedItems.Count > 0 Then
                ' Each item is either a file (non-empty SubItems(1).Text) or a folder. The "..."
                ' entry leaves pkgpath Nothing, so it is skipped further down.
                For Each lvi As ListViewItem In ListViewFiles.SelectedItems
                    Dim command, fpath, pkgpath As String, outpath2 As String = outpath, isfile As Boolean, exe As String, result As String
                    pkgpath = Nothing
                    If Not lvi.SubItems(1).Text = "" Then
                        ' The Tag holds the item's path with the root name in front. For Tag
                        ' "ROOT/sce_sys/param.sfo" with m_rootname "ROOT", this gives
                        ' "sce_sys/param.sfo".
                        fpath = lvi.Tag.ToString.Replace(m_rootname & "/", "")
                        estring.Append(fpath)
                        pkgpath = fpath
                        isfile = True
                    ElseIf lvi.SubItems(1).Text = "" AndAlso lvi.Tag <> "..." Then
                        fpath = lvi.Tag.ToString.Replace(m_rootname & "/", "")
                        estring.AppendLine(fpath)
                        pkgpath = fpath
                        isfile = False
                    End If
                    If pkgpath IsNot Nothing Then
                        pkgpath = pkgpath.Replace("\", "/")
                    End If
                    ' In folder mode the item's package path is appended to the base folder. For a
                    ' file, only its parent folder is created; for a folder, the folder itself is
                    ' created. In singlefile mode outpath2 stays the exact path from the save
                    ' dialog.
                    If Not singlefile Then
                        outpath2 &= pkgpath
                        outpath2 = outpath2.Replace("\", Path.DirectorySeparatorChar).Replace("/", Path.DirectorySeparatorChar)
                        If isfile Then
                            If Not Directory.Exists(Path.GetDirectoryName(outpath2)) Then
                                Directory.CreateDirectory(Path.GetDirectoryName(outpath2))
                            End If
                        Else
                            If Not Directory.Exists(outpath2) Then
                                Directory.CreateDirectory(outpath2)
                            End If
                        End If
                    End If
                    If pkgpath = Nothing Then
                    Else
                        ' Maps the displayed path back to the package's own folders.
                        ' "sce_sys/param.sfo" becomes "Sc0/param.sfo". "eboot.bin" becomes
                        ' "Image0/eboot.bin". Paths containing "/keystone" or "/about" also go
                        ' under Image0, even when they contain sce_sys.
                        If single_structure Then
                            If pkgpath.ToLower.Contains("/keystone") Or pkgpath.ToLower.Contains("/about") Then
                                pkgpath = "Image0/" & pkgpath
                            ElseIf pkgpath.ToLower.Contains("sce_sys") Then
                                pkgpath = pkgpath.Replace("sce_sys", "Sc0")
                            Else
                                pkgpath = "Image0/" & pkgpath
                            End If
                        End If
                        If isfile Then
                            If Not Directory.Exists(Path.GetDirectoryName(outpath2)) Then
                                Directory.CreateDirectory(Path.GetDirectoryName(outpath2))
                            End If
                        Else
                            If Not Directory.Exists(outpath2) Then
                                Directory.CreateDirectory(outpath2)
                            End If
                        End If
                        exe = exe_orbis_tmp
                        ' The package and the in-package path are joined by a colon into one
                        ' argument, so the tool extracts only that entry to outpath2.
                        command = "img_extract --passcode 00000000000000000000000000000000 --tmp_path ""%tmp%"" ""%pkg%"":""%in_path%"" ""%outpath%""".Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).Replace("%pkg%", filename).Replace("%in_path%", pkgpath).Replace("%outpath%", outpath2).Replace("00000000000000000000000000000000", m_passcode)
                        rp = New RunProcess()
                        result = rp.RunProc(exe, command, Nothing, False)
                        logger.AppendLine(result)
                        ' Only runs whose output contains one of the two phrases are counted; any
                        ' other output adds to neither total.
                        If result.Contains("Image extract succeeded") Then
                            succeeded += 1
                        ElseIf result.Contains("Error") Then
                            failed += 1
                        End If
                    End If
                Next
            Else
                Dim command, pkgpath, outpath2 As String, exe As String, result As String
                pkgpath = Nothing : outpath2 = outpath
                ' The tree path, with the root prefix removed and backslashes turned into slashes,
                ' is the in-package path.
                pkgpath = TreeViewDirs.SelectedNode.FullPath.Replace(m_rootname & "/", "").Replace("\", "/")
                ' When the node is the root itself, the trailing separator is trimmed so the
                ' folder name matches what ExtractAllThread passes to the tool.
                If Not pkgpath = m_rootname Then
                    outpath2 &= pkgpath
                    outpath2 = outpath2.Replace("\", Path.DirectorySeparatorChar).Replace("/", Path.DirectorySeparatorChar)
                Else
                    outpath2 = outpath2.Substring(0, outpath2.Length - 1)
                End If
                If single_structure Then
                    If pkgpath.ToLower.Contains("/keystone") Or pkgpath.ToLower.Contains("/about") Then
                        pkgpath = "Image0/" & pkgpath
                    ElseIf pkgpath.ToLower.Contains("sce_sys") Then
                        pkgpath = pkgpath.Replace("sce_sys", "Sc0")
                    Else
                        pkgpath = "Image0/" & pkgpath
                    End If
                End If
                If Not Directory.Exists(outpath2) Then
                    Directory.CreateDirectory(outpath2)
                End If
                exe = exe_orbis_tmp
                ' Only a pkgpath that still equals m_rootname uses the whole-package command
                ' without a colon path; anything else names a single entry.
                If pkgpath = m_rootname Then
                    command = "img_extract --passcode 00000000000000000000000000000000 --tmp_path ""%tmp%"" ""%pkg%"" ""%outpath%""".Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).Replace("%pkg%", filename).Replace("%outpath%", outpath2).Replace("00000000000000000000000000000000", m_passcode)
                Else
                    command = "img_extract --passcode 00000000000000000000000000000000 --tmp_path ""%tmp%"" ""%pkg%"":""%in_path%"" ""%outpath%""".Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).Replace("%pkg%", filename).Replace("%in_path%", pkgpath).Replace("%outpath%", outpath2).Replace("00000000000000000000000000000000", m_passcode)
                End If
                rp = New RunProcess()
                result = rp.RunProc(exe, command, Nothing, False)
                logger.AppendLine(result)
                If result.Contains("Image extract succeeded") Then
                    succeeded += 1
                ElseIf result.Contains("Error") Then
                    failed += 1
                End If
            End If

            ' With 3 targets, 2 succeeded and 1 failed, the status reads "Extracting Complete With
            ' 1 Error(s)." When none succeed it reports a plain error. With no failures it always
            ' says complete, including when nothing was counted.
            If failed > 0 Then
                If succeeded > 0 Then
                    Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ " & "Extracting Complete With # Error(s).".Replace("#", failed))
                Else
                    Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Error While Extracting Files.")
                End If
            Else
                Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Extracting Complete.")
            End If
        Catch ex As Exception
            m_error = True
            Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ " & ex.Message)
            logger.AppendLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A right-click selects the node under the pointer, or clears the selection over empty space.
    ''' The extract menu then opens only when a node was hit, so its commands act on that node.
    ''' Exceptions here are ignored.
    ''' </summary>
    Private Sub TreeViewDirs_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles TreeViewDirs.MouseUp
        Try
            If e.Button = MouseButtons.Right Then
                Dim p As New Point(e.X, e.Y)
                Dim node As TreeNode = TreeViewDirs.GetNodeAt(p)
                If Not TreeViewDirs.SelectedNode Is node Then
                    TreeViewDirs.SelectedNode = node
                End If
                If Not node Is Nothing Then
                    ContextMenuStripExtract.Show(TreeViewDirs, e.Location.X, e.Location.Y)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ExtractPackageToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExtractPackageToolStripMenuItem.Click
        With New FolderBrowserDialogEx()
            .ShowNewFolderButton = True
            .ShowFullPathInEditBox = True
            .ShowEditBox = True
            .Description = "Select the output path for the extracted file(s) :"
            .SelectedPath = Path.GetDirectoryName(m_pkgfile)
            ' AndAlso means ReExportDat runs only after the folder is confirmed, and the
            ' extraction starts only when it returns True.
            If .ShowDialog() = DialogResult.OK AndAlso ReExportDat() Then ' continue selected
                Extract(m_pkgfile, .SelectedPath & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & Path.DirectorySeparatorChar, True, False)
            End If
        End With
    End Sub
    Private Sub CheckIntegrityToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CheckIntegrityToolStripMenuItem.Click
        ' The integrity check starts only when ReExportDat returns True.
        If ReExportDat() Then
            CheckIntegrity(m_pkgfile)
        End If
    End Sub
    ''' <summary>
    ''' Uses the same disable, start-thread and pump-until-finished pattern as Extract. Its Catch
    ''' restores the menus and panel as well, so a failure to start the thread does not leave them
    ''' disabled.
    ''' </summary>
    Private Sub CheckIntegrity(ByVal filename As String)
        Try
            FileToolStripMenuItem.Enabled = False
            ToolsToolStripMenuItem.Enabled = False
            ExtraToolStripMenuItem.Enabled = False
            PanelList.Enabled = False
            m_error = False

            m_thread = New System.Threading.Thread(Sub() CheckIntegrityThread(filename))
            m_thread.Name = "CheckIntegrityThread"
            m_thread.Start()
            Do While m_thread.IsAlive
                Application.DoEvents()
            Loop
            FileToolStripMenuItem.Enabled = True
            ToolsToolStripMenuItem.Enabled = True
            ExtraToolStripMenuItem.Enabled = True
            PanelList.Enabled = m_loadedcontents
            TreeViewDirs.BackColor = If(m_loadedcontents, Color.FromArgb(254, 254, 254), Color.FromArgb(244, 244, 244))
        Catch ex As Exception
            m_error = True
            FileToolStripMenuItem.Enabled = True
            ToolsToolStripMenuItem.Enabled = True
            ExtraToolStripMenuItem.Enabled = True
            PanelList.Enabled = m_loadedcontents
            TreeViewDirs.BackColor = If(m_loadedcontents, Color.FromArgb(254, 254, 254), Color.FromArgb(244, 244, 244))
            Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
            logger.AppendLine(ex.Message)
        End Try
    End Sub
    Private Sub CheckIntegrityThread(filename As String)
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            ' A prefix of three characters or fewer in m_status is dropped. An empty m_status
            ' shows just "Checking Integrity...".
            Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(m_status.Length > 3, m_status & " ~ Checking Integrity...", "Checking Integrity..."))
            Dim exe, command As String
            exe = exe_orbis_tmp
            ' Format checking is turned off and only the integrity check runs on the package.
            command = "img_verify --passcode 00000000000000000000000000000000 --tmp_path ""%tmp%"" --format_check off --integrity_check on ""%pkg%""".Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).Replace("%pkg%", filename).Replace("00000000000000000000000000000000", m_passcode)
            rp = New RunProcess()
            Dim temp As String = rp.RunProc(exe, command, Nothing, False)
            logger.AppendLine(temp)
            ' A finish with warnings counts as success. Any other output, including an empty one,
            ' is reported as finished with errors.
            If temp.Contains("Check Integrity Process successfully finished.") Or temp.Contains("Check Integrity Process finished with warning(s).") Then
                Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(m_status.Length > 3, m_status & " ~ Checking Integrity Successfully Finished.", "Checking Integrity Successfully Finished."))
            Else
                Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(m_status.Length > 3, m_status & " ~ Check Integrity Finished With Error(s).", "Check Integrity Finished With Error(s)."))
            End If
        Catch ex As Exception
            m_error = True
            Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(m_status.Length > 3, m_status & " ~ " & ex.Message, ex.Message))
            logger.AppendLine(ex.Message)
        End Try
    End Sub

    Private Sub ListContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListContentsToolStripMenuItem.Click
        ' Loads the package's contents only the first time the list view is switched on, while
        ' PkgCabinet is still empty and the package file exists.
        If ListContentsToolStripMenuItem.Checked AndAlso PkgCabinet.Count <= 0 AndAlso IO.File.Exists(m_pkgfile) Then
            PkgLoader(m_pkgfile)
        End If
    End Sub

    Private Sub SingleStructureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SingleStructureToolStripMenuItem.Click
        ' Reloads only when contents are already loaded, so switching the layout rebuilds an
        ' existing listing and never starts a first load.
        If ListContentsToolStripMenuItem.Checked AndAlso PkgCabinet.Count > 0 AndAlso IO.File.Exists(m_pkgfile) Then
            PkgLoader(m_pkgfile)
        End If
    End Sub

    Private Sub PropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesToolStripMenuItem.Click
        ' File dropping on the main form is turned off while the modal properties dialog is open
        ' and restored once it closes.
        Me.AllowDrop = False
        PropertiesForm.ShowDialog()
        Me.AllowDrop = True
    End Sub

    Private Sub HideImageToolStripMenuItem_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideImageToolStripMenuItem.CheckStateChanged
        ResizePanel()
    End Sub

    Private Sub FileToolStripMenuItem_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileToolStripMenuItem.DropDownOpening
        ReloadToolStripMenuItem.Enabled = IO.File.Exists(m_pkgfile)
        OpenLocationToolStripMenuItem.Enabled = IO.File.Exists(m_pkgfile)
    End Sub

    ''' <summary>
    ''' Copies the two menu check states into list_content and hide_image, then lays out the panels.
    ''' The list panel and the parameter grid share the same bounds, and only one of them is shown
    ''' at a time.
    ''' </summary>
    Private Sub ResizePanel()
        Me.SuspendLayout()
        list_content = ListContentsToolStripMenuItem.Checked
        DataGridViewParams.Enabled = Not list_content : DataGridViewParams.Visible = Not list_content
        PanelList.Visible = list_content
        hide_image = HideImageToolStripMenuItem.Checked
        PictureBoxIcon.Visible = Not hide_image
        LabelName.Visible = Not hide_image
        ' Hiding the image moves the panels left to x 12 instead of 275. Width is the form width
        ' minus that x minus 30. For a form 800 wide that gives 758 with the image hidden and 495
        ' with it shown.
        If hide_image Then
            PanelList.Location = New Point(12, 39)
            PanelList.Size = New Size(Width - PanelList.Location.X - 30, PanelList.Height)
            DataGridViewParams.Location = PanelList.Location
            DataGridViewParams.Size = PanelList.Size
        Else
            PanelList.Location = New Point(275, 39)
            PanelList.Size = New Size(Width - PanelList.Location.X - 30, PanelList.Height)
            DataGridViewParams.Location = PanelList.Location
            DataGridViewParams.Size = PanelList.Size
        End If

        If list_content Then
            DataGridViewParams.Hide()
        Else
            DataGridViewParams.Show()
        End If
        Me.ResumeLayout()
        ' The list view is resized after ResumeLayout so it works from the panel's new size.
        ResizeListView()
    End Sub

    Private Sub ListViewFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewFiles.SelectedIndexChanged
        ' Clearing the tree selection makes the list the active selection for the extract
        ' commands. Those commands check the tree node whenever the list has nothing selected, and
        ' ExtractTo checks it before the list.
        TreeViewDirs.SelectedNode = Nothing
    End Sub

    Private Sub ManualCheckToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualCheckToolStripMenuItem.Click
        CheckUpdateForm.ShowDialog()
    End Sub

    Private Sub MergePackageToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MergePackageToolStripMenuItem.Click
        ' The form is cleared before files are picked, so it is also cleared when the dialog is
        ' cancelled.
        ClearForSplitMerge()
        Dim error_merge As Boolean = False
        Dim pkglist As New ArrayList
        With New OpenFileDialog
            .Multiselect = True
            .CheckFileExists = True
            .Title = "Select PS4 PKGs in sequence order to merge:"
            .Filter = "PS4 PKG Files (*.PKG)|*.PKG|All Files (*.*)|*.*"
            If .ShowDialog = DialogResult.OK Then
                pkglist.AddRange(.FileNames)
            Else
                ' A cancelled dialog is remembered so the "at least two packages" message is not
                ' shown for it.
                error_merge = True
            End If
        End With
        If pkglist.Count > 1 Then
            ' The parts are sorted as strings, so their order follows their file names. The
            ' confirmation below shows the user that order before anything is merged.
            pkglist.Sort()
            With New SaveFileDialog
                .CheckPathExists = True
                ' The suggested name drops the first part's "_0" suffix, so "GAME_0.PKG" becomes
                ' "GAME.PKG". Only an all upper-case or all lower-case extension is matched.
                .FileName = Path.GetFileName(pkglist.Item(0).ToString).Replace("_0.PKG", ".PKG").Replace("_0.pkg", ".pkg")
                .Title = "Enter a name for the merged PKG file:"
                .Filter = "PS4 PKG File (*.PKG)|*.PKG"

                If .ShowDialog = DialogResult.OK Then
                    Dim sb As New Text.StringBuilder
                    sb.AppendLine.AppendLine()
                    For Each pkg As Object In pkglist
                        sb.AppendLine(Path.GetFileName(pkg.ToString))
                    Next
                    If MessageBox.Show("Is this the right order?" & sb.ToString, "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        ' The first part is loaded before PkgMerger receives the sorted list and
                        ' the output file name.
                        PkgLoader(pkglist.Item(0).ToString)
                        PkgMerger(pkglist, .FileName)
                    End If
                End If
            End With
        ElseIf Not error_merge Then
            ' Reached when exactly one file was picked, since a cancelled dialog sets error_merge.
            Call StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, "Add at least two packages to merge it into one.")
        End If
    End Sub
End Class
