''' <summary>
''' Modal dialog: the caller fills the database, folder and file name and reads them back on OK.
''' </summary>
Public Class frmBackup

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            ' A cancelled folder browser keeps the folder already typed.
            Dim strFolder As String = frmRestore.GetNetworkFolders()
            If strFolder <> "" Then txtPath.Text = strFolder
        Catch ex As Exception
            CommonFunction.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

End Class
