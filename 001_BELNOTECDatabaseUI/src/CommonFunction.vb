''' <summary>
''' Static helpers shared by the forms: message boxes captioned with the application's product name
''' (one per icon and button style), a title cleanup that strips the "(*)" marker, and a lookup that
''' turns a BindingSource's current item into its DataRow.
''' </summary>
Public Class CommonFunction

  Public Const DateFormatString As String = "dd/MM/yyyy"

#Region "Method"
  Public Shared Function ShowQuestionMessage(ByVal message As String, ByVal eButton As MessageBoxButtons) As DialogResult
    Return MessageBox.Show(message, _
                           Application.ProductName, _
                           eButton, MessageBoxIcon.Question)
  End Function

  Public Shared Sub ShowInfoMessage(ByVal message As String)
    MessageBox.Show(message, _
                    Application.ProductName, _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
  End Sub


  Public Shared Sub ShowExclamation(ByVal message As String)
    MessageBox.Show(message, _
                    Application.ProductName, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
  End Sub
  Public Shared Sub ShowExceptionMessage(ByVal ex As Exception)
    ' Shows the full ToString text of the exception, which includes its type and stack trace, not
    ' just the message.
    MessageBox.Show(ex.ToString(), _
                    Application.ProductName, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
  End Sub
  Public Shared Function RefineTitleText(ByVal str As String) As String
    ' Removes every "(*)" wherever it appears, not only a trailing one, and then trims the result.
    ' For example, "Name (*)" becomes "Name".
    Return str.Replace("(*)", "").Trim()
  End Function

  Public Shared Function GetCurrentRow(ByVal oBindingSource As BindingSource) As DataRow
    Dim oDataRow As DataRow = Nothing
    ' Returns Nothing when the binding source is Nothing or has no current item, such as an empty
    ' list, so callers must check for it.
    If Not oBindingSource Is Nothing AndAlso Not (IsNothing(oBindingSource.Current)) Then
      ' DirectCast assumes the source is bound to a DataTable or DataView; any other item type
      ' throws InvalidCastException.
      oDataRow = DirectCast(oBindingSource.Current, DataRowView).Row
    End If

    Return oDataRow

  End Function

#End Region

End Class
