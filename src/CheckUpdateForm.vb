' Looks up an available update for a title ID typed by the user by querying the configured update
' server, then shows a summary of it. Each edit of the ID is passed through GetTitleIdFromString,
' and Check is enabled only at nine characters. Check disables the inputs, runs
' PkgUpdateCheckerThread on an STA thread and pumps messages until that thread ends. The worker
' downloads the patch JSON, then the manifest and, if present, the playgo JSON, writes the summary
' into TextBoxResults and keeps the package links in ButtonCopyLinks.Tag for copying. When
' save_update is set, it appends the downloaded JSON to files under title_updates beside the
' executable.
Imports System.Threading
Imports System.Net
Imports System.Text

Public Class CheckUpdateForm

    Private Sub CheckUpdateForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TextBoxTitleId_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxTitleId.TextChanged
        LabelTitleId.Text = "TITLE_ID :"
        TextBoxResults.Text = ""
        Dim tid As String = GetTitleIdFromString(TextBoxTitleId.Text)
        If Not tid Is Nothing Then
            ' Assigning Text here raises this handler again with the new value, which clears the
            ' label and results a second time.
            TextBoxTitleId.Text = tid
        End If
        ' A longer string that GetTitleIdFromString does not replace leaves Check disabled.
        ButtonCheck.Enabled = (TextBoxTitleId.TextLength = 9)
    End Sub

    Private Sub ButtonCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCheck.Click
        PkgUpdateChecker()
    End Sub

    Private Sub ButtonCopyLinks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopyLinks.Click
        My.Computer.Clipboard.SetText(CStr(DirectCast(sender, System.Windows.Forms.Button).Tag))
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        ' Abort raises a ThreadAbortException in the worker, whose handler shows "Aborted by
        ' user."; the empty Catch also covers m_thread being Nothing when no check has run.
        Try
            m_thread.Abort()
        Catch ex As Exception
        End Try
        Me.Close()
    End Sub

    Private Sub PkgUpdateChecker()
        Try
            LabelTitleId.Text = "TITLE_ID :"
            TextBoxResults.Text = ""
            TextBoxTitleId.Enabled = False
            ButtonCheck.Enabled = False
            ButtonCopyLinks.Enabled = False
            ' The worker does the network calls, but this method still waits for it, looping on
            ' DoEvents so that the form repaints and Close can be clicked meanwhile.
            m_thread = New Thread(New ThreadStart(AddressOf PkgUpdateCheckerThread))
            m_thread.Name = "PkgUpdateChecker"
            m_thread.SetApartmentState(ApartmentState.STA)
            m_thread.Start()
            While m_thread.IsAlive
                Application.DoEvents()
            End While
            ' ButtonCopyLinks keeps the state the worker gave it, so it is enabled only when links
            ' were found.
            TextBoxTitleId.Enabled = True
            ButtonCheck.Enabled = True
        Catch ex As Exception
            m_error = True
            logger.AppendLine(ex.Message)
        End Try
    End Sub

    Private Sub PkgUpdateCheckerThread()
        ' Turning off the cross-thread check lets the worker assign control text directly instead
        ' of going through Invoke; the setting is shared and applies to the whole process.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Try
            TextBoxResults.Text = vbCrLf + "Checking for Update..."
            Dim g_url_api, g_url_meta, g_url_patches, patchesJson, manifestJson, playgoJson As String
            Dim titleid As String = TextBoxTitleId.Text
            g_url_api = My.Settings.UpdateServer & "/submit_api?id=XXXX0000_00"
            g_url_meta = My.Settings.UpdateServer & "/dataApi?id=XXXX0000_00&env=NP&method=meta"
            g_url_patches = My.Settings.UpdateServer & "/dataApi?id=XXXX0000_00&env=NP&method=patches"
            ' Each URL template has its XXXX0000 placeholder replaced by the title ID, so
            ' ABCD12345 gives "?id=ABCD12345_00".
            g_url_api = g_url_api.Replace("XXXX0000", titleid)
            g_url_meta = g_url_meta.Replace("XXXX0000", titleid)
            g_url_patches = g_url_patches.Replace("XXXX0000", titleid)
            patchesJson = ""
            manifestJson = ""
            playgoJson = ""
            Dim myClient As WebClient = New WebClient
            myClient.Encoding = Encoding.UTF8
            patchesJson = myClient.DownloadString(g_url_patches)
            ' The server reports a failed lookup with "error":true in the body; lower-casing first
            ' means "Error":True also matches.
            If patchesJson.ToLower.Contains("""error"":true") Then
                TextBoxResults.Text = vbCrLf + "Update not Found."
            Else
                ' The result is the manifest URL that is fetched next; Nothing is reported as no
                ' update.
                Dim g_url_manifest As String = GetJsonManifestValue(patchesJson)
                If Not g_url_manifest Is Nothing Then
                    manifestJson = myClient.DownloadString(g_url_manifest)
                    Dim manifestPkg As String : Dim dp As String
                    Dim resultsbuild As New StringBuilder()
                    Dim region As String = ""
                    Dim concid As String = GetJsonValue(patchesJson, "content_id")
                    ' The region comes from the first two letters of the content ID, and each
                    ' literal is reduced to its two letters, for example "( EU )" becomes "EU"; an
                    ' unmatched prefix leaves region empty, so the Region part is left out.
                    If concid.ToUpper.StartsWith("UP") Then
                        region = "( US )".Replace("( ", "").Replace(" )", "")
                    ElseIf concid.ToUpper.StartsWith("EP") Or concid.ToUpper.StartsWith("IP") Then
                        region = "( EU )".Replace("( ", "").Replace(" )", "")
                    ElseIf concid.ToUpper.StartsWith("JP") Then
                        region = "( JP )".Replace("( ", "").Replace(" )", "")
                    ElseIf concid.ToUpper.StartsWith("HP") Or concid.ToUpper.StartsWith("AP") Then
                        region = "( AS )".Replace("( ", "").Replace(" )", "")
                    ElseIf concid.ToUpper.StartsWith("KP") Then
                        region = "( KO )".Replace("( ", "").Replace(" )", "")
                    End If
                    resultsbuild.AppendLine()
                    resultsbuild.Append("Found an Update for """ & GetJsonValue(patchesJson, "title").Replace("\u2122", "™").Replace("\u0025", "%").Replace("\u00AE", "®").Replace("\u0025", "%") & """")
                    resultsbuild.AppendLine.AppendLine()
                    resultsbuild.Append("v" + GetJsonValue(patchesJson, "version"))
                    ' system_ver is shown in hex with a dot after the first digit, cut to four
                    ' characters: 84213760 is hex 5050000, which becomes "5.050000" and then
                    ' "5.05".
                    resultsbuild.Append(" - System v" + Hex(GetJsonValue(patchesJson, "system_ver")).Insert(1, ".").Substring(0, 4))
                    If region.Length > 0 Then resultsbuild.Append(" - " + region + " Region")
                    ' Val returns 0 for a non-numeric size, so the summary shows "0 Bytes" instead
                    ' of throwing.
                    resultsbuild.Append(" - Size " & RoundBytes(CULng(Val(GetJsonValue(patchesJson, "size"))), SizeFormats.Auto, 2))
                    TextBoxResults.Text = resultsbuild.ToString
                    dp = GetJsonDPValue(patchesJson)
                    ' When GetJsonDPValue returns a link, it goes on its own line before the
                    ' manifest's package links, and the combined text is what Copy Links puts on
                    ' the clipboard.
                    manifestPkg = If(Not dp Is Nothing, dp & vbCrLf & GetJsonManifestPkgValue(manifestJson), GetJsonManifestPkgValue(manifestJson))
                    If manifestPkg IsNot Nothing Then
                        If manifestPkg.Length > 0 Then
                            ButtonCopyLinks.Enabled = True
                            ButtonCopyLinks.Tag = manifestPkg
                        End If
                    End If
                    Dim playgoUrl As String = GetJsonPlaygoValue(patchesJson)
                    If Not playgoUrl Is Nothing Then
                        ' The playgo JSON is not shown; it is kept only for the save step below.
                        playgoJson = myClient.DownloadString(playgoUrl)
                    End If
                Else
                    TextBoxResults.Text = vbCrLf + "Update not Found."
                End If
            End If
            ' Save errors are swallowed so that they cannot replace the summary already shown.
            Try
                If save_update Then
                    Dim savefolder As String = IO.Path.GetDirectoryName(Application.ExecutablePath) + IO.Path.DirectorySeparatorChar + "title_updates"
                    ' %tid% and %ver% are filled from the typed ID and the patch version, and
                    ' backslashes become the platform separator, giving
                    ' title_updates/ABCD12345_<version>_info.json.
                    Dim savefilejson As String = IO.Path.GetDirectoryName(Application.ExecutablePath) + IO.Path.DirectorySeparatorChar + "title_updates\%tid%_%ver%_info.json".Replace("%tid%", titleid).Replace("%ver%", GetJsonValue(patchesJson, "version")).Replace("\", IO.Path.DirectorySeparatorChar)
                    Dim savefilemanifest As String = IO.Path.GetDirectoryName(Application.ExecutablePath) + IO.Path.DirectorySeparatorChar + "title_updates\%tid%_%ver%_manifest.json".Replace("%tid%", titleid).Replace("%ver%", GetJsonValue(patchesJson, "version")).Replace("\", IO.Path.DirectorySeparatorChar)
                    Dim savefileplaygo As String = IO.Path.GetDirectoryName(Application.ExecutablePath) + IO.Path.DirectorySeparatorChar + "title_updates\%tid%_%ver%_playgo.json".Replace("%tid%", titleid).Replace("%ver%", GetJsonValue(patchesJson, "version")).Replace("\", IO.Path.DirectorySeparatorChar)
                    If Not IO.Directory.Exists(savefolder) Then IO.Directory.CreateDirectory(savefolder)
                    ' A lookup answered with "error":true is never written, even though the folder
                    ' has already been created.
                    If Not patchesJson.ToLower.Contains("""error"":true") Then
                        ' Bodies of 50 characters or fewer are skipped, which includes the empty
                        ' defaults for downloads that were not made.
                        If patchesJson.Length > 50 Then
                            ' Append mode adds each check after earlier ones in the same file,
                            ' followed by a row of equals signs as a separator.
                            My.Computer.FileSystem.WriteAllText(savefilejson, patchesJson, True)
                            My.Computer.FileSystem.WriteAllText(savefilejson, "=======================================================================================", True)
                        End If
                        If manifestJson.Length > 50 Then
                            My.Computer.FileSystem.WriteAllText(savefilemanifest, manifestJson, True)
                            My.Computer.FileSystem.WriteAllText(savefilemanifest, "=======================================================================================", True)
                        End If
                        If playgoJson.Length > 50 Then
                            My.Computer.FileSystem.WriteAllText(savefileplaygo, playgoJson, True)
                            My.Computer.FileSystem.WriteAllText(savefileplaygo, "=======================================================================================", True)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' An abort from ButtonClose_Click is recognised by its message text; any other
            ' failure, such as a download error, shows its message in place of results.
            If ex.Message = "Thread was being aborted." Then
                TextBoxResults.Text = vbCrLf + "Aborted by user."
            Else
                TextBoxResults.Text = vbCrLf + ex.Message
            End If
        End Try
    End Sub

End Class
