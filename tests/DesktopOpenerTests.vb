Imports PS4PKGViewerNS

''' <summary>
''' Location, Readme, Homepage and Donate hand their target to xdg-open, replaced here on PATH by
''' a script that records what it was handed.
''' </summary>
Public Class DesktopOpenerTests
    <Theory>
    <InlineData("OpenLocationToolStripMenuItem", "{pkgdir}")>
    <InlineData("ReadmeToolStripMenuItem", "{exedir}/Readme.txt")>
    <InlineData("HomepageToolStripMenuItem", "https://homepage.example/")>
    <InlineData("DonateToolStripMenuItem", "https://homepage.example/donate")>
    Public Sub MenuItemOpensItsTargetWithXdgOpen(ByVal item As String, ByVal target As String)
        Dim d = TempDir()
        Dim record As String = Path.Combine(d, "handed.txt")
        ' The script writes its first argument with printf '%s', which adds no newline, so the
        ' record holds exactly the target and can be compared whole.
        File.WriteAllText(Path.Combine(d, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > '" & record & "'" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(d, "xdg-open") & """").WaitForExit()
        Dim path_ As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting the temp folder first on PATH makes this script the xdg-open that is found; the
        ' old PATH is put back in Finally even when an assertion fails.
        Environment.SetEnvironmentVariable("PATH", d & Path.PathSeparator & path_)
        Try
            Dim pkg = New PackageMaker().Write(Path.Combine(d, "Game.pkg"))
            Dim form = Open()
            Load(form, pkg)
            Click(form.GetType.GetProperty(item, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form))
            ' The record can appear only after Click returns, so this polls for up to about 5
            ' seconds (50 tries, 100 ms apart) before reading it.
            For i As Integer = 1 To 50
                If File.Exists(record) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' {pkgdir} becomes the temp folder itself because Game.pkg was written there; Dir
            ' loses any trailing separator so "{exedir}/Readme.txt" compares against a
            ' single-slash path.
            Assert.Equal(target.Replace("{pkgdir}", d).Replace("{exedir}", Dir.TrimEnd(Path.DirectorySeparatorChar)), File.ReadAllText(record))
        Finally
            Environment.SetEnvironmentVariable("PATH", path_)
        End Try
    End Sub
End Class
