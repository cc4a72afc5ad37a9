' Runs an external program with no window, returns all of its standard output as one string and
' keeps its exit code for ExitCode. When isLinux is true, the program is launched through wine, or
' through mono when dotnet is True, with the original path put in front of the arguments.
Imports System.IO
Imports System.Diagnostics
Class RunProcess
    Implements IDisposable
    Public mProcess As Process
    Private m_exitcode As Integer

    Public Sub Dispose() Implements IDisposable.Dispose
        mProcess.Dispose()
    End Sub

    Public Sub Terminate()
        Try
            If mProcess IsNot Nothing Then mProcess.Kill()
        Catch ex As Exception
        End Try
    End Sub

    Public Function ExitCode() As Object
        Return m_exitcode
    End Function

    Public Sub New()
        mProcess = New Process()
    End Sub

    Function RunProc(ByVal app As String, ByVal args As String, Optional ByVal workingfolder As String = Nothing, Optional ByVal dotnet As Boolean = False) As String
        ' A string compared with = Nothing also matches "", so an empty folder falls back to the
        ' program's own directory as well.
        If workingfolder = Nothing Then workingfolder = Path.GetDirectoryName(app)
        If isLinux() Then
            Dim lapp As String = If(dotnet = False, "wine", "mono")
            Dim largs As String = app & " " & args.Replace("""", "'")
            Dim lworkingfold As String = workingfolder.Replace("""", "'")
            app = lapp
            args = largs
            workingfolder = lworkingfold
        End If
        ' Each call replaces mProcess, so Terminate and Dispose act on the most recent run.
        mProcess = New Process()
        mProcess.StartInfo.FileName = app
        mProcess.StartInfo.Arguments = args
        mProcess.StartInfo.WorkingDirectory = workingfolder
        mProcess.StartInfo.RedirectStandardOutput = True
        mProcess.StartInfo.UseShellExecute = False
        mProcess.StartInfo.CreateNoWindow = True
        mProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        mProcess.Start()

        Dim myOutput As String = ""
        ' Reading all of the output before WaitForExit keeps the child from blocking on a full
        ' output pipe, which would otherwise leave both processes waiting.
        myOutput = mProcess.StandardOutput.ReadToEnd()
        mProcess.WaitForExit()
        m_exitcode = mProcess.ExitCode
        mProcess.Close()
        Return myOutput
    End Function

End Class
