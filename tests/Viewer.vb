Imports System.Reflection
Imports System.Threading
Imports PS4PKGViewerNS

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the viewer's own form in the test process: opens MainForm, calls its handlers, waits for
''' its worker threads while pumping messages, and answers its dialogs.
''' </summary>
Friend Module Viewer
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(Dir, "..", "..", "..", "..", "stubs"))

    Sub New()
        ' The viewer runs the publishing tool as "wine <tool> <args>": stubs/wine runs it with mono.
        Environment.SetEnvironmentVariable("PATH", Stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Public Function TempDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "viewer-tests", Path.GetRandomFileName)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>A new MainForm, shown, with the shared options of earlier tests cleared.</summary>
    Public Function Open() As MainForm
        Utils.list_content = False : Utils.ask_pass = False : Utils.single_structure = False
        Utils.save_update = False : Utils.hide_image = False
        Dim form As New MainForm
        form.Show()
        Application.DoEvents()
        Wait()
        Return form
    End Function

    Public Function Status(ByVal form As MainForm) As String
        Return form.ToolStripStatusLabelStatus.Text
    End Function

    ''' <summary>Pumps messages until the viewer's worker threads have ended.</summary>
    Public Sub Wait()
        Dim until As Date = Now.AddSeconds(120)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop While ((Utils.m_thread IsNot Nothing AndAlso Utils.m_thread.IsAlive) OrElse (Utils.m_selthread IsNot Nothing AndAlso Utils.m_selthread.IsAlive)) AndAlso Now < until
        Application.DoEvents()
    End Sub

    ''' <summary>Records the name of each of these items whose Enabled or Text changes off the form's thread.</summary>
    Public Function ChangedOffThread(ByVal ParamArray items As ToolStripItem()) As List(Of String)
        Dim ui As Thread = Thread.CurrentThread
        Dim names As New List(Of String)
        For Each item As ToolStripItem In items
            Dim record As EventHandler = Sub(s, e) If Thread.CurrentThread IsNot ui Then names.Add(item.Name)
            AddHandler item.EnabledChanged, record
            AddHandler item.TextChanged, record
        Next
        Return names
    End Function

    ''' <summary>Calls one of the form's private handlers, then waits for what it started.</summary>
    Public Function CallPrivate(ByVal form As Object, ByVal name As String, ParamArray args As Object()) As Object
        Dim m As MethodInfo = form.GetType.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Dim result As Object = m.Invoke(form, args)
        Wait()
        Return result
    End Function

    Public Sub Click(ByVal item As ToolStripItem)
        item.PerformClick()
        Wait()
    End Sub

    Private ReadOnly m_answers As New List(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private ReadOnly m_answered As New List(Of Form)
    Private WithEvents m_timer As New System.Windows.Forms.Timer With {.Interval = 100}

    ''' <summary>
    ''' Queues an answer to the next dialog the viewer opens: once it is a form of type T (and of
    ''' the type name given, if any), respond runs on it. Queued answers go to dialogs in order.
    ''' </summary>
    Public Sub Answer(Of T As Form)(ByVal respond As Action(Of T), Optional ByVal typename As String = Nothing)
        m_answers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
                      Function(f) TypeOf f Is T AndAlso (typename Is Nothing OrElse f.GetType.Name = typename),
                      Sub(f) respond(DirectCast(f, T))))
        m_timer.Start()
    End Sub

    Private Sub m_timer_Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
        m_answered.RemoveAll(Function(f) Not f.Visible)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If m_answers.Count > 0 AndAlso Not TypeOf f Is MainForm AndAlso f.Visible AndAlso Not m_answered.Contains(f) AndAlso m_answers(0).Key(f) Then
                Dim respond As Action(Of Form) = m_answers(0).Value
                m_answers.RemoveAt(0)
                m_answered.Add(f)
                respond(f)
                Exit For
            End If
        Next
        If m_answers.Count = 0 Then m_timer.Stop()
    End Sub

    Public Function Controls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controls(x)))
    End Function

    ''' <summary>Answers a message box with Yes (or OK), and keeps its text.</summary>
    Public Function AnswerMessageBox() As List(Of String)
        Dim texts As New List(Of String)
        Answer(Of Form)(Sub(f)
                            texts.Add(f.Text & ": " & f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
                            f.DialogResult = DialogResult.Yes
                        End Sub, "MessageBoxForm")
        Return texts
    End Function

    ''' <summary>Answers the viewer's folder picker with a path.</summary>
    Public Sub AnswerFolder(ByVal folder As String)
        Answer(Of FolderBrowserDialogEx)(Sub(f)
                                             f.SelectedPath = folder
                                             f.AcceptButton.PerformClick()
                                         End Sub)
    End Sub

    ''' <summary>Answers Mono's open or save dialog with a file name (several as "a" "b").</summary>
    Public Sub AnswerFile(ByVal name As String)
        Answer(Of Form)(Sub(f)
                            Controls(f).OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = name
                            Controls(f).OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                        End Sub, "DialogForm")
    End Sub

    ''' <summary>Loads a package the way every open of the viewer ends: through PkgLoader.</summary>
    Public Sub Load(ByVal form As MainForm, ByVal pkg As String)
        CallPrivate(form, "PkgLoader", pkg)
    End Sub
End Module
