Imports PS4PKGViewerNS

''' <summary>The Extra menu, run against the publishing tool's stand-in as the viewer runs it.</summary>
Public Class ExtraMenuTests
    ''' <summary>
    ''' Sixteen bytes 1..16; as hex without dashes this is the 32-character text typed into the
    ''' passcode dialog, and PackageMaker puts these bytes first in the image key.
    ''' </summary>
    Private Shared ReadOnly Code As Byte() = Enumerable.Range(1, 16).Select(Function(i) CByte(i)).ToArray

    ''' <summary>A form with List Contents (and the other marks given) on, and a package loaded.</summary>
    Private Shared Function Listed(ByVal maker As PackageMaker, ParamArray marks As Func(Of MainForm, ToolStripMenuItem)()) As MainForm
        Dim form = Open()
        ' List Contents and any extra marks are set before Load so they already apply when the
        ' package is read.
        form.ListContentsToolStripMenuItem.Checked = True
        For Each mark In marks
            mark(form).Checked = True
        Next
        ' Each call writes into a new temp folder, so Beside later resolves against that folder
        ' through Utils.m_pkgfile.
        Load(form, maker.Write(Path.Combine(TempDir(), "Game.pkg")))
        Return form
    End Function

    Private Shared Function Items(ByVal form As MainForm) As String()
        ' The texts come back in display order, so the assertions check order as well as content.
        Return form.ListViewFiles.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
    End Function

    Private Shared Sub Pick(ByVal form As MainForm, ByVal text As String)
        ' Clearing first leaves exactly one selected item; First throws if no item has the given
        ' text.
        form.ListViewFiles.SelectedItems.Clear()
        form.ListViewFiles.Items.Cast(Of ListViewItem).First(Function(i) i.Text = text).Selected = True
        Wait()
    End Sub

    Private Shared Sub DoubleClick(ByVal form As MainForm, ByVal text As String)
        Pick(form, text)
        ' Pick runs first so the item to open is the selected one; the double-click handler is
        ' then called directly with a left-button, two-click event at (10, 10).
        CallPrivate(form, "ListViewFiles_MouseDoubleClick", form.ListViewFiles, New MouseEventArgs(MouseButtons.Left, 2, 10, 10, 0))
    End Sub

    Private Shared Function Beside(ByVal ParamArray parts As String()) As String
        ' Paths are built in the folder holding the loaded package, e.g. Beside("out", "Game")
        ' gives that folder's out/Game.
        Return Path.Combine({Path.GetDirectoryName(Utils.m_pkgfile)}.Concat(parts).ToArray)
    End Function

    ''' <summary>An extract into a folder that cannot be made shows the error, and the menus come back.</summary>
    Private Shared Sub AssertExtractFailed(ByVal form As MainForm)
        ' On failure the status keeps the package's own status line, followed by " ~ " and the
        ' error, and no longer shows the extracting progress.
        Assert.StartsWith(Utils.m_status & " ~ ", Status(form))
        Assert.DoesNotContain("Extracting", Status(form))
        Assert.True(form.ExtraToolStripMenuItem.Enabled)
    End Sub

    <Fact>
    Public Sub ListContentsShowsFoldersAndFiles()
        Dim form = Listed(New PackageMaker)
        Assert.True(form.PanelList.Enabled)
        ' The root node is the title id, which PackageMaker takes from characters 7 to 15 of
        ' ContentId ("CUSA12345").
        Assert.Equal("CUSA12345", form.TreeViewDirs.Nodes(0).Text)
        Assert.Equal({"Image0", "Sc0"}, form.TreeViewDirs.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"Image0", "Sc0"}, Items(form))
        DoubleClick(form, "Sc0")
        ' Inside Sc0 the up entry "..." comes first, then the folder trophy, then the files.
        Assert.Equal({"...", "trophy", "icon0.png", "param.sfo"}, Items(form))
        ' The size column shows icon0.png's raw byte count followed by " Bytes".
        Assert.Equal(PackageMaker.Png(PackageMaker.IconColor).Length & " Bytes", form.ListViewFiles.Items(2).SubItems(1).Text)
        DoubleClick(form, "...")
        Assert.Equal({"Image0", "Sc0"}, Items(form))
    End Sub

    <Fact>
    Public Sub SearchFindsFilesByNameOrExtension()
        Dim form = Listed(New PackageMaker)
        Dim search = Sub(text As String)
                         form.TextBoxExFind.Text = text
                         CallPrivate(form, "TextBoxExFind_KeyUp", form.TextBoxExFind, New KeyEventArgs(Keys.Enter))
                     End Sub
        ' Terms are split on ";": "*.png" and "sfo" match icon0.png and param.sfo but not
        ' trophy00.trp; "*" matches all three files and no folders.
        search("*.png;sfo")
        Assert.Equal({"icon0.png", "param.sfo"}, Items(form))
        Assert.Contains("Found: 2 Files(s)", Status(form))
        search("*")
        Assert.Equal({"icon0.png", "param.sfo", "trophy00.trp"}, Items(form))
        search(".trp")
        Assert.Equal({"trophy00.trp"}, Items(form))
        form.TextBoxExFind.Text = "nothing"
        ' The search button gives the same result as pressing Enter in the box.
        CallPrivate(form, "TextBoxExFind_ButtonClick", form.TextBoxExFind, EventArgs.Empty)
        Assert.Empty(Items(form))
        Assert.EndsWith(" ~ Nothing Found!", Status(form))
    End Sub

    <Fact>
    Public Sub SingleStructureShowsOneTreeAndExtractsIt()
        ' Single Structure puts both parts under one sce_sys folder instead of Image0 and Sc0.
        Dim form = Listed(New PackageMaker, Function(f) f.SingleStructureToolStripMenuItem)
        Assert.Equal({"sce_sys"}, form.TreeViewDirs.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        DoubleClick(form, "sce_sys")
        Assert.Equal({"...", "icon0.png", "param.sfo"}, Items(form))
        AnswerFolder(Beside("out"))
        Click(form.ExtractPackageToolStripMenuItem)
        ' The package is extracted to the chosen folder, then the package file name (Game), then
        ' the tree root CUSA12345; trophy00.trp is written under sce_sys/trophy even though the
        ' list above showed only the two files.
        Assert.Equal(PackageMaker.Png(PackageMaker.IconColor), File.ReadAllBytes(Beside("out", "Game", "CUSA12345", "sce_sys", "icon0.png")))
        Assert.True(File.Exists(Beside("out", "Game", "CUSA12345", "sce_sys", "trophy", "trophy00.trp")))
    End Sub

    <Fact>
    Public Sub PasscodeIsAskedForSavedAndUsedNextTime()
        ' A nonzero passcode in the image key means the package can't be listed without the code:
        ' the status says so and the panel stays disabled.
        Dim maker As New PackageMaker With {.Passcode = Code}
        Dim form = Listed(maker)
        Assert.EndsWith(" ~ Passcode Needed!", Status(form))
        Assert.False(form.PanelList.Enabled)

        ' With Ask For Pass on, Load opens PassCodeForm; 32 'F' characters are not the package's
        ' code, so the status reports it invalid.
        form.AskForPassToolStripMenuItem.Checked = True
        Answer(Of PassCodeForm)(Sub(f)
                                    f.TextBoxPassCode.Text = New String("F"c, 32)
                                    f.ButtonOK.PerformClick()
                                End Sub)
        Load(form, Utils.m_pkgfile)
        Assert.EndsWith(" ~ Passcode Invalid!", Status(form))

        Answer(Of PassCodeForm)(Sub(f)
                                    ' The right code as 32 hex digits; Save writes its 16 bytes to
                                    ' Game.bin beside the package before OK loads it.
                                    f.TextBoxPassCode.Text = BitConverter.ToString(Code).Replace("-", "")
                                    f.ButtonSave.PerformClick()
                                    f.ButtonOK.PerformClick()
                                End Sub)
        Load(form, Utils.m_pkgfile)
        Assert.True(form.PanelList.Enabled)
        Assert.Equal(Code, File.ReadAllBytes(Beside("Game.bin")))

        ' With asking off, the Game.bin saved above supplies the code, so the next load lists the
        ' contents without a dialog.
        form.AskForPassToolStripMenuItem.Checked = False
        Load(form, Utils.m_pkgfile)
        Assert.True(form.PanelList.Enabled)
        Assert.Equal({"Image0", "Sc0"}, Items(form))
    End Sub

    <Fact>
    Public Sub ExtractPackageWritesItBesideTheChosenFolder()
        Dim form = Listed(New PackageMaker)
        ' A plain extract keeps both top folders, giving out/Game/Sc0 and out/Game/Image0.
        AnswerFolder(Beside("out"))
        Click(form.ExtractPackageToolStripMenuItem)
        Assert.EndsWith(" ~ Extracting Complete.", Status(form))
        Assert.Equal(PackageMaker.Png(PackageMaker.IconColor), File.ReadAllBytes(Beside("out", "Game", "Sc0", "icon0.png")))
        Assert.True(Directory.Exists(Beside("out", "Game", "Image0", "sce_sys")))

        ' The package path is a file, so a folder inside it can't be made and the extract must
        ' fail.
        AnswerFolder(Path.Combine(Utils.m_pkgfile, "out"))
        Click(form.ExtractPackageToolStripMenuItem)
        AssertExtractFailed(form)
    End Sub

    <Fact>
    Public Sub RightClickExtractsAFileAFolderOrTheRoot()
        Dim form = Listed(New PackageMaker)
        DoubleClick(form, "Sc0")
        Pick(form, "icon0.png")
        ' Extract without a target writes the selected item straight into Game beside the package:
        ' a file as Game/icon0.png, a folder as Game/trophy/....
        Click(form.ExtractToolStripMenuItem)
        Assert.Equal(PackageMaker.Png(PackageMaker.IconColor), File.ReadAllBytes(Beside("Game", "icon0.png")))
        Pick(form, "trophy")
        Click(form.ExtractToolStripMenuItem)
        Assert.True(File.Exists(Beside("Game", "trophy", "trophy00.trp")))

        Pick(form, "param.sfo")
        AnswerFile(Beside("chosen.sfo"))
        Click(form.ExtractToToolStripMenuItem)
        ' The first four bytes, read little-endian, equal the first value Sfo writes, which shows
        ' param.sfo landed in the chosen file.
        Assert.Equal(&H46535000, BitConverter.ToInt32(File.ReadAllBytes(Beside("chosen.sfo")), 0))
        Pick(form, "trophy")
        AnswerFolder(Beside("to"))
        Click(form.ExtractToToolStripMenuItem)
        ' Extract To on a folder keeps its path from the root, so trophy ends up under
        ' to/Game/Sc0.
        Assert.True(File.Exists(Beside("to", "Game", "Sc0", "trophy", "trophy00.trp")))

        form.ListViewFiles.SelectedItems.Clear()
        ' With no list selection and the tree root selected, Extract writes the whole tree,
        ' including Sc0/param.sfo.
        form.TreeViewDirs.SelectedNode = form.TreeViewDirs.Nodes(0)
        Wait()
        Click(form.ExtractToolStripMenuItem)
        Assert.True(File.Exists(Beside("Game", "Sc0", "param.sfo")))
        Assert.EndsWith(" ~ Extracting Complete.", Status(form))

        ' With nothing selected anywhere, both Extract and Extract To still finish with
        ' "Extracting Complete.".
        form.TreeViewDirs.SelectedNode = Nothing
        Click(form.ExtractToolStripMenuItem)
        AnswerFolder(Beside("none"))
        Click(form.ExtractToToolStripMenuItem)
        Assert.EndsWith(" ~ Extracting Complete.", Status(form))

        ' Selecting the tree root changed the list, so Sc0 is opened again to reach trophy.
        DoubleClick(form, "Sc0")
        Pick(form, "trophy")
        AnswerFolder(Path.Combine(Utils.m_pkgfile, "to"))
        Click(form.ExtractToToolStripMenuItem)
        AssertExtractFailed(form)
    End Sub

    <Fact>
    Public Sub CheckIntegrityOnAGoodAndADamagedPackage()
        Dim form = Listed(New PackageMaker)
        Click(form.CheckIntegrityToolStripMenuItem)
        Assert.EndsWith(" ~ Checking Integrity Successfully Finished.", Status(form))
        Dim bytes = File.ReadAllBytes(Utils.m_pkgfile)
        ' Export item 0 is "All" and item 1 is param.sfo, so item 2 is icon0.png; its Tag gives
        ' the entry's offset in the file.
        Dim icon0 As Names = form.ExportFilesToolStripMenuItem.DropDownItems(2).Tag
        ' Flipping the low bit of one byte in icon0.png's data makes its SHA-256 differ from the
        ' one in the digests entry.
        bytes(CInt(icon0.Offset) + 20) = CByte(bytes(CInt(icon0.Offset) + 20) Xor 1)
        File.WriteAllBytes(Utils.m_pkgfile, bytes)
        Click(form.CheckIntegrityToolStripMenuItem)
        Assert.EndsWith(" ~ Check Integrity Finished With Error(s).", Status(form))

        ' A passcode-protected package checks clean once Game.bin, written before the reload,
        ' supplies the code.
        form = Listed(New PackageMaker With {.Passcode = Code})
        File.WriteAllBytes(Beside("Game.bin"), Code)
        Load(form, Utils.m_pkgfile)
        Click(form.CheckIntegrityToolStripMenuItem)
        Assert.EndsWith(" ~ Checking Integrity Successfully Finished.", Status(form))
    End Sub

    <Fact>
    Public Sub PropertiesShowCountsOnceContentsAreListed()
        Dim form = Listed(New PackageMaker)
        Dim rows As New Dictionary(Of String, String)
        Answer(Of PropertiesForm)(Sub(f)
                                      For Each r As DataGridViewRow In f.DataGridViewParams.Rows
                                          rows(r.Cells(0).Value) = CStr(r.Cells(1).Value)
                                      Next
                                      f.Close()
                                  End Sub)
        Click(form.PropertiesToolStripMenuItem)
        Assert.Equal("CUSA12345", rows("Title-id"))
        ' The counts come from the contents listing, which is why the form is opened with List
        ' Contents on.
        Assert.Equal("3", rows("Files"))
        Assert.Equal("4", rows("Folders"))
        Assert.Equal("Good", rows("Size-state"))
    End Sub
End Class
