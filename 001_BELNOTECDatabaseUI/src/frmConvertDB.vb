' Lets the user pick a .sql or .sys file path and then close the dialog with OK or Cancel. The
' chosen path is kept in txtConvertfile, and the buttons only set DialogResult for whoever showed
' the form.
Imports BELNOTEC.Database.BL

Public Class frmConvertDB

#Region " Private methods "

    ''' <summary>
    ''' Chọn file
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            With dlgOpenfile
                .Filter = "sql files (*.sql)|*.sql|sys files (*.sys)|*.sys|All files (*.*)|*.*"
                If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    txtConvertfile.Text = .FileName
                Else
                    ' Cancelling the file dialog clears any path chosen earlier.
                    txtConvertfile.Text = ""
                End If
            End With
        Catch ex As Exception
            ' The error is reported only when no path is set; otherwise it is swallowed silently.
            If txtConvertfile.Text = "" Then
                CommonFunction.ShowExceptionMessage(ex)
            End If
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' On a form opened with ShowDialog, setting DialogResult closes it and returns this
            ' value.
            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            CommonFunction.ShowExceptionMessage(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            CommonFunction.ShowExceptionMessage(ex)
        End Try
    End Sub
#End Region
End Class
