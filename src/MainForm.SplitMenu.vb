' Splits a package file larger than 4 GiB into pieces in a folder the user picks. The path runs
' from file selection to a size check, then folder selection, then loading and splitting.
' PkgLoader is called on the chosen file before PkgSpliter, and both run inside one Try. Any
' exception shows its message in the status strip and is appended to logger.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Split "
    Private Sub SplitPackageToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles SplitPackageToolStripMenuItem.Click
        ClearForSplitMerge()
        Dim OpenFileDlg As New OpenFileDialog With {
            .Multiselect = True,
            .CheckFileExists = True,
            .Title = "Select PS4 PKG > 4GB to Split it:",
            .Filter = "PS4 PKG Files (*.PKG)|*.PKG|All Files (*.*)|*.*"
        }
        ' Multiselect is on, but only FileName, the first selected file, is used.
        If OpenFileDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim fileInfo As FileInfo = New FileInfo(OpenFileDlg.FileName)
            ' 4294967296 is 2^32 bytes. The test is strict, so a file of exactly 4 GiB goes to the
            ' Else message.
            If fileInfo.Length > 4294967296L Then
                ' The picker starts in the folder of the currently loaded m_pkgfile if that file
                ' exists, otherwise in the chosen file's folder.
                Dim FolderDlg As New FolderBrowserDialogEx With {
                    .Description = "Choose output folder to split pkg:",
                    .NewStyle = True,
                    .ShowEditBox = True,
                    .ShowBothFilesAndFolders = False,
                    .ShowFullPathInEditBox = True,
                    .ShowNewFolderButton = True,
                    .SelectedPath = If(File.Exists(m_pkgfile), Path.GetDirectoryName(m_pkgfile), Path.GetDirectoryName(OpenFileDlg.FileName))
                }
                ' Cancelling the folder picker returns without any status message.
                If FolderDlg.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Return
                Try
                    If Not Directory.Exists(FolderDlg.SelectedPath) Then
                        Directory.CreateDirectory(FolderDlg.SelectedPath)
                    End If
                    PkgLoader(OpenFileDlg.FileName)
                    PkgSpliter(OpenFileDlg.FileName, FolderDlg.SelectedPath)
                Catch ex As Exception
                    StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, ex.Message)
                    logger.AppendLine(ex.Message)
                End Try
            Else
                StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, "Select package larger than 4GB to split it.")
            End If
        End If
    End Sub

#End Region

End Class
