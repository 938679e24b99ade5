Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.BELNOTEC.Database.BL

  ''' <summary>
  ''' Business layer: runs each database operation on SQL Server through a new connection.
  ''' </summary>
  Public Class DatabaseManagement

#Region "Member Variables"
    Private m_ServerName As String
    Private m_DBUser As String
    Private m_DBPassword As String
    Private m_WindowsAuthentication As Boolean
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(ByVal serverName As String, ByVal dbUser As String, ByVal dbPassword As String, ByVal windowsAuthentication As Boolean)
      m_ServerName = serverName
      m_DBUser = dbUser
      m_DBPassword = dbPassword
      m_WindowsAuthentication = windowsAuthentication
    End Sub
#End Region

#Region "Public Method"

    ''' <summary>
    ''' Opens and closes a connection; a failed login throws.
    ''' </summary>
    Public Sub ConnectServer()
      Using oConnection As SqlConnection = CreateConnection(Nothing)
        oConnection.Open()
      End Using
    End Sub

    ''' <summary>
    ''' Asks SQL Server Browser (UDP 1434) for its instances: this computer only, or the whole
    ''' network by broadcast. Column ServerName holds "server\instance".
    ''' </summary>
    Public Function ListServer(ByVal searchNetwork As Boolean) As DataTable
      Dim dt As New DataTable
      dt.Columns.Add("ServerName")
      Using oClient As New UdpClient()
        oClient.Client.ReceiveTimeout = 1000
        If searchNetwork Then
          oClient.EnableBroadcast = True
          oClient.Send(New Byte() {2}, 1, New IPEndPoint(IPAddress.Broadcast, 1434))
        Else
          oClient.Send(New Byte() {3}, 1, Environment.MachineName, 1434)
        End If
        Try
          Dim oRemote As IPEndPoint = Nothing
          Do
            Dim reply As Byte() = oClient.Receive(oRemote)
            ' Reply: 0x05, length, then "ServerName;x;InstanceName;y;...;;" per instance.
            For Each strInstance As String In Encoding.ASCII.GetString(reply, 3, reply.Length - 3).Split(New String() {";;"}, StringSplitOptions.RemoveEmptyEntries)
              Dim parts() As String = strInstance.Split(";"c)
              If parts.Length > 3 Then dt.Rows.Add(parts(1) & "\" & parts(3))
            Next
          Loop
        Catch ex As SocketException
          ' No more replies within the wait.
        End Try
      End Using
      Return dt
    End Function

    ''' <summary>
    ''' User databases with the path of their primary file (columns Name, PrimaryFilePath).
    ''' </summary>
    Public Function LoadDatabaseList() As DataTable
      Return Execute("SELECT DB_NAME(database_id) AS Name, physical_name AS PrimaryFilePath FROM sys.master_files WHERE file_id = 1 AND database_id > 4 ORDER BY Name")
    End Function

    Public Function CheckExistDatabase(ByVal databaseName As String) As Boolean
      Dim dt As DataTable = Execute("SELECT COUNT(*) FROM sys.databases WHERE name = @name", New SqlParameter("@name", databaseName))
      Return CInt(dt.Rows(0)(0)) > 0
    End Function

    Public Function BackupDatabase(ByVal databaseName As String, ByVal fileName As String, ByVal folderPath As String) As Boolean
      Execute("BACKUP DATABASE @db TO DISK = @file WITH INIT", New SqlParameter("@db", databaseName), New SqlParameter("@file", Path.Combine(folderPath, fileName)))
      Return True
    End Function

    ''' <summary>
    ''' One row per backup set in the file: DatabaseName, BackupName, Position.
    ''' </summary>
    Public Function LoadBackupFile(ByVal fileName As String) As DataTable
      Dim dt As DataTable = Execute("RESTORE HEADERONLY FROM DISK = @file", New SqlParameter("@file", fileName))
      Return dt.DefaultView.ToTable(False, "DatabaseName", "BackupName", "Position")
    End Function

    ''' <summary>
    ''' Restores the backup set at position as a new database whose files go to dataPath;
    ''' False when the server refuses.
    ''' </summary>
    Public Function RestoreDatabase(ByVal databaseName As String, ByVal fileName As String, ByVal position As Integer, ByVal dataPath As String) As Boolean
      Try
        Dim dtFiles As DataTable = Execute("RESTORE FILELISTONLY FROM DISK = @file WITH FILE = @position", New SqlParameter("@file", fileName), New SqlParameter("@position", position))
        Dim strSql As String = "RESTORE DATABASE @name FROM DISK = @file WITH FILE = @position"
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(New SqlParameter("@name", databaseName))
        parameters.Add(New SqlParameter("@file", fileName))
        parameters.Add(New SqlParameter("@position", position))
        For i As Integer = 0 To dtFiles.Rows.Count - 1
          Dim strFile As String = databaseName & If(dtFiles.Rows(i)("Type").ToString() = "L", "_log.ldf", ".mdf")
          strSql &= String.Format(", MOVE @logical{0} TO @physical{0}", i)
          parameters.Add(New SqlParameter("@logical" & i, dtFiles.Rows(i)("LogicalName").ToString()))
          parameters.Add(New SqlParameter("@physical" & i, Path.Combine(dataPath, strFile)))
        Next
        Execute(strSql, parameters.ToArray())
        Return True
      Catch ex As SqlException
        Return False
      End Try
    End Function

    Public Function AttachDatabase(ByVal databaseName As String, ByVal filePath As String) As Boolean
      Execute("EXEC sp_attach_db @dbname = @name, @filename1 = @path", New SqlParameter("@name", databaseName), New SqlParameter("@path", filePath))
      Return True
    End Function

    Public Function DetachDatabase(ByVal databaseName As String) As Boolean
      Execute("EXEC sp_detach_db @dbname = @name", New SqlParameter("@name", databaseName))
      Return True
    End Function

    Public Function DeleteDatabase(ByVal databaseName As String) As Boolean
      Execute("DECLARE @sql nvarchar(max) = N'DROP DATABASE ' + QUOTENAME(@name); EXEC (@sql)", New SqlParameter("@name", databaseName))
      Return True
    End Function

    ''' <summary>
    ''' Runs the script file against the database, batch by batch; batches end at lines holding
    ''' only GO.
    ''' </summary>
    Public Sub Runscript(ByVal fileName As String, ByVal databaseName As String)
      Using oConnection As SqlConnection = CreateConnection(databaseName)
        oConnection.Open()
        For Each strBatch As String In Regex.Split(File.ReadAllText(fileName), "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
          If strBatch.Trim().Length > 0 Then
            Using oCommand As New SqlCommand(strBatch, oConnection)
              oCommand.CommandTimeout = 0
              oCommand.ExecuteNonQuery()
            End Using
          End If
        Next
      End Using
    End Sub

    ''' <summary>
    ''' Runs the .sql files of the Convert folder beside the program, in name order.
    ''' </summary>
    Public Sub ConvertDatabase(ByVal databaseName As String)
      Dim files() As String = Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Convert"), "*.sql")
      Array.Sort(files, StringComparer.OrdinalIgnoreCase)
      For Each strFile As String In files
        Runscript(strFile, databaseName)
      Next
    End Sub

#End Region

#Region "Private Method"
    Private Function CreateConnection(ByVal databaseName As String) As SqlConnection
      Dim oBuilder As New SqlConnectionStringBuilder
      oBuilder.DataSource = m_ServerName
      oBuilder.IntegratedSecurity = m_WindowsAuthentication
      If Not m_WindowsAuthentication Then
        oBuilder.UserID = If(m_DBUser, "")
        oBuilder.Password = If(m_DBPassword, "")
      End If
      If databaseName IsNot Nothing Then oBuilder.InitialCatalog = databaseName
      oBuilder.ConnectTimeout = 5
      Return New SqlConnection(oBuilder.ConnectionString)
    End Function

    ''' <summary>
    ''' Runs one statement (parameters go as sp_executesql) and returns its first result set.
    ''' </summary>
    Private Function Execute(ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As DataTable
      Dim dt As New DataTable
      Using oConnection As SqlConnection = CreateConnection(Nothing), oCommand As New SqlCommand(sql, oConnection)
        oCommand.CommandTimeout = 0
        oCommand.Parameters.AddRange(parameters)
        Using oAdapter As New SqlDataAdapter(oCommand)
          oAdapter.Fill(dt)
        End Using
      End Using
      Return dt
    End Function
#End Region

  End Class

End Namespace
