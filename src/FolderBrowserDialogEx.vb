''' <summary>
''' Folder picker with an edit box: the description, the full path (a typed path may not exist
''' yet; the caller creates it), a button that browses with the system's folder dialog, OK and
''' Cancel. NewStyle, ShowBothFilesAndFolders and ShowFullPathInEditBox change nothing here: the
''' box always holds the full path, and only folders are browsed.
''' </summary>
Public Class FolderBrowserDialogEx
    Inherits Form

    Private LabelDescription As New Label With {.Location = New Point(12, 9), .Size = New Size(386, 20)}
    Private TextBoxPath As New TextBox With {.Location = New Point(12, 34), .Size = New Size(305, 20)}
    Private WithEvents ButtonBrowse As New Button With {.Text = "Browse...", .Location = New Point(323, 32), .Size = New Size(75, 23)}
    Private ButtonOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(242, 68), .Size = New Size(75, 23)}
    Private ButtonCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(323, 68), .Size = New Size(75, 23)}

    Public Property NewStyle As Boolean
    Public Property ShowBothFilesAndFolders As Boolean
    Public Property ShowFullPathInEditBox As Boolean
    Public Property ShowNewFolderButton As Boolean

    Public Sub New()
        Text = "Browse For Folder"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(410, 103)
        Controls.AddRange({LabelDescription, TextBoxPath, ButtonBrowse, ButtonOK, ButtonCancel})
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
    End Sub

    Public Property Description As String
        Get
            Return LabelDescription.Text
        End Get
        Set(value As String)
            LabelDescription.Text = value
        End Set
    End Property

    Public Property SelectedPath As String
        Get
            Return TextBoxPath.Text
        End Get
        Set(value As String)
            TextBoxPath.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Without the edit box the path can only be browsed for.
    ''' </summary>
    Public Property ShowEditBox As Boolean
        Get
            Return Not TextBoxPath.ReadOnly
        End Get
        Set(value As Boolean)
            TextBoxPath.ReadOnly = Not value
        End Set
    End Property

    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
        Using fbd As New FolderBrowserDialog With {.Description = Description, .SelectedPath = SelectedPath, .ShowNewFolderButton = ShowNewFolderButton}
            If fbd.ShowDialog(Me) = DialogResult.OK Then SelectedPath = fbd.SelectedPath
        End Using
    End Sub
End Class
