' Dialog that collects a passcode of at least 32 characters. The caller reads ContinuePass after
' it closes to learn whether OK was pressed. Save writes the passcode as bytes to a .bin file
' beside m_pkgfile without closing the dialog.
Imports System.IO

Public Class PassCodeForm
    ''' <summary>
    ''' Starts False, so closing the window any way other than OK leaves ContinuePass False.
    ''' </summary>
    Private _Continue As Boolean = False
    Public ReadOnly Property ContinuePass() As Boolean
        Get
            Return Me._Continue
        End Get
    End Property

    Private Sub PassCodeForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Me._Continue = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me._Continue = False
        Me.Close()
    End Sub

    Private Sub TextBoxPassCode_TextChanged(sender As Object, e As EventArgs) Handles TextBoxPassCode.TextChanged
        ' OK needs only the length, so 32 non-hex characters enable OK but not Save.
        ButtonOK.Enabled = Me.TextBoxPassCode.Text.Length >= 32
        ButtonSave.Enabled = (Me.TextBoxPassCode.Text.Length >= 32 AndAlso IsHex(TextBoxPassCode.Text))
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        ' The name comes from m_pkgfile, not from this dialog. For example, C:\games\x.pkg gives
        ' C:\games\x.bin.
        Dim bin_file = Path.GetDirectoryName(m_pkgfile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(m_pkgfile) & ".bin"
        Try
            ' On a write error the dialog says so and stays open.
            File.WriteAllBytes(bin_file, HexToBytes(Me.TextBoxPassCode.Text))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Saving Passcode Failed!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
End Class
