' Turns a text listing of a package into an in-memory catalogue in Utils.PkgCabinet, builds a
' folder tree from it in TreeViewDirs, and shows one folder's entries, or search results, in
' ListViewFiles. ParsePackageContents fills the catalogue and its counters, then GetListOfFolders
' and AddFolderInvoker create the tree nodes. Selecting a node stores its path in
' Utils.m_currentpath; a short-lived thread then invokes ListSelectedFolder, which calls
' ReadFolder with that path. A search runs SearchFiles on a background thread while the form
' thread pumps messages, so each AddItems call can reach the list through Invoke. Shared state
' (catalogue, current path, root name, status prefix) lives on Utils.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region "PKG Read"
    ''' <summary>
    ''' Reads a listing with one entry per line and rebuilds the catalogue and the tree. Each line
    ''' needs F or D, a size, an optional timestamp of the form digits-digits-digits
    ''' digits:digits:digits, whitespace, a name, and a carriage return. A line without a trailing
    ''' \r never matches. For example, "F   1024   eboot.bin\r" with rootname "Game" yields a file
    ''' entry in folder "Game" with full path "Game/eboot.bin".
    ''' </summary>
    Private Sub ParsePackageContents(ByVal str As String, ByVal rootname As String)
        ' In single-structure mode the Image0 and Sc0 prefixes are flattened and Sc0/ is renamed
        ' sce_sys/. The trophy and changeinfo directory lines are removed before the bare Sc0 line
        ' because that shorter pattern is a prefix of theirs and would otherwise leave "/trophy"
        ' behind. The patterns must match the listing's column spacing exactly. Removing a whole
        ' line's text leaves an empty line, which the regex then skips.
        If Utils.single_structure Then
            str = str.Replace("D            0                     Sc0/trophy", "")
            str = str.Replace("D            0                     Sc0/changeinfo", "")
            str = str.Replace(" Image0/", " ")
            str = str.Replace(" Sc0/", " sce_sys/")
            str = str.Replace("D            0                     Image0", "")
            str = str.Replace("D            0                     Sc0", "")
        End If
        ' Every parse starts from an empty catalogue and zeroed totals, so a second package
        ' replaces the first rather than merging with it.
        Utils.PkgCabinet = New List(Of PKGArchive)
        Utils.PkgCabinetFoldersCount = 0
        Utils.PkgCabinetFilesCount = 0
        Utils.PkgCabinetDecryptedSize = 0
        Dim matches As MatchCollection
        Dim regex As New Regex("(?<type>(F|D))\s+(?<size>\d+)\s+(?<date>(\d+\-\d+\-\d+\s+\d+[:]\d+[:]\d+))?\s+(?<name>.+)\r", RegexOptions.IgnoreCase)
        matches = regex.Matches(str)
        ' Tree drawing is suspended until EndUpdate below, which also covers the node building in
        ' GetListOfFolders.
        TreeViewDirs.BeginUpdate()
        If matches.Count > 0 Then
            For Each mtch In matches
                Dim lt As String = mtch.Groups("type").Value
                Dim size As String = mtch.Groups("size").Value
                Dim name As String = mtch.Groups("name").Value
                ' Val turns the size text into a number. Directory lines count here too, with
                ' whatever size they carry.
                Utils.PkgCabinetDecryptedSize += Val(size)
                If lt = "F" Then
                    ' The folder of a file is taken from rootname plus its relative path.
                    ' GetDirectoryName may return backslashes on Windows, so they are converted
                    ' back to "/". The catalogue compares folders as "/"-joined strings.
                    Dim filename As String = name.Replace(Path.DirectorySeparatorChar, "/")
                    Dim directoryfl As String = Path.GetDirectoryName(rootname + "/" + filename).Replace(Path.DirectorySeparatorChar, "/")
                    Dim actualname As String = Path.GetFileName(filename).Replace(Path.DirectorySeparatorChar, "/")
                    ' The size is passed as the matched text, and later readers convert it with
                    ' CULng.
                    Utils.PkgCabinet.Add(New PKGArchive(directoryfl, actualname, rootname + "/" + filename, PKGArchive.DataType.File, size))
                    Utils.PkgCabinetFilesCount += 1
                Else
                    Dim filename As String = name
                    ' A directory entry is only recorded when it has a name. Its stored Name and
                    ' Folder let AddFolderInvoker place it under its parent node.
                    If filename <> "" Then
                        filename = filename.Replace(Path.DirectorySeparatorChar, "/")
                        Dim directoryfl As String = Path.GetDirectoryName(rootname + "/" + filename).Replace(Path.DirectorySeparatorChar, "/")
                        Dim actualname As String = Path.GetFileName(filename).Replace(Path.DirectorySeparatorChar, "/")
                        Utils.PkgCabinet.Add(New PKGArchive(directoryfl, actualname, rootname + "/" + filename, PKGArchive.DataType.Folder, 0))
                        Utils.PkgCabinetFoldersCount += 1
                    End If
                End If
            Next

        End If
        ' The tree is built only after the whole catalogue is filled, because GetListOfFolders
        ' walks Utils.PkgCabinet.
        GetListOfFolders(TreeViewDirs, rootname)
        TreeViewDirs.EndUpdate()

    End Sub


    ''' <summary>
    ''' Adds the root node first, then one call per folder entry in catalogue order. Every later
    ''' folder path hangs under that root.
    ''' </summary>
    Private Sub GetListOfFolders(ByVal tv As TreeView, ByVal rootname As String) 'START GETTING FOLDERS OF THE CABINET
        AddFolderInvoker(tv, rootname, "")
        For Each item As PKGArchive In Utils.PkgCabinet
            If item.Type = PKGArchive.DataType.Folder Then
                AddFolderInvoker(tv, item.Name, item.Folder)
            End If
        Next
        Utils.ExpandFirstNodesInvoker(tv, True)
    End Sub

    ''' <summary>
    ''' Creates tree nodes, re-calling itself through Invoke when reached from another thread. An
    ''' empty dirname means the root node. Otherwise, each prefix of dirname is located by node key
    ''' and its next segment (or rootname at the end) is added as a child.
    ''' </summary>
    Private Sub AddFolderInvoker(ByVal tv As TreeView, ByVal rootname As String, Optional ByVal dirname As String = "")
        If tv.InvokeRequired = True Then
            tv.Invoke(New MethodInvoker(Sub() AddFolderInvoker(tv, rootname, dirname)))
        Else
            ' A top-level node with the same text ends the call, so reparsing with the same
            ' rootname does not add a second root. The root's key and text are both rootname.
            If dirname = "" Then
                Dim j As Integer
                For j = 0 To tv.Nodes.Count - 1
                    If tv.Nodes(j).Text = rootname Then Exit Sub
                Next
                Dim rootnode As TreeNode = tv.Nodes.Add(rootname, rootname)
                rootnode.NodeFont = New Font(tv.Font.Name, tv.Font.Size, FontStyle.Bold)
                rootnode.ForeColor = Color.Black
                rootnode.ImageKey = "folder"
                rootnode.StateImageKey = "folder"
                rootnode.SelectedImageKey = "folder"
            Else
                Dim path As String
                Dim folders As String() = Split(dirname, "/")
                ' Example: dirname "Game/sce_sys", rootname "about". With i=1, parent key "Game"
                ' receives child "sce_sys". With i=2, parent key "Game/sce_sys" receives child
                ' "about". Missing intermediate folders are thus created on the way down.
                For i As Integer = 1 To folders.Length
                    Try
                        path = ""
                        For k As Integer = 0 To i - 1
                            If k > 0 Then
                                path += "/" + folders(k)
                            Else
                                path = folders(k)
                            End If
                        Next
                        ' Find searches node keys at every depth and only the first hit is used.
                        ' The keys are the "/"-joined paths assigned when the nodes are added.
                        Dim node As TreeNode() = tv.Nodes.Find(path, True)
                        If i < folders.Length Then
                            path = folders(i)
                        Else
                            path = rootname
                        End If
                        Dim nodeexist As Boolean = False
                        If node.Length > 0 Then
                            For j As Integer = 0 To node(0).Nodes.Count - 1
                                If node(0).Nodes(j).Text = path Then
                                    nodeexist = True
                                End If
                            Next
                        End If
                        ' Children are compared by Text, so a folder already created as an
                        ' intermediate level is not added again. If no parent was found, node(0)
                        ' throws and the empty Catch skips that level.
                        If nodeexist = False Then
                            node(0).Nodes.Add(node(0).FullPath + "/" + path, path)
                        End If
                    Catch
                    End Try
                Next
            End If
        End If
    End Sub

#End Region

#Region "Read Folders and Files"

    ''' <summary>
    ''' Fills the list with the catalogue entries whose Folder equals the given path. All folders
    ''' come first and files second, each group in catalogue order. The Tag holds the full path; for
    ''' files the second subitem's Tag holds the raw size.
    ''' </summary>
    Private Sub ReadFolder(ByVal lvctrl As ListView, ByVal rootname As String)
        Dim filescount As Integer, folderscount As Integer
        Dim item As New ListViewItem
        ' A "..." entry appears only when the path has a parent. For example, "Game" gives an
        ' empty directory name and no back entry, while "Game/sce_sys" gets one.
        If Len(Path.GetDirectoryName(rootname)) > 0 Then
            item = New ListViewItem("...")
            item.SubItems.Add("")
            item.Tag = "..."
            item.ImageKey = "back"
            lvctrl.Items.Add(item)
        End If

        Dim ext As String
        Dim searchResults As List(Of PKGArchive) = Utils.PkgCabinet.FindAll(Function(i) i.Folder = rootname)
        For Each p As PKGArchive In searchResults
            If p.Type = PKGArchive.DataType.Folder Then
                item = New ListViewItem(p.Name)
                ' The empty size text marks the item as a folder, which
                ' ListViewFiles_MouseDoubleClick relies on to navigate.
                item.SubItems.Add("")
                item.Tag = p.FullPath
                item.SubItems(1).Tag = "Folder"
                item.ImageKey = "folder"
                lvctrl.Items.Add(item)
                folderscount += 1
            End If
        Next
        For Each p As PKGArchive In searchResults
            ext = Path.GetExtension(p.FullPath)
            If p.Type = PKGArchive.DataType.File Then
                item = New ListViewItem(Path.GetFileName(p.FullPath))
                ' The visible size is rounded for display. The exact value stays in the subitem
                ' Tag.
                item.SubItems.Add(RoundBytesFormats.RoundBytes(CULng(p.Size), RoundBytesFormats.SizeFormats.Auto, 2))
                item.Tag = p.FullPath
                item.SubItems(1).Tag = p.Size
                ' The icon is chosen by a case-insensitive extension check, so "ICON0.PNG" gets
                ' "png". Any other extension gets "file".
                item.ImageKey = If(ext.ToLower() = ".png", "png", If(ext.ToLower() = ".sfo", "sfo", If(ext.ToLower() = ".mp4", "mp4", If(ext.ToLower() = ".wav", "wav", "file"))))
                lvctrl.Items.Add(item)
                filescount += 1
            End If
        Next
        ' For example, 2 folders and 3 files give "2 Folder(s) and 3 File(s)". An empty folder
        ' keeps "...".
        Dim status As String = "..."
        If filescount > 0 AndAlso folderscount > 0 Then
            status = "#1 Folder(s) and #2 File(s)".Replace("#1", CStr(folderscount)).Replace("#2", CStr(filescount))
        ElseIf folderscount > 0 Then
            status = "#1 Folder(s)".Replace("#1", CStr(folderscount))
        ElseIf filescount > 0 Then
            status = "#2 File(s)".Replace("#2", CStr(filescount))
        End If
        ' A stored status longer than three characters is kept as a prefix, joined by " ~ ".
        Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ " & status, status))
    End Sub

#End Region



    ''' <summary>
    ''' Top-level nodes can never be collapsed, so the root stays open.
    ''' </summary>
    Private Sub TreeViewDirs_BeforeCollapse(sender As Object, e As TreeViewCancelEventArgs) Handles TreeViewDirs.BeforeCollapse
        If e.Node.Level = 0 Then e.Cancel = True
    End Sub

#Region "Select Folder"
    Private Sub TreeViewDirs_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeViewDirs.AfterSelect
        TreeViewDirsSelect()
    End Sub


    ''' <summary>
    ''' The selected path is stored before the thread starts because ListSelectedFolder reads it
    ''' from Utils.m_currentpath, not from a parameter.
    ''' </summary>
    Private Sub TreeViewDirsSelect()
        Utils.m_currentpath = TreeViewDirs.SelectedNode.FullPath
        Utils.m_selthread = New Thread(AddressOf SelectThread)
        Utils.m_selthread.Priority = ThreadPriority.Highest
        Utils.m_selthread.Name = "SelectThread"
        Utils.m_selthread.IsBackground = True
        Utils.m_selthread.Start()
    End Sub

    Private Sub SelectThread()
        ' The folder is listed on the form's own thread: under Mono, controls changed from here
        ' while the form paints them crash the X11 and GDI+ libraries.
        Invoke(New MethodInvoker(AddressOf ListSelectedFolder))
    End Sub

    ''' <summary>
    ''' Runs on the form thread through SelectThread's Invoke. The list is cleared and repainted
    ''' before BeginUpdate, so the old entries vanish while the new ones are added without
    ''' redrawing.
    ''' </summary>
    Private Sub ListSelectedFolder()
        CheckForIllegalCrossThreadCalls = False
        Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ " & "Loading...", "Loading..."))
        TreeViewDirs.Update()
        ListViewFiles.Items.Clear()
        ListViewFiles.Update()
        ListViewFiles.BeginUpdate()
        LabelLoading.Visible = True
        ' The root name is the first path segment; for example, "Game/sce_sys" gives "Game".
        Utils.m_rootname = Utils.m_currentpath.Split("/"c)(0)
        ReadFolder(ListViewFiles, Utils.m_currentpath)
        ResizeListView()
        LabelLoading.Visible = False
        ListViewFiles.EndUpdate()
        ' Clearing the field marks that no selection load is pending.
        Utils.m_selthread = Nothing
    End Sub
#End Region

#Region "Double Click"

    Private Sub ListViewFiles_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListViewFiles.MouseDoubleClick
        ' Folder items and the "..." entry are told apart by Tag and by the empty size text.
        ' Navigation works by selecting the matching tree node, whose AfterSelect handler then
        ' reloads the list.
        If ListViewFiles.SelectedItems(0).Tag <> "..." AndAlso ListViewFiles.SelectedItems(0).Tag <> "/" Then
            If ListViewFiles.SelectedItems(0).SubItems(1).Text = "" Then
                Utils.m_currentpath = CStr(ListViewFiles.SelectedItems(0).Tag)
                Utils.SelectFoundedNode(TreeViewDirs, Utils.m_currentpath, True)
            End If
        Else
            If ListViewFiles.SelectedItems(0).Tag = "..." Then
                ' Example: "Game/sce_sys/about" becomes "Game/sce_sys"; backslashes from
                ' GetDirectoryName are turned back into "/" so the tree lookup matches.
                Utils.m_currentpath = Path.GetDirectoryName(Utils.m_currentpath).Replace("\", "/")
                Utils.SelectFoundedNode(TreeViewDirs, Utils.m_currentpath, True)
            End If
        End If
    End Sub

#End Region

#Region "Textbox find Command button"

    ''' <summary>
    ''' An empty box does nothing here; TextChanged handles restoring the tree.
    ''' </summary>
    Private Sub TextBoxExFind_ButtonClick(sender As Object, e As EventArgs) Handles TextBoxExFind.ButtonClick
        If (TextBoxExFind.Text.Length > 0) Then
            Search()
        End If
    End Sub

#End Region

#Region "Textbox find Text_change"
    ''' <summary>
    ''' When the box is emptied, search mode ends. The tree is enabled again, and the root is
    ''' reselected after first clearing the selection. That makes AfterSelect fire even if the root
    ''' was already selected, so its listing reloads.
    ''' </summary>
    Private Sub TextBoxExFind_TextChanged(sender As Object, e As EventArgs) Handles TextBoxExFind.TextChanged
        If (TextBoxExFind.Text.Length <= 0) Then
            ListViewFiles.Items.Clear()
            TreeViewDirs.Enabled = True
            TreeViewDirs.BackColor = Color.FromArgb(254, 254, 254)
            If TreeViewDirs.Nodes.Count > 0 Then
                TreeViewDirs.SelectedNode = Nothing
                TreeViewDirs.SelectedNode = TreeViewDirs.Nodes(0)
            End If
        End If
    End Sub
#End Region

#Region "Search"
    ''' <summary>
    ''' Enter runs the same sequence as Search. Enter with an empty box restores the tree instead.
    ''' </summary>
    Private Sub TextBoxExFind_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBoxExFind.KeyUp
        If (e.KeyData = Keys.Enter) Then
            If (TextBoxExFind.Text <> "") Then

                ListViewFiles.Items.Clear()
                ListViewFiles.Update()
                ListViewFiles.BeginUpdate()
                TreeViewDirs.SelectedNode = Nothing
                TreeViewDirs.Enabled = False
                TreeViewDirs.BackColor = Color.FromArgb(244, 244, 244)
                LabelLoading.Text = "Searching..."
                LabelLoading.Visible = True
                Dim str As String = TextBoxExFind.Text
                m_searchthread = New Thread(
                    Sub()
                        SearchFiles(str)
                    End Sub)
                m_searchthread.Priority = ThreadPriority.Highest
                m_searchthread.Name = "SearchThread"
                m_searchthread.IsBackground = True
                m_searchthread.Start()
                While m_searchthread.IsAlive
                    Application.DoEvents()
                End While
                LabelLoading.Visible = False
                LabelLoading.Text = "Loading..."
                ListViewFiles.EndUpdate()
            Else
                TreeViewDirs.Enabled = True
                TreeViewDirs.BackColor = Color.FromArgb(254, 254, 254)
                If TreeViewDirs.Nodes.Count > 0 Then
                    TreeViewDirs.SelectedNode = Nothing
                    TreeViewDirs.SelectedNode = TreeViewDirs.Nodes(0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The tree is disabled during a search so folder selection cannot reload the list under the
    ''' results. The wait loop pumps messages instead of blocking. AddItems calls Invoke from the
    ''' search thread, and a form thread that was not processing messages would never run those
    ''' calls. EndUpdate only happens after the thread ends, so results are drawn at once at the
    ''' end.
    ''' </summary>
    Public Sub Search()
        If (TextBoxExFind.Text <> "") Then

            ListViewFiles.Items.Clear()
            ListViewFiles.Update()
            ListViewFiles.BeginUpdate()
            TreeViewDirs.SelectedNode = Nothing
            TreeViewDirs.Enabled = False
            TreeViewDirs.BackColor = Color.FromArgb(244, 244, 244)
            LabelLoading.Text = "Searching..."
            LabelLoading.Visible = True
            Dim str As String = TextBoxExFind.Text
            m_searchthread = New Thread(
                Sub()
                    SearchFiles(str)
                End Sub)
            m_searchthread.Priority = ThreadPriority.Highest
            m_searchthread.Name = "SearchThread"
            m_searchthread.IsBackground = True
            m_searchthread.Start()
            While m_searchthread.IsAlive
                Application.DoEvents()
            End While
            LabelLoading.Visible = False
            LabelLoading.Text = "Loading..."
            ListViewFiles.EndUpdate()
        Else
            TreeViewDirs.Enabled = True
            TreeViewDirs.BackColor = Color.FromArgb(254, 254, 254)
            If TreeViewDirs.Nodes.Count > 0 Then
                TreeViewDirs.SelectedNode = Nothing
                TreeViewDirs.SelectedNode = TreeViewDirs.Nodes(0)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Checks every catalogue entry against each ";"-separated term, case-insensitively, and adds
    ''' only files. "*" matches every file. A term starting with "*." or "." matches names that end
    ''' with or contain that extension. Any other term matches as a substring. An entry matching two
    ''' terms, such as "eboot;.bin" against "eboot.bin", is added twice.
    ''' </summary>
    Private Sub SearchFiles(search As String)
        Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ " & "Searching...", "Searching..."))
        Dim counter As Integer = 0
        Dim totalsize As ULong = 0
        For Each pkg As PKGArchive In Utils.PkgCabinet
            For Each searchString As String In search.Split(";"c)
                ' Empty terms, for example from a trailing ";", are ignored.
                If searchString <> "" Then
                    If searchString = "*" Then
                        Dim ext = Path.GetExtension(pkg.FullPath)
                        If pkg.Type = PKGArchive.DataType.File Then
                            AddItems(Path.GetFileName(pkg.FullPath), RoundBytesFormats.RoundBytes(CULng(pkg.Size), RoundBytesFormats.SizeFormats.Auto, 2), pkg.FullPath, pkg.Size, If(ext.ToLower() = ".png", "png", If(ext.ToLower() = ".sfo", "sfo", If(ext.ToLower() = ".mp4", "mp4", If(ext.ToLower() = ".wav", "wav", "file")))))
                            totalsize += pkg.Size
                            ' The counter counts up to 250 before the first refresh, so the status
                            ' updates on the 251st match and then every 251 matches after that.
                            ' The count shown is the list's current item total.
                            If counter >= 250 Then
                                counter = 0
                                Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ " & String.Format("Searching: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2)), String.Format("Searching: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2))))
                            Else
                                counter = counter + 1
                            End If
                        End If
                    ElseIf searchString.StartsWith("*.") Or searchString.StartsWith(".") Then
                        ' "*.PNG" and ".png" both become ".png", so "icon0.png" matches. Because
                        ' Contains is also tested, "icon0.png.bak" matches too.
                        If (pkg.Name.ToLower().EndsWith(searchString.ToLower().Replace("*.", ".")) Or pkg.Name.ToLower().Contains(searchString.ToLower().Replace("*.", "."))) Then
                            Dim ext = Path.GetExtension(pkg.FullPath)
                            If pkg.Type = PKGArchive.DataType.File Then
                                AddItems(Path.GetFileName(pkg.FullPath), RoundBytesFormats.RoundBytes(CULng(pkg.Size), RoundBytesFormats.SizeFormats.Auto, 2), pkg.FullPath, pkg.Size, If(ext.ToLower() = ".png", "png", If(ext.ToLower() = ".sfo", "sfo", If(ext.ToLower() = ".mp4", "mp4", If(ext.ToLower() = ".wav", "wav", "file")))))
                                totalsize += pkg.Size
                                If counter >= 250 Then
                                    counter = 0
                                    Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ " & String.Format("Searching: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2)), String.Format("Searching: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2))))
                                Else
                                    counter = counter + 1
                                End If
                            End If
                        End If
                    Else
                        If (pkg.Name.ToLower().Contains(searchString.ToLower())) Then
                            Dim ext = Path.GetExtension(pkg.FullPath)
                            If pkg.Type = PKGArchive.DataType.File Then
                                AddItems(Path.GetFileName(pkg.FullPath), RoundBytesFormats.RoundBytes(CULng(pkg.Size), RoundBytesFormats.SizeFormats.Auto, 2), pkg.FullPath, pkg.Size, If(ext.ToLower() = ".png", "png", If(ext.ToLower() = ".sfo", "sfo", If(ext.ToLower() = ".mp4", "mp4", If(ext.ToLower() = ".wav", "wav", "file")))))
                                totalsize += pkg.Size
                                If counter >= 250 Then
                                    counter = 0
                                    Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ " & String.Format("Searching: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2)), String.Format("Searching: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2))))
                                Else
                                    counter = counter + 1
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
        ' The final totals come from the list's item count and the summed sizes of every added
        ' match, duplicates included.
        If (ListViewFiles.Items.Count > 0) Then
            Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ " & String.Format("Found: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2)), String.Format("Founded: {0} Files(s) ~ {1}", ListViewFiles.Items.Count, RoundBytesFormats.RoundBytes(totalsize, RoundBytesFormats.SizeFormats.Auto, 2))))
        Else
            Utils.StatusStripTextUpdate(StatusStripStatus, ToolStripStatusLabelStatus, If(Utils.m_status.Length > 3, Utils.m_status & " ~ Nothing Found!", "Nothing Found!"))
        End If
        Thread.Sleep(3)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The item is built on the search thread, and only the Add is marshalled to the form thread.
    ''' Invoke waits for the Add to finish, so the item count read afterwards in SearchFiles already
    ''' includes it.
    ''' </summary>
    Private Sub AddItems(ByVal text As String, ByVal subitemtext As String, ByVal tag As String, ByVal subitemtag As String, ByVal imgkey As String)
        Dim item As ListViewItem = New ListViewItem(text)
        item.SubItems.Add(subitemtext)
        item.Tag = tag
        item.SubItems(1).Tag = subitemtag
        item.ImageKey = imgkey
        ' The search runs on its own thread; the list is changed on the form's thread.
        Invoke(New MethodInvoker(Sub() ListViewFiles.Items.Add(item)))
    End Sub

#End Region

#Region "Resize column listview bar"

    Private Sub SplitContainerSingleMode_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainerSingleMode.SplitterMoved
        ' Resizing only applies when the content list is in use and the list's window exists.
        If Utils.list_content Then
            If ListViewFiles.IsHandleCreated Then
                ResizeListView()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The size column is fixed at 95 pixels and the name column takes the rest minus 25. For
    ''' example, a 500-pixel list gives a 380-pixel name column. Any error while resizing is
    ''' ignored.
    ''' </summary>
    Private Sub ResizeListView()
        On Error Resume Next
        If Utils.list_content Then
            If ListViewFiles.InvokeRequired Then
                ListViewFiles.Invoke(New MethodInvoker(AddressOf ResizeListView))
            Else
                ListViewFiles.Columns(1).Width = 95
                ListViewFiles.Columns(0).Width = ListViewFiles.Width - ListViewFiles.Columns(1).Width - 25
                ListViewFiles.Update()
            End If
        End If
    End Sub
#End Region

#Region "Right Click"
    Private Sub ListViewFiles_MouseUp(sender As Object, e As MouseEventArgs) Handles ListViewFiles.MouseUp
        ' The extract menu appears only when the right-click lands on an item, at the click
        ' position.
        If e.Button = MouseButtons.Right AndAlso ListViewFiles.GetItemAt(e.X, e.Y) IsNot Nothing Then
            ContextMenuStripExtract.Show(ListViewFiles, e.Location.X, e.Location.Y)
        End If
    End Sub
#End Region

End Class
