''' <summary>
''' Plays a host program: it calls one of the library's jobs on the server given first, e.g.
''' "BELNOTECDatabaseUI.Example.exe 127.0.0.1,14330 backup Sales /tmp Sales.bak".
''' </summary>
Module Program

  <STAThread>
  Sub Main(ByVal args() As String)
    Dim oManager As New DatabaseManagement With {.ServerName = args(0), .DBUser = "sa", .DBPassword = "sa"}
    Select Case args(1)
      Case "manage"
        oManager.ManageDatabase(False, Nothing)
      Case "backup"
        Console.WriteLine(oManager.BackupDatabase(args(2), args(3), args(4), Nothing))
      Case "restore"
        Console.WriteLine(oManager.RestoreDatabase(Nothing))
      Case "attach"
        Console.WriteLine(oManager.AttachDatabase(Nothing))
      Case "detach"
        Console.WriteLine(oManager.DetachDatabase(args(2)))
      Case "delete"
        Console.WriteLine(oManager.DeleteDatabase(args(2)))
      Case "runscript"
        oManager.Runscript(args(2), args(3))
      Case "convert"
        oManager.ConvertDatabase(args(2))
    End Select
  End Sub

End Module
