Imports System.Drawing
Imports PS4PKGViewerNS

''' <summary>The package view: start, open, the status line, export, merge, split, settings.</summary>
Public Class PackageViewTests
    ''' <summary>
    ''' The status expected for a default PackageMaker saved as Game.pkg: UP region shown as US,
    ''' APP_VER 01.00 and SYSTEM_VER &amp;H5050000 shown as v5.05.
    ''' </summary>
    Private Const Loaded As String = "Game ( Official ) ( US ) - v01.00 - System v5.05"

    Private Shared Function IconColor(ByVal form As MainForm) As Color
        ' Pixel (4, 4) lies inside the 8×8 PNG, so it carries the icon's fill colour.
        Return CType(form.PictureBoxIcon.Image, Bitmap).GetPixel(4, 4)
    End Function

    Private Shared Sub AssertShown(ByVal form As MainForm)
        Assert.Equal(Loaded, Status(form))
        Assert.Equal("PS4 Package Viewer - Test Game", form.Text)
        Assert.Equal("Test Game", form.LabelName.Text)
        Assert.Contains(form.DataGridViewParams.Rows.Cast(Of DataGridViewRow), Function(r) r.Cells(0).Value = "TITLE_ID" AndAlso r.Cells(1).Value = "CUSA12345")
        Assert.Equal(PackageMaker.IconColor.ToArgb, IconColor(form).ToArgb)
    End Sub

    <Fact>
    Public Sub StartShowsMenusAndExtraOnlyWithTheDat()
        Dim form = Open()
        Assert.True(form.FileToolStripMenuItem.Visible AndAlso form.ToolsToolStripMenuItem.Visible AndAlso form.HelpToolStripMenuItem.Visible)
        Assert.True(form.ExtraToolStripMenuItem.Visible)
        form.Close()
        ' With the dat moved aside the next Open hides Extra; Finally moves it back so later tests
        ' still find it.
        Dim dat As String = Path.Combine(Dir, "xunit.console.dat")
        File.Move(dat, dat & ".away")
        Try
            form = Open()
            Assert.False(form.ExtraToolStripMenuItem.Visible)
            form.Close()
        Finally
            File.Move(dat & ".away", dat)
        End Try
    End Sub

    <Fact>
    Public Sub StartWithPackageArgumentOpensIt()
        Dim pkg = New PackageMaker().Write(Path.Combine(TempDir(), "Game.pkg"))
        ' The viewer runs as a separate mono process with the package path as its only argument,
        ' so only its window title can be checked.
        Dim viewer = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Dir, "PS4PKGViewer.exe") & """ """ & pkg & """") With {.UseShellExecute = False})
        Try
            Dim found As String = ""
            ' Polls xdotool for up to 30 seconds (60 × 500 ms); any output means a window with the
            ' loaded title exists, and the process is killed in Finally either way.
            For i As Integer = 1 To 60
                Threading.Thread.Sleep(500)
                Dim xdotool = Process.Start(New ProcessStartInfo("xdotool", "search --name ""PS4 Package Viewer - Test Game""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                found = xdotool.StandardOutput.ReadToEnd.Trim
                xdotool.WaitForExit()
                If found <> "" Then Exit For
            Next
            Assert.NotEqual("", found)
        Finally
            viewer.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub OpenPasteAndDropShowThePackage()
        Dim pkg = New PackageMaker().Write(Path.Combine(TempDir(), "Game.pkg"))
        Dim form = Open()
        AnswerFile(pkg)
        Click(form.OpenToolStripMenuItem)
        AssertShown(form)
        Assert.True(form.ExportFilesToolStripMenuItem.Enabled AndAlso form.ReloadToolStripMenuItem.Enabled)

        Click(form.ClearToolStripMenuItem)
        Assert.Equal("", Status(form))
        Assert.Equal("PS4 Package Viewer", form.Text)
        Assert.Equal(0, form.DataGridViewParams.Rows.Count)

        ' The package path is on the second line after text that is not a package, and Paste still
        ' finds it.
        Clipboard.SetText("not a package" & vbCrLf & pkg)
        Click(form.PasteToolStripMenuItem)
        AssertShown(form)

        Click(form.ClearToolStripMenuItem)
        ' The dropped list holds a .txt first and the package second, and the package is still
        ' loaded.
        Dim data As New DataObject(DataFormats.FileDrop, New String() {Path.ChangeExtension(pkg, ".txt"), pkg})
        CallPrivate(form, "MyBase_DragDrop", form, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        AssertShown(form)

        ' Blanking the status means only a real reload can bring the full line back.
        Utils.m_status = ""
        Click(form.ReloadToolStripMenuItem)
        AssertShown(form)
        form.Close()
    End Sub

    <Fact>
    Public Sub AboutAndExit()
        Dim form = Open()
        Dim texts = AnswerMessageBox()
        Click(form.AboutToolStripMenuItem)
        ' Single fails unless exactly one message box was shown.
        Assert.Contains("PS4PKGViewer v1.5", texts.Single)
        Click(form.ExitToolStripMenuItem)
        Assert.True(form.IsDisposed OrElse Not form.Visible)
    End Sub

    <Fact>
    Public Sub HideImageLaysOutWithoutTheIcon()
        Dim form = Open()
        Click(form.HideImageToolStripMenuItem)
        Assert.False(form.PictureBoxIcon.Visible)
        ' With the icon hidden the grid moves to the left margin (12) and returns to 275 when it
        ' is shown again.
        Assert.Equal(12, form.DataGridViewParams.Left)
        Click(form.HideImageToolStripMenuItem)
        Assert.True(form.PictureBoxIcon.Visible)
        Assert.Equal(275, form.DataGridViewParams.Left)
        form.Close()
    End Sub

    <Fact>
    Public Sub ExportAllAndOneEntry()
        Dim d = TempDir()
        Dim pkg = New PackageMaker().Write(Path.Combine(d, "Game.pkg"))
        Dim form = Open()
        Load(form, pkg)
        Dim items = form.ExportFilesToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToList
        ' The Export menu holds "All" followed by each named entry in the order the package lists
        ' them.
        Assert.Equal({"All", "param.sfo", "icon0.png", "trophy/trophy00.trp"}, items)

        AnswerFolder(Path.Combine(d, "out"))
        ' The drop-downs are opened before a sub-item is clicked.
        form.ToolsToolStripMenuItem.ShowDropDown()
        form.ExportFilesToolStripMenuItem.ShowDropDown()
        Click(form.ExportFilesToolStripMenuItem.DropDownItems(0))
        Assert.Equal(PackageMaker.Png(PackageMaker.IconColor), File.ReadAllBytes(Path.Combine(d, "out", "Game", "icon0.png")))
        Assert.Equal(&H46535000, BitConverter.ToInt32(File.ReadAllBytes(Path.Combine(d, "out", "Game", "param.sfo")), 0))
        Assert.True(File.Exists(Path.Combine(d, "out", "Game", "trophy", "trophy00.trp")))

        AnswerFile(Path.Combine(d, "one.png"))
        form.ToolsToolStripMenuItem.ShowDropDown()
        form.ExportFilesToolStripMenuItem.ShowDropDown()
        ' Item 2 is icon0.png, written to the single file chosen in the save dialog.
        Click(form.ExportFilesToolStripMenuItem.DropDownItems(2))
        Assert.Equal(PackageMaker.Png(PackageMaker.IconColor), File.ReadAllBytes(Path.Combine(d, "one.png")))
        form.Close()
    End Sub

    <Fact>
    Public Sub MergeJoinsPartsAndLoadsThem()
        Dim d = TempDir()
        Dim bytes = File.ReadAllBytes(New PackageMaker().Write(Path.Combine(d, "whole.pkg")))
        ' The last part takes the remainder, e.g. a 5000-byte package gives 1666, 1666 and 1668
        ' bytes.
        Dim third As Integer = bytes.Length \ 3
        File.WriteAllBytes(Path.Combine(d, "Game_0.pkg"), bytes.Take(third).ToArray)
        File.WriteAllBytes(Path.Combine(d, "Game_1.pkg"), bytes.Skip(third).Take(third).ToArray)
        File.WriteAllBytes(Path.Combine(d, "Game_2.pkg"), bytes.Skip(2 * third).ToArray)
        Dim form = Open()
        ' The parts are chosen as quoted names in the order 2, 0, 1; the message lists them 0, 1,
        ' 2, and joining in that order must rebuild the original bytes.
        AnswerFile(String.Join(" ", {"Game_2.pkg", "Game_0.pkg", "Game_1.pkg"}.Select(Function(n) """" & Path.Combine(d, n) & """")))
        AnswerFile(Path.Combine(d, "Game.pkg"))
        Dim texts = AnswerMessageBox()
        Dim offthread = ChangedOffThread(form.FileToolStripMenuItem)
        Click(form.MergePackageToolStripMenuItem)
        Assert.Empty(offthread)
        Assert.Contains(String.Join(Environment.NewLine, {"Game_0.pkg", "Game_1.pkg", "Game_2.pkg"}), texts.Single)
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(d, "Game.pkg")))
        Assert.StartsWith("Merged and Loaded, Size ", Status(form))
        Assert.EndsWith(Loaded, Status(form))
        form.Close()
    End Sub

    <Fact>
    Public Sub MergeRefusesAFirstPartThatIsNotABasePackage()
        Dim d = TempDir()
        File.WriteAllBytes(Path.Combine(d, "a.pkg"), New Byte(99) {})
        File.WriteAllBytes(Path.Combine(d, "b.pkg"), New Byte(99) {})
        Dim form = Open()
        Dim offthread = ChangedOffThread(form.FileToolStripMenuItem)
        ' Both parts are 100 zero bytes, so the first is not a base package and no output file may
        ' appear.
        CallPrivate(form, "PkgMerger", New ArrayList({Path.Combine(d, "a.pkg"), Path.Combine(d, "b.pkg")}), Path.Combine(d, "ab.pkg"))
        Assert.Empty(offthread)
        Assert.Equal("Not a valid package! ( Make sure that this is a base PS4 package, not the splited one! )", Status(form))
        Assert.False(File.Exists(Path.Combine(d, "ab.pkg")))
        form.Close()
    End Sub

    <Fact>
    Public Sub SplitCutsAPackageOver4GiBInto4GiBParts()
        Dim d = TempDir()
        Dim pkg As String = New PackageMaker().Write(Path.Combine(d, "Big.pkg"))
        Dim head As Byte() = File.ReadAllBytes(pkg)
        Dim form = Open()
        AnswerFile(pkg)
        Click(form.SplitPackageToolStripMenuItem)
        ' The package is far below 4 GiB, so Split only reports that it needs a larger one.
        Assert.Equal("Select package larger than 4GB to split it.", Status(form))

        Using f As New FileStream(pkg, FileMode.Open)
            ' Growing the file to 4 GiB + 1000 bytes and writing 7 last lets the test check that
            ' the second part ends with that byte.
            f.SetLength(4294967296L + 1000)
            f.Position = f.Length - 1
            f.WriteByte(7)
        End Using
        ' Closing the window while it splits asks whether to abort; No keeps the window and the
        ' publishing tool unpacked beside it.
        Assert.True(Utils.ReExportDat())
        ' The timer starts once the folder is accepted and closes the form a second later, while
        ' the split is running.
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 1000}
        AddHandler closer.Tick, Sub()
                                    closer.Stop()
                                    form.Close()
                                End Sub
        AnswerFile(pkg)
        Answer(Of FolderBrowserDialogEx)(Sub(f)
                                             f.SelectedPath = Path.Combine(d, "parts")
                                             f.AcceptButton.PerformClick()
                                             closer.Start()
                                         End Sub)
        ' The confirmation box is matched by its form name and answered No, so the window stays
        ' open and the split goes on.
        Answer(Of Form)(Sub(f) f.DialogResult = DialogResult.No, "MessageBoxForm")
        Dim offthread = ChangedOffThread(form.FileToolStripMenuItem)
        Click(form.SplitPackageToolStripMenuItem)
        Assert.Empty(offthread)
        Assert.True(form.Visible)
        Assert.True(File.Exists(Utils.exe_orbis_tmp))
        Assert.Equal("Splitting Complete, Package Count 2", Status(form))
        ' 4294967296 + 1000 bytes split into one full 4 GiB part and a 1000-byte part, hence a
        ' count of 2.
        Assert.Equal(4294967296L, New FileInfo(Path.Combine(d, "parts", "Big_0.pkg")).Length)
        Dim last As Byte() = File.ReadAllBytes(Path.Combine(d, "parts", "Big_1.pkg"))
        Assert.Equal(1000, last.Length)
        Assert.Equal(7, last(999))
        ' The first part must begin with the original package bytes.
        Using f As FileStream = File.OpenRead(Path.Combine(d, "parts", "Big_0.pkg"))
            Dim start As Byte() = New Byte(head.Length - 1) {}
            f.Read(start, 0, start.Length)
            Assert.Equal(head, start)
        End Using
        form.Close()
        ' The temp folder is removed so the two large files don't remain on disk.
        Directory.Delete(d, True)
    End Sub

    <Fact>
    Public Sub CheckMarksAreSavedOnCloseAndRestored()
        Dim cfg As String = Path.Combine(Dir, "xunit.console.bin")
        Try
            Dim form = Open()
            For Each item In {form.SaveResultsToolStripMenuItem, form.ListContentsToolStripMenuItem, form.AskForPassToolStripMenuItem, form.HideImageToolStripMenuItem, form.SingleStructureToolStripMenuItem}
                Click(item)
            Next
            form.Close()
            ' Clicking each of the five marks once turns all of them on, and the saved file holds
            ' one byte per mark, each 1.
            Assert.Equal({1, 1, 1, 1, 1}, File.ReadAllBytes(cfg).Select(Function(b) CInt(b)))
            form = Open()
            Assert.True(form.SaveResultsToolStripMenuItem.Checked AndAlso form.ListContentsToolStripMenuItem.Checked AndAlso form.AskForPassToolStripMenuItem.Checked AndAlso form.HideImageToolStripMenuItem.Checked AndAlso form.SingleStructureToolStripMenuItem.Checked)
            form.Close()
        Finally
            ' The file is deleted so other tests start with the default marks.
            File.Delete(cfg)
        End Try
    End Sub
End Class
