Imports System.Net
Imports System.Net.Sockets
Imports PS4PKGViewerNS

''' <summary>Starts the update service's stand-in on a free port and points the setting at it.</summary>
Public Class UpdateServer
    Implements IDisposable
    Public ReadOnly Url As String
    Private ReadOnly m_server As Process

    ''' <summary>
    ''' Binding a listener to port 0 makes the OS pick an unused loopback port, which is read back
    ''' and then released, so nothing listens on it when this returns.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Sub New()
        Dim port As Integer = FreePort()
        Url = "http://127.0.0.1:" & port
        ' Dir ends in the configuration and framework folders, e.g. ".../bin/Debug/net48/":
        ' trimming the separator gives ".../bin/Debug/net48", its parent ".../bin/Debug", whose
        ' name "Debug" picks the updateserver build of the same configuration.
        Dim config As String = Path.GetFileName(Path.GetDirectoryName(Dir.TrimEnd(Path.DirectorySeparatorChar)))
        Dim exe As String = Path.Combine(Stubs, "updateserver", "bin", config, "net48", "updateserver.exe")
        ' The port goes to the server as its only argument, and stdout is redirected so the next
        ' line can read it.
        m_server = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Holds the constructor until the server writes its first output line, so tests do not
        ' send requests before the process has started.
        m_server.StandardOutput.ReadLine()
        PS4PKGViewerNS.My.MySettings.Default("UpdateServer") = Url
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes the class fixture once, after every test in UpdateCheckTests has run, so
        ' one server process serves them all.
        m_server.Kill()
    End Sub
End Class

''' <summary>Tools > Package Update against the update service's stand-in.</summary>
Public Class UpdateCheckTests
    Implements IClassFixture(Of UpdateServer)
    Private Const Pieces As String = "/pkg/UP0000-CUSA12345_00-TESTPACKAGE00000-A0105-V0100"
    Private ReadOnly m_url As String

    ''' <summary>
    ''' The setting is written again for every test because one test points it elsewhere, and it
    ''' must not leak into the others.
    ''' </summary>
    Public Sub New(ByVal server As UpdateServer)
        m_url = server.Url
        PS4PKGViewerNS.My.MySettings.Default("UpdateServer") = m_url
    End Sub

    ''' <summary>
    ''' Loads a package written by maker into a fresh temp folder, records changes to the copy-links
    ''' item and status label, then clicks Check; Click waits for the worker threads, so the status
    ''' is final and no change may have come off the form's thread.
    ''' </summary>
    Private Shared Function Checked(ByVal maker As PackageMaker) As MainForm
        Dim form = Open()
        Load(form, maker.Write(Path.Combine(TempDir(), "Game.pkg")))
        Dim offthread = ChangedOffThread(form.CopyLinksToolStripMenuItem, form.ToolStripStatusLabelStatus)
        Click(form.CheckToolStripMenuItem)
        Assert.Empty(offthread)
        Return form
    End Function

    <Fact>
    Public Sub CheckFindsTheUpdateAndCopiesItsLinks()
        Dim form = Checked(New PackageMaker)
        ' The default PackageMaker content id matches Pieces, the package the server has an update
        ' for.
        Assert.Equal(Utils.m_status & " ~ ( Found an Update v01.05 - System v5.05 - Size 2 GB )", Status(form))
        form.ToolsToolStripMenuItem.ShowDropDown()
        Assert.Equal("Re-Check", form.CheckToolStripMenuItem.Text)
        Click(form.CopyLinksToolStripMenuItem)
        Assert.Equal(String.Join(vbCrLf, {m_url & Pieces & "-DP.pkg", m_url & Pieces & "_0.pkg", m_url & Pieces & "_1.pkg"}), Clipboard.GetText)
    End Sub

    <Fact>
    Public Sub CheckTellsLatestUnknownAndUnreachable()
        ' Two other content ids: one where the package already holds the latest update, and one
        ' the server does not know.
        Dim form = Checked(New PackageMaker With {.ContentId = "EP0000-CUSA54321_00-OTHERPACKAGE0000"})
        Assert.Equal(Utils.m_status & " ~ ( This Package Contains The Latest Update )", Status(form))
        form = Checked(New PackageMaker With {.ContentId = "UP0000-CUSA99999_00-UNKNOWNPACKAGE00"})
        Assert.Equal(Utils.m_status & " ~ ( Update not Found )", Status(form))
        Assert.False(form.CopyLinksToolStripMenuItem.Enabled)
        ' A port just freed by FreePort has no listener, so the request fails; the status keeps
        ' its " ~ ( " form but must not mention "Update", and Finally restores m_url.
        PS4PKGViewerNS.My.MySettings.Default("UpdateServer") = "http://127.0.0.1:" & UpdateServer.FreePort()
        Try
            form = Checked(New PackageMaker)
            Assert.StartsWith(Utils.m_status & " ~ ( ", Status(form))
            Assert.DoesNotContain("Update", Status(form).Substring(Utils.m_status.Length))
        Finally
            PS4PKGViewerNS.My.MySettings.Default("UpdateServer") = m_url
        End Try
    End Sub

    <Fact>
    Public Sub ManualCheckTakesATitleIdOrContentId()
        Dim form = Open()
        Dim results As String = Nothing, links As String = Nothing
        ' The answer is queued before the click because the dialog opens inside the click, and the
        ' timer in Viewer fills it in.
        Answer(Of CheckUpdateForm)(Sub(f)
                                       ' Typing a full content id leaves only the title id
                                       ' CUSA12345 in the box, which enables Check.
                                       f.TextBoxTitleId.Text = "UP0000-CUSA12345_00-TESTPACKAGE00000"
                                       Assert.Equal("CUSA12345", f.TextBoxTitleId.Text)
                                       Assert.True(f.ButtonCheck.Enabled)
                                       f.ButtonCheck.PerformClick()
                                       results = f.TextBoxResults.Text
                                       f.ButtonCopyLinks.PerformClick()
                                       links = Clipboard.GetText
                                       f.ButtonClose.PerformClick()
                                   End Sub)
        Click(form.ManualCheckToolStripMenuItem)
        ' Carriage returns are stripped, so the comparison holds whether the results use CRLF or
        ' LF.
        Assert.Equal(vbLf & "Found an Update for ""Test Game""" & vbLf & vbLf & "v01.05 - System v5.05 - US Region - Size 2 GB", results.Replace(vbCr, ""))
        Assert.StartsWith(m_url & Pieces & "-DP.pkg" & vbCrLf, links)
    End Sub

    <Fact>
    Public Sub SaveUpdatesKeepsTheRepliesBesideTheExe()
        Dim folder As String = Path.Combine(Dir, "title_updates")
        Try
            Dim form = Open()
            ' Open cleared Utils.save_update, so this click is what makes the next check write its
            ' replies to disk.
            Click(form.SaveResultsToolStripMenuItem)
            Load(form, New PackageMaker().Write(Path.Combine(TempDir(), "Game.pkg")))
            Click(form.CheckToolStripMenuItem)
            Assert.Contains("""version"": ""01.05""", File.ReadAllText(Path.Combine(folder, "CUSA12345_01.05_info.json")))
            Assert.Contains("""pieces"":[", File.ReadAllText(Path.Combine(folder, "CUSA12345_01.05_manifest.json")))
            Assert.Contains("<psproject", File.ReadAllText(Path.Combine(folder, "CUSA12345_01.05_playgo.json")))
        Finally
            ' The folder sits beside the exe, not in a temp folder, so it is deleted even on
            ' failure to keep old replies from reaching later runs.
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
