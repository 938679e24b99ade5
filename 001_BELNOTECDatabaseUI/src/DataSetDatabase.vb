''' <summary>
''' The management form's data set: table DatabaseList with DatabaseName and DatabasePath.
''' </summary>
Public Class DataSetDatabase
  Inherits DataSet

  Public ReadOnly DatabaseList As New DataTable("DatabaseList")

  Public Sub New()
    DatabaseList.Columns.Add("DatabaseName")
    DatabaseList.Columns.Add("DatabasePath")
    Tables.Add(DatabaseList)
  End Sub

End Class
