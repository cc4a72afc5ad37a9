' Merges split package parts into one file and splits a large package into 4 GiB parts, asks a web
' service for a title's update data, and lists a package's contents through an external tool.
' Merge, split and update check each start a worker thread and then pump the UI message loop with
' Application.DoEvents until the worker ends. The worker reports failure only through the shared
' m_error flag and the status bar. LoadPackageContents sets m_loadedcontents, which the update
' checker later reads to re-enable the list panel, and the update checker leaves its download
' links in CopyLinksToolStripMenuItem.Tag for the menu handlers below.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Net
Imports System.Net.Security

Imports PS4PKGViewerNS.RoundBytesFormats
Imports PS4PKGViewerNS.Utils

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Functions/Actions"

#Region "Merge/Split"

    ''' <summary>
    ''' Join splited packages
    ''' </summary>
    Private Sub PkgMerger(ByVal filelist As ArrayList, ByVal ofilename As String)
        ' The Extra menu's enabled state is saved here and restored after the Try block, on both
        ' success and failure.
        Dim extraenabled As Boolean = ExtraToolStripMenuItem.Enabled
        Try
            ExtraToolStripMenuItem.Enabled = False

            ToolsToolStripMenuItem.Enabled = False
            m_error = False
            ' The copy runs on a worker thread. This method then blocks in the DoEvents loop, so
            ' the caller does not return until the merge has finished, while the form still
            ' repaints and shows progress.
            m_thread = New Thread(Sub()
                                      PkgMergerThread(filelist, ofilename)
                                  End Sub)
            m_thread.Name = "PkgMergerThread"
            m_thread.Start()

            While m_thread.IsAlive
                Application.DoEvents()
            End While

            ' m_error is cleared before the thread starts and set only by the worker's Catch, so
            ' the merged file is loaded only when every step succeeded.
            If Not m_error Then
                PkgLoader(ofilename)
                ' The merged size is put in front of whatever status text PkgLoader has just left.
                ' For example, a 9 GiB file might show "Merged and Loaded, Size 9 GB ~ " followed
                ' by the earlier text.
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus,
                                      "Merged and Loaded, Size %".Replace("%",
                                      RoundBytes(CULng(New FileInfo(ofilename).Length), SizeFormats.Auto, 2)) & " ~ " & ToolStripStatusLabelStatus.Text)
            End If
        Catch ex As Exception
            ' This handles failures in this method itself, such as the thread failing to start or
            ' PkgLoader throwing. The worker handles its own errors.
            m_error = True
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
            logger.AppendLine(ex.Message)
        End Try
        ExtraToolStripMenuItem.Enabled = extraenabled
    End Sub

    ''' <summary>
    ''' Join splited packages
    ''' </summary>
    Private Sub PkgMergerThread(ByVal filelist As ArrayList, ByVal ofilename As String)
        Try
            ' This turns off the cross-thread check. The menus are still changed on the form's
            ' thread through Invoke, and StatusStripTextUpdate invokes there by itself.
            Control.CheckForIllegalCrossThreadCalls = False
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, "Checking Package For Merging...")
            ' The menus are disabled on the form's thread for the length of the merge. The Catch
            ' below turns them back on only when the merge fails.
            Invoke(New MethodInvoker(Sub()
                                         FileToolStripMenuItem.Enabled = False
                                         ClearToolStripMenuItem.Enabled = False
                                         OpenLocationToolStripMenuItem.Enabled = False
                                         ReloadToolStripMenuItem.Enabled = False
                                         ToolsToolStripMenuItem.Enabled = False
                                     End Sub))
            ' The output is opened below with FileMode.CreateNew, which throws if the file already
            ' exists, so any earlier file at that path is deleted first.
            If File.Exists(ofilename) Then
                File.Delete(ofilename)
            End If
            Dim size As Long = 0
            ' Each part must exist before any bytes are written. The summed length is the
            ' denominator for the progress percentage.
            For Each item In filelist
                If Not File.Exists(item) Then Throw New Exception("File not found!")
                size += New FileInfo(item).Length
            Next
            ' Only the first listed file is checked: its first UInt32, read through ReadUInt32,
            ' must equal a fixed value. The order of filelist therefore matters, and the base
            ' package must come first.
            Using reader As New BinaryReader(File.OpenRead(filelist(0).ToString))
                If ReadUInt32(reader) <> 2135117396UL Then Throw New Exception("Not a valid package! ( Make sure that this is a base PS4 package, not the splited one! )")
            End Using
            Using outputstream As New FileStream(ofilename, FileMode.CreateNew, FileAccess.Write, FileShare.Read)
                ' The parts are appended in list order, each copied in 512 KiB blocks (upper bound
                ' 524287, so 524288 bytes).
                For Each item In filelist
                    Using infilestream As New FileStream(item, FileMode.Open, FileAccess.Read, FileShare.Read)
                        Dim data As Byte() = New Byte(524287) {}
                        Dim bytesread As Int32 = infilestream.Read(data, 0, data.Length)
                        While bytesread > 0
                            outputstream.Write(data, 0, bytesread)
                            bytesread = infilestream.Read(data, 0, data.Length)
                            ' Progress is the bytes written so far over the total input. For
                            ' example, 2 GiB written of 8 GiB gives 0.25, which the "#0%" format
                            ' shows as "25%".
                            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, Format(outputstream.Length / size, "#0%") & " Merging...")
                        End While
                    End Using
                Next
                ' This final update shows the full percentage once the last part has been copied.
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, Format(outputstream.Length / size, "#0%") & " Merging...")
            End Using
            ' m_pkgfile is pointed at the merged file, so later work that uses m_pkgfile, such as
            ' the ".bin" passcode lookup in LoadPackageContents, applies to the merged package.
            m_pkgfile = ofilename
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, "Merging Complete, Size %".Replace("%", RoundBytes(CULng(New FileInfo(ofilename).Length), SizeFormats.Auto, 2)))
        Catch ex As Exception
            ' Setting m_error stops PkgMerger from loading the output.
            m_error = True
            Invoke(New MethodInvoker(Sub()
                                         FileToolStripMenuItem.Enabled = True
                                         ClearToolStripMenuItem.Enabled = True
                                         OpenLocationToolStripMenuItem.Enabled = True
                                         ReloadToolStripMenuItem.Enabled = True
                                         ToolsToolStripMenuItem.Enabled = True
                                     End Sub))
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
            logger.AppendLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Split the package
    ''' </summary>
    Private Sub PkgSpliter(ByVal filename As String, ByVal output As String)
        ' Unlike PkgMerger, this method does not disable any menus before starting. The worker
        ' disables them itself.
        Dim extraenabled As Boolean = ExtraToolStripMenuItem.Enabled
        Try
            m_error = False
            ' As with merging, the worker runs on its own thread while this method pumps DoEvents
            ' until it ends.
            m_thread = New Thread(Sub()
                                      PkgSpliterThread(filename, output)
                                  End Sub)
            m_thread.Name = "PkgSpliter"
            m_thread.Start()
            While m_thread.IsAlive
                Application.DoEvents()
            End While
        Catch ex As Exception
            ' If this method throws, the menus the worker may have disabled are turned back on
            ' here, on the UI thread.
            m_error = True
            FileToolStripMenuItem.Enabled = True
            ClearToolStripMenuItem.Enabled = True
            OpenLocationToolStripMenuItem.Enabled = True
            ReloadToolStripMenuItem.Enabled = True
            ToolsToolStripMenuItem.Enabled = True
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
            logger.AppendLine(ex.Message)
        End Try
        ExtraToolStripMenuItem.Enabled = extraenabled
    End Sub

    ''' <summary>
    ''' Split the package into 4GB packages
    ''' </summary>
    Private Sub PkgSpliterThread(ByVal filename As String, ByVal output As String)
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, "Checking Package For Splitting...")
            Invoke(New MethodInvoker(Sub()
                                         FileToolStripMenuItem.Enabled = False
                                         ClearToolStripMenuItem.Enabled = False
                                         OpenLocationToolStripMenuItem.Enabled = False
                                         ReloadToolStripMenuItem.Enabled = False
                                         ToolsToolStripMenuItem.Enabled = False
                                     End Sub))
            ' The output directory is created if it is missing. Each part is written there as
            ' <name>_<n><ext>, with n counting up from 0.
            If Not Directory.Exists(output) Then Directory.CreateDirectory(output)

            Dim pkginfo As New FileInfo(filename)
            Dim size As Long = pkginfo.Length
            ' parts counts the steps of 4294967296 from 0 up to and including size. For example,
            ' 10 GiB gives i = 0, 4 GiB and 8 GiB, so 3 parts, and an empty file gives 1. This
            ' count is only used in the final status message.
            Dim parts As Int16 = 0
            For i As Long = 0 To size Step 4294967296
                parts += 1
            Next

            Dim totalbyteread As Long = 0
            Using reader As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim currentbyteread As Int64 = 0
                Dim datablock As Byte() = New Byte(524287) {}
                Dim bytesread As Int32 = reader.Read(datablock, 0, datablock.Length)
                Dim splited As Int16 = 0
                ' The first part, with suffix _0, is opened before the loop. FileMode.CreateNew
                ' makes the split fail if a part with that name already exists.
                Dim writer As New FileStream(output & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(filename) & "_" & splited.ToString & Path.GetExtension(filename), FileMode.CreateNew, FileAccess.Write, FileShare.Read)
                ' Each pass writes the block it just read, advances the counters, and picks the
                ' size of the next read.
                While bytesread > 0
                    writer.Write(datablock, 0, bytesread)
                    currentbyteread += datablock.Length
                    totalbyteread += datablock.Length
                    If (currentbyteread + bytesread) > 4294967296 Then
                        datablock = New Byte(CInt(4294967296 - currentbyteread)) {}
                    Else
                        datablock = New Byte(524287) {}
                    End If
                    ' When the current part reaches exactly 4294967296 bytes, it is closed and the
                    ' next numbered part is opened, with the counter and block size reset. With
                    ' full 512 KiB reads, this happens after 8192 blocks.
                    If writer.Length = 4294967296 Then
                        writer.Close()
                        splited += 1
                        currentbyteread = 0
                        datablock = New Byte(524287) {}
                        writer = New FileStream(output & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(filename) & "_" & splited.ToString & Path.GetExtension(filename), FileMode.CreateNew, FileAccess.Write, FileShare.Read)
                    End If
                    bytesread = reader.Read(datablock, 0, datablock.Length)
                    ' Progress is totalbyteread over the file size, rounded half away from zero to
                    ' a whole percent.
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, CInt(Math.Round(totalbyteread / size * 100, 0, MidpointRounding.AwayFromZero)) & "% Splitting...")
                End While
                ' The last, partial part is closed here. The earlier parts are closed in the loop
                ' when they reach the size limit.
                writer.Close()
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, CInt(Math.Round(totalbyteread / size * 100, 0, MidpointRounding.AwayFromZero)) & "% Splitting...")
            End Using
            ' On success the worker re-enables the menus itself, unlike the merge worker.
            Invoke(New MethodInvoker(Sub()
                                         FileToolStripMenuItem.Enabled = True
                                         ClearToolStripMenuItem.Enabled = True
                                         OpenLocationToolStripMenuItem.Enabled = True
                                         ReloadToolStripMenuItem.Enabled = True
                                         ToolsToolStripMenuItem.Enabled = True
                                     End Sub))
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, "Splitting Complete, Package Count %".Replace("%", parts))
        Catch ex As Exception
            m_error = True
            Invoke(New MethodInvoker(Sub()
                                         FileToolStripMenuItem.Enabled = True
                                         ClearToolStripMenuItem.Enabled = True
                                         OpenLocationToolStripMenuItem.Enabled = True
                                         ReloadToolStripMenuItem.Enabled = True
                                         ToolsToolStripMenuItem.Enabled = True
                                     End Sub))
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
            logger.AppendLine(ex.Message)
        End Try
    End Sub

#End Region

#Region "Update Check"

    ''' <summary>
    ''' The Tools dropdown is closed and the menus and list are disabled while the check runs, so no
    ''' other action can start until the worker thread ends.
    ''' </summary>
    Private Sub PkgUpdateChecker()
        Try
            PanelList.Enabled = False
            FileToolStripMenuItem.Enabled = False
            ToolsToolStripMenuItem.Enabled = False
            ExtraToolStripMenuItem.Enabled = False
            ClearToolStripMenuItem.Enabled = False
            ToolsToolStripMenuItem.HideDropDown()
            CheckForUpdateToolStripMenuItem.HideDropDown()
            CheckToolStripMenuItem.Enabled = False
            m_thread = New Thread(AddressOf PkgUpdateCheckerThread)
            m_thread.Name = "PkgUpdateChecker"
            ' The worker runs in a single-threaded apartment, and this method waits for it in the
            ' DoEvents loop.
            m_thread.SetApartmentState(ApartmentState.STA)
            m_thread.Start()
            While m_thread.IsAlive
                Application.DoEvents()
            End While
            CheckToolStripMenuItem.Enabled = True
            ClearToolStripMenuItem.Enabled = True
            FileToolStripMenuItem.Enabled = True
            ToolsToolStripMenuItem.Enabled = True
            ExtraToolStripMenuItem.Enabled = True
            ' The list panel goes back to the state that LoadPackageContents left, not simply to
            ' enabled.
            PanelList.Enabled = m_loadedcontents
        Catch ex As Exception
            m_error = True
            logger.AppendLine(ex.Message)
        End Try
    End Sub

    Private Sub PkgUpdateCheckerThread()
        Control.CheckForIllegalCrossThreadCalls = False
        Try
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ ( Checking for Update... )")
            Dim titleid As String = m_titleid
            ' Replace applies only to the string literal, not to the UpdateServer setting, so only
            ' the placeholder in the query is replaced with the title id. Only the patches URL
            ' (manifest) is requested below.
            Dim submit As String = My.Settings.UpdateServer & "/submit_api?id=XXXX0000_00".Replace("XXXX0000", titleid)
            Dim meta As String = My.Settings.UpdateServer & "/dataApi?id=XXXX0000_00&env=NP&method=meta".Replace("XXXX0000", titleid)
            Dim manifest As String = My.Settings.UpdateServer & "/dataApi?id=XXXX0000_00&env=NP&method=patches".Replace("XXXX0000", titleid)
            Dim res_content As String = ""
            Dim res_manifest As String = ""
            Dim res_playgo As String = ""
            Dim client As New Net.WebClient
            client.Encoding = Encoding.UTF8
            ' The whole check fails into the outer Catch if the download throws, and the error
            ' text is then shown after m_status.
            res_content = client.DownloadString(manifest)
            ' The reply is tested case-insensitively for an error flag. When it is present, no
            ' further requests are made.
            If res_content.ToLower.Contains("""error"":true") Then
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ ( Update not Found )")
            Else
                ' The manifest URL taken from the reply decides the rest of the check. Without it,
                ' the check reports that no update was found.
                Dim res_url As String = GetJsonManifestValue(res_content)
                If Not res_url Is Nothing Then
                    res_manifest = client.DownloadString(res_url)
                    Dim appinf As New StringBuilder
                    ' An update is reported only when the service's version differs from both
                    ' appver and ver. Otherwise the package is treated as already holding the
                    ' latest update.
                    If GetJsonValue(res_content, "version") <> appver AndAlso GetJsonValue(res_content, "version") <> ver Then
                        appinf.Append(m_status)
                        appinf.Append(" ~ ( Found an Update v").Append(GetJsonValue(res_content, "version"))
                        ' system_ver is shown in hex, with a dot after the first digit, cut to
                        ' four characters. For example, 84213760 is hex 5050000, which becomes
                        ' "5.050000" and then "5.05".
                        appinf.Append(" - System v").Append(Hex(GetJsonValue(res_content, "system_ver")).Insert(1, ".").Substring(0, 4))
                        appinf.Append(" - Size ").Append(RoundBytes(CULng(Val(GetJsonValue(res_content, "size"))), SizeFormats.Auto, 2))
                        StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, appinf.ToString)
                        ' The closing parenthesis is appended on the UI thread after the status
                        ' update, which completes the "( Found an Update" text begun above.
                        Invoke(New MethodInvoker(Sub() ToolStripStatusLabelStatus.Text &= " )"))
                    Else
                        StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ ( This Package Contains The Latest Update )")
                    End If
                    Dim res_delta As String = GetJsonDPValue(res_content)
                    ' The links are joined with CRLF: the delta link first, when there is one,
                    ' then the package links from the manifest.
                    Dim newlink As String = If(Not res_delta Is Nothing, res_delta & vbCrLf & GetJsonManifestPkgValue(res_manifest), GetJsonManifestPkgValue(res_manifest))
                    If Not newlink Is Nothing AndAlso newlink.Length > 0 Then
                        ' Storing the links in the menu's Tag both enables Copy Links and makes
                        ' the Tools menu label the check as "Re-Check".
                        Invoke(New MethodInvoker(Sub()
                                                     CopyLinksToolStripMenuItem.Enabled = True
                                                     CopyLinksToolStripMenuItem.Tag = newlink
                                                 End Sub))
                    End If
                    Dim res_playgo_url As String = GetJsonPlaygoValue(res_content)
                    If Not res_playgo_url Is Nothing Then
                        res_playgo = client.DownloadString(res_playgo_url)
                    End If
                Else
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ ( Update not Found )")
                End If
            End If
            ' Saving runs in its own Try, so a file error is logged without replacing the update
            ' status already shown.
            Try
                If save_update Then
                    Dim updates_folder As String = Path.GetDirectoryName(Application.ExecutablePath) & Path.DirectorySeparatorChar & "title_updates"
                    ' The file names use the title id and the version from the reply, written with
                    ' "\" and then converted to the platform separator. For example, title id
                    ' ABCD12345 with version 01.02 gives title_updates/ABCD12345_01.02_info.json.
                    Dim content_file As String = Path.GetDirectoryName(Application.ExecutablePath) & Path.DirectorySeparatorChar & "title_updates\%tid%_%ver%_info.json".Replace("%tid%", titleid).Replace("%ver%", GetJsonValue(res_content, "version")).Replace("\", Path.DirectorySeparatorChar)
                    Dim manifest_file As String = Path.GetDirectoryName(Application.ExecutablePath) & Path.DirectorySeparatorChar & "title_updates\%tid%_%ver%_manifest.json".Replace("%tid%", titleid).Replace("%ver%", GetJsonValue(res_content, "version")).Replace("\", Path.DirectorySeparatorChar)
                    Dim playgo_file As String = Path.GetDirectoryName(Application.ExecutablePath) & Path.DirectorySeparatorChar & "title_updates\%tid%_%ver%_playgo.json".Replace("%tid%", titleid).Replace("%ver%", GetJsonValue(res_content, "version")).Replace("\", Path.DirectorySeparatorChar)
                    If Not Directory.Exists(updates_folder) Then Directory.CreateDirectory(updates_folder)
                    If Not res_content.ToLower.Contains("""error"":true") Then
                        If res_content.Length > 50 Then
                            ' Each reply is appended, not overwritten, and followed by a separator
                            ' line, so repeated checks build up in the same file. Replies of 50
                            ' characters or fewer are skipped.
                            My.Computer.FileSystem.WriteAllText(content_file, res_content, True)
                            My.Computer.FileSystem.WriteAllText(content_file, "=======================================================================================", True)
                        End If
                        If res_manifest.Length > 50 Then
                            My.Computer.FileSystem.WriteAllText(manifest_file, res_manifest, True)
                            My.Computer.FileSystem.WriteAllText(manifest_file, "=======================================================================================", True)
                        End If
                        If res_playgo.Length > 50 Then
                            My.Computer.FileSystem.WriteAllText(playgo_file, res_playgo, True)
                            My.Computer.FileSystem.WriteAllText(playgo_file, "=======================================================================================", True)
                        End If
                    End If
                End If
            Catch ex As Exception
                logger.AppendLine(ex.Message)
            End Try
        Catch ex As Exception
            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ ( %error% )".Replace("%error%", ex.Message))
            logger.AppendLine(ex.Message)
        End Try
    End Sub

#End Region

#Region "Mixed"

    Private Sub LoadPackageContents(ByVal pkgfile As String, ByVal rootname As String)
        ' The contents are marked not loaded and extraction is disabled until the final check
        ' below passes.
        m_loadedcontents = False
        ContextMenuStripExtract.Enabled = False
        rp = New RunProcess
        ' The first listing runs with the passcode literal as written. The later runs replace that
        ' literal with m_passcode. One character is dropped from the end of dir_tmp for
        ' --tmp_path.
        Dim result As String = rp.RunProc(exe_orbis_tmp, "img_file_list --passcode 00000000000000000000000000000000 --oformat recursive --oformat original_size --oformat long --tmp_path ""%tmp%"" ""%pkg%""".
                                          Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).
                                          Replace("%pkg%", pkgfile), Nothing, False)
        logger.AppendLine(result)
        Dim auto_pass As Boolean = False
        ' The key file is looked up next to m_pkgfile, not the pkgfile argument, under the
        ' package's own name with ".bin" in place of its extension, as PassCodeForm saves it. Its
        ' bytes are used as the hex passcode.
        If File.Exists(Path.ChangeExtension(m_pkgfile, ".bin")) Then
            ' auto_pass records that a stored passcode was tried, so a mismatch is reported as
            ' "Invalid" rather than "Needed", and the dialog is pre-filled with that passcode.
            auto_pass = True
            m_passcode = BytesToHex(File.ReadAllBytes(Path.ChangeExtension(m_pkgfile, ".bin")))
            rp = New RunProcess
            result = rp.RunProc(exe_orbis_tmp, "img_file_list --passcode 00000000000000000000000000000000 --oformat recursive --oformat original_size --oformat long --tmp_path ""%tmp%"" ""%pkg%""".
                                              Replace("00000000000000000000000000000000", m_passcode).
                                              Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).
                                              Replace("%pkg%", pkgfile), Nothing, False)
            logger.AppendLine(result)
        End If
        ' Every branch below checks the output of the most recent run, which may be the run with
        ' the stored key.
        If result.Contains("Passcode mismatch.") Then
            If ask_pass Then
                Dim pkgpass As New PassCodeForm
                ' The dialog is centred on the screen while the form is still loading
                ' (frm_loading), and on this form otherwise.
                If frm_loading Then
                    pkgpass.StartPosition = FormStartPosition.CenterScreen
                Else
                    pkgpass.StartPosition = FormStartPosition.CenterParent
                End If
                If auto_pass Then pkgpass.TextBoxPassCode.Text = m_passcode
                pkgpass.ShowDialog(Me)
                If pkgpass.ContinuePass Then
                    ' Quotes and whitespace are removed from the entered passcode, so a pasted
                    ' value such as "AB CD" becomes ABCD.
                    m_passcode = String.Concat(pkgpass.TextBoxPassCode.Text.Where(Function(c) c <> """"c AndAlso Not Char.IsWhiteSpace(c)))
                    rp = New RunProcess
                    result = rp.RunProc(exe_orbis_tmp, "img_file_list --passcode 00000000000000000000000000000000 --oformat recursive --oformat original_size --oformat long --tmp_path ""%tmp%"" ""%pkg%""".
                                            Replace("00000000000000000000000000000000", m_passcode).
                                            Replace("%tmp%", dir_tmp.Substring(0, dir_tmp.Length - 1)).
                                            Replace("%pkg%", pkgfile), Nothing, False)
                    logger.AppendLine(result)
                    If result.Contains("Passcode mismatch.") Then
                        ' A passcode that is rejected is reset to the literal's value, so it is
                        ' not reused.
                        m_passcode = "00000000000000000000000000000000"
                        StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Passcode Invalid!")
                    Else
                        ' The output is parsed and the first tree node selected only when the tool
                        ' exited with code 0.
                        If rp.ExitCode() = 0 Then
                            ParsePackageContents(result, rootname)
                            If TreeViewDirs.Nodes.Count > 0 Then TreeViewDirs.SelectedNode = TreeViewDirs.Nodes(0)
                            Application.DoEvents()
                        Else
                            StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Loading Contents Failed!")
                        End If
                    End If
                Else
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Passcode Needed!")
                End If
            Else
                If auto_pass Then
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Passcode Invalid!")
                Else
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Passcode Needed!")
                End If
            End If
        Else
            If rp.ExitCode() = 0 Then
                ParsePackageContents(result, rootname)
                If TreeViewDirs.Nodes.Count > 0 Then TreeViewDirs.SelectedNode = TreeViewDirs.Nodes(0)
                Application.DoEvents()
            Else
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, m_status & " ~ Loading Contents Failed!")
            End If
        End If
        ' The contents count as loaded only when the last run had no passcode mismatch, exited
        ' with 0, and filled PkgCabinet with more than one entry. rp is always the last process
        ' that was run.
        m_loadedcontents = If(Not result.Contains("Passcode mismatch.") AndAlso rp.ExitCode() = 0 AndAlso PkgCabinet.Count > 1, True, False)
        PanelList.Enabled = m_loadedcontents
        PropertiesToolStripMenuItem.Enabled = m_loadedcontents
        ContextMenuStripExtract.Enabled = m_loadedcontents
    End Sub

#End Region

#End Region

#Region "Events"

#Region "Buttons and Menu"

    Private Sub ToolsToolStripMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles ToolsToolStripMenuItem.DropDownOpening
        ' The label depends only on whether an update check has stored links, not on whether they
        ' belong to the current package.
        If Not CopyLinksToolStripMenuItem.Tag Is Nothing Then
            CheckToolStripMenuItem.Text = "Re-Check"
        Else
            CheckToolStripMenuItem.Text = "Check"
        End If
    End Sub

    Private Sub SaveResultsToolStripMenuItem_CheckStateChanged(sender As Object, e As EventArgs) Handles SaveResultsToolStripMenuItem.CheckStateChanged
        ' PkgUpdateCheckerThread reads save_update to decide whether to write the replies under
        ' title_updates.
        save_update = SaveResultsToolStripMenuItem.Checked
    End Sub

    Private Sub CopyLinksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyLinksToolStripMenuItem.Click
        ' The Tag holds the CRLF-joined link text stored by PkgUpdateCheckerThread. The item is
        ' enabled only after that Tag has been set.
        My.Computer.Clipboard.SetText(DirectCast(sender, ToolStripMenuItem).Tag)
    End Sub

    Private Sub CheckToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CheckToolStripMenuItem.Click
        ' Runs the whole update check. The call does not return until the worker thread has
        ' finished.
        PkgUpdateChecker()
    End Sub

    Private Sub ListContentsToolStripMenuItem_CheckStateChanged(sender As Object, e As EventArgs) Handles ListContentsToolStripMenuItem.CheckStateChanged
        ResizePanel()
    End Sub

    Private Sub AskForPassToolStripMenuItem_CheckStateChanged(sender As Object, e As EventArgs) Handles AskForPassToolStripMenuItem.CheckStateChanged
        ' ask_pass decides whether LoadPackageContents opens the passcode dialog after a passcode
        ' mismatch.
        ask_pass = AskForPassToolStripMenuItem.Checked
    End Sub

    Private Sub SingleStructureToolStripMenuItem_CheckStateChanged(sender As Object, e As EventArgs) Handles SingleStructureToolStripMenuItem.CheckStateChanged
        ' Only the flag is stored here. Nothing in this file reads single_structure.
        single_structure = SingleStructureToolStripMenuItem.Checked
    End Sub

#End Region

#End Region

End Class
