''' <summary>
''' Shows the properties of the loaded package as name/value rows read from Utils and opened by the
''' Load handler. The two edit handlers work as a pair through prv_value: the value captured when an
''' edit begins is written back once the value changes, so a non-empty value returns to its shown
''' text. OK only closes the form.
''' </summary>
Public Class PropertiesForm
    ''' <summary>
    ''' Value of the first selected cell when an edit began. It is reset to "" on load.
    ''' </summary>
    Dim prv_value As String

    Private Sub DataGridViewParams_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridViewParams.CellBeginEdit
        prv_value = DataGridViewParams.SelectedCells(0).Value
    End Sub

    Private Sub DataGridViewParams_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewParams.CellValueChanged
        ' In VB a Nothing cell also compares equal to "", so an edit that begins on an empty or
        ' Nothing cell is kept and not put back.
        If prv_value <> "" Then
            DataGridViewParams.SelectedCells(0).Value = prv_value
        End If
    End Sub


    Private Sub PropertiesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Clearing here means no value kept from an earlier load is written back before the first
        ' edit of this showing begins.
        prv_value = ""
        DataGridViewParams.Rows.Clear()


        ' The folder and file counts decide the layout. For example, 3 folders plus 12 files give
        ' 15, so real counts and a decrypted size are shown, while 0 plus 0 shows placeholders.
        If Utils.PkgCabinetFoldersCount + Utils.PkgCabinetFilesCount > 0 Then
            DataGridViewParams.Rows.Add("Title", Utils.m_name)
            DataGridViewParams.Rows.Add("Title-id", Utils.m_titleid)
            DataGridViewParams.Rows.Add("Content-id", Utils.m_contentid)
            DataGridViewParams.Rows.Add("Longname", Utils.m_longname)
            DataGridViewParams.Rows.Add("Size-state", Utils.m_pkgstatus)
            ' Each size appears twice: rounded to an automatic unit with 2 decimals, then in bytes
            ' inside the parentheses.
            DataGridViewParams.Rows.Add("Actual-size", RoundBytesFormats.RoundBytes(Utils.m_actualsize, RoundBytesFormats.SizeFormats.Auto, 2) + " ( " + RoundBytesFormats.RoundBytes(Utils.m_actualsize, RoundBytesFormats.SizeFormats.Bytes, 2) + " )")
            DataGridViewParams.Rows.Add("Package-size", RoundBytesFormats.RoundBytes(Utils.m_pkgsize, RoundBytesFormats.SizeFormats.Auto, 2) + " ( " + RoundBytesFormats.RoundBytes(Utils.m_pkgsize, RoundBytesFormats.SizeFormats.Bytes, 2) + " )")
            DataGridViewParams.Rows.Add("Decrypted-size", RoundBytesFormats.RoundBytes(Utils.PkgCabinetDecryptedSize, RoundBytesFormats.SizeFormats.Auto, 2) + " ( " + RoundBytesFormats.RoundBytes(Utils.PkgCabinetDecryptedSize, RoundBytesFormats.SizeFormats.Bytes, 2) + " )")
            DataGridViewParams.Rows.Add("Data", Utils.PkgCabinetFoldersCount + Utils.PkgCabinetFilesCount)
            DataGridViewParams.Rows.Add("Folders", Utils.PkgCabinetFoldersCount)
            DataGridViewParams.Rows.Add("Files", Utils.PkgCabinetFilesCount)
        Else
            DataGridViewParams.Rows.Add("Title", Utils.m_name)
            DataGridViewParams.Rows.Add("Title-id", Utils.m_titleid)
            DataGridViewParams.Rows.Add("Content-id", Utils.m_contentid)
            DataGridViewParams.Rows.Add("Longname", Utils.m_longname)
            DataGridViewParams.Rows.Add("Size-state", Utils.m_pkgstatus)
            DataGridViewParams.Rows.Add("Actual-size", RoundBytesFormats.RoundBytes(Utils.m_actualsize, RoundBytesFormats.SizeFormats.Auto, 2) + " ( " + RoundBytesFormats.RoundBytes(Utils.m_actualsize, RoundBytesFormats.SizeFormats.Bytes, 2) + " )")
            DataGridViewParams.Rows.Add("Package-size", RoundBytesFormats.RoundBytes(Utils.m_pkgsize, RoundBytesFormats.SizeFormats.Auto, 2) + " ( " + RoundBytesFormats.RoundBytes(Utils.m_pkgsize, RoundBytesFormats.SizeFormats.Bytes, 2) + " )")
            DataGridViewParams.Rows.Add("Decrypted-size", "N/A ( Available in List contents mode )")
            DataGridViewParams.Rows.Add("Data", "N/A ( Available in List contents mode )")
            DataGridViewParams.Rows.Add("Folders", "N/A ( Available in List contents mode )")
            DataGridViewParams.Rows.Add("Files", "N/A ( Available in List contents mode )")
        End If

        ' The grid, each row and both cells are set editable, so users can enter a cell and select
        ' its text, while the handlers above undo changes to non-empty values.
        DataGridViewParams.ReadOnly = False
        DataGridViewParams.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        For Each row As DataGridViewRow In DataGridViewParams.Rows
            row.ReadOnly = False
            row.Cells(0).ReadOnly = False
            row.Cells(1).ReadOnly = False
        Next
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' Nothing is read back from the grid, so edits never reach Utils.
        Me.Close()
    End Sub
End Class
