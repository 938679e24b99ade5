<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs as the program and a host program start them, against the SQL Server stand-in that
''' test.sh starts (BELNOTEC_SERVER, its data folder BELNOTEC_DATA).
''' </summary>
Public Class DatabaseManagementTests
  Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("BELNOTEC_SERVER")
  Private Shared ReadOnly Data As String = Environment.GetEnvironmentVariable("BELNOTEC_DATA")
  ''' <summary>
  ''' Login is one Ui step that types Server into the connect dialog's cboServer box and clicks OK.
  ''' Tests give it wherever a call must get past that dialog before its real steps.
  ''' </summary>
  Private Shared ReadOnly Login As String = "cboServer=" & Server & "|btnOK"
  ' The program's product name, which titles its message boxes and names its settings.
  Private Const Product As String = "BELNOTECDatabaseUI"
  ''' <summary>
  ''' Ui records each message box as its caption, ": " and its text, so every expected message is
  ''' built as Title followed by the text.
  ''' </summary>
  Private Const Title As String = Product & ": "

  ''' <summary>
  ''' The server and login are preset on this manager, yet the tests that open the management window
  ''' through it still answer a login dialog first with the Login step.
  ''' </summary>
  Private Shared Function Manager() As DatabaseManagement
    Return New DatabaseManagement With {.ServerName = Server, .DBUser = "sa", .DBPassword = "sa"}
  End Function

  ''' <summary>
  ''' Runs one statement on its own connection with the sa login and returns the first column of the
  ''' first row. Setup and checks use it so they do not depend on the code under test.
  ''' </summary>
  Private Shared Function Sql(ByVal text As String, Optional ByVal database As String = "master") As Object
    Using connection As New SqlConnection("Data Source=" & Server & ";User ID=sa;Password=sa;Initial Catalog=" & database)
      connection.Open()
      Return New SqlCommand(text, connection).ExecuteScalar()
    End Using
  End Function

  Private Shared Function NewFolder() As String
    ' Each call makes a new, uniquely named temp folder, so no two tests share backup or script
    ' files.
    Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
  End Function

  ''' <summary>
  ''' Creates the database and backs it up through the business-layer class, so restore tests start
  ''' from a real backup file. The name serves as both database and file name: "RestoreSource" gives
  ''' folder\RestoreSource.bak.
  ''' </summary>
  Private Shared Function BackupFile(ByVal database As String) As String
    Dim folder As String = NewFolder()
    Sql("CREATE DATABASE [" & database & "]")
    Call New BL.DatabaseManagement(Server, "sa", "sa", False).BackupDatabase(database, database & ".bak", folder)
    Return Path.Combine(folder, database & ".bak")
  End Function

  <Fact>
  Public Sub ConnectServerSavesOnlyAReachableServerAndCancelKeepsTheConnection()
    ' Nothing answers at port 1, so the first OK must fail with a SqlException message. The Login
    ' step then connects, and only that reachable server is saved.
    SaveSetting(Product, "ServerName", "ServerName", "127.0.0.1,1")
    Dim oManager As New DatabaseManagement
    Dim connected As Boolean
    ' "?cboServer|btnOK" records the pre-filled server text before clicking OK, which shows that
    ' the saved setting was offered.
    Ui.Run(Sub() connected = oManager.ConnectServer(Nothing), "?cboServer|btnOK", Login)
    Assert.True(connected)
    Assert.Equal("127.0.0.1,1", Ui.Seen.Single())
    Assert.Contains("SqlException", Ui.Messages.Single())
    Assert.Equal(Server, GetSetting(Product, "ServerName", "ServerName"))
    ' Once a connection has succeeded, cancelling returns False and leaves ServerName at the last
    ' reachable server rather than the text typed.
    Ui.Run(Sub() connected = oManager.ConnectServer(Nothing), "cboServer=127.0.0.1,1|btnCancel")
    Assert.False(connected)
    Assert.Equal(Server, oManager.ServerName)
  End Sub

  <Fact>
  Public Sub ConnectServerOffersAndReachesThisComputersInstance()
    ' With no saved server, the box must be pre-filled with this computer's instance as found on
    ' the network.
    SaveSetting(Product, "ServerName", "ServerName", "")
    Dim oManager As New DatabaseManagement
    Ui.Run(Sub() oManager.ConnectServer(Nothing), "?cboServer|btnOK")
    Assert.Equal(Environment.MachineName & "\BELNOTEC", Ui.Seen.Single())
    Assert.Empty(Ui.Messages)
    Assert.Equal(Environment.MachineName & "\BELNOTEC", oManager.ServerName)
  End Sub

  <Fact>
  Public Sub ServerDropDownListsTheInstancesFound()
    ' A bare combo box name drops the box down and records its items, so Seen holds the instances
    ' found, joined by ";".
    Ui.Run(Sub() Manager().ConnectServer(Nothing), "cboServer|btnCancel")
    Assert.Equal(Environment.MachineName & "\BELNOTEC", Ui.Seen.Single())
  End Sub

  <Fact>
  Public Sub ProgramStartListsTheDatabasesAndCloseEndsIt()
    Sql("CREATE DATABASE [ListedOne]")
    Sql("CREATE DATABASE [ListedTwo]")
    ' Ui records the grid as "name=path" pairs joined by ";", so each created database must appear
    ' together with its primary file in Data.
    Ui.Run(Sub() Manager().ManageDatabase(True, Nothing), Login, "?gdvDatabaseList|mnuClose")
    Assert.Contains("ListedOne=" & Path.Combine(Data, "ListedOne.mdf"), Ui.Seen.Single())
    Assert.Contains("ListedTwo=" & Path.Combine(Data, "ListedTwo.mdf"), Ui.Seen.Single())
  End Sub

  <Fact>
  Public Sub HostOpensTheManagementFormOnlyAfterLogin()
    Dim oManager As New DatabaseManagement
    ' Cancelling the login must open no management window. Otherwise Ui meets a window with no
    ' step left and the run fails.
    Ui.Run(Sub() oManager.ManageDatabase(False, Nothing), "btnCancel")
    Sql("CREATE DATABASE [HostListed]")
    Ui.Run(Sub() oManager.ManageDatabase(False, Nothing), Login, "?gdvDatabaseList|mnuClose")
    Assert.Contains("HostListed=", Ui.Seen.Single())
  End Sub

  <Fact>
  Public Sub BackupWritesTheFileAndRemembersTheFolderButRefusesAMissingFolder()
    Sql("CREATE DATABASE [BackedUp]")
    Dim folder As String = NewFolder()
    ' The steps select the row and click Backup, record lblDatabase, open the folder browser and
    ' answer it with folder, type the file name and confirm, then close the main window.
    Ui.Run(Sub() Manager().ManageDatabase(False, Nothing), Login, "gdvDatabaseList=BackedUp|mnuBackup", "?lblDatabase|btnSelect", folder, "txtFileName=BackedUp.bak|btnOK", "mnuClose")
    Assert.Equal({"BackedUp"}, Ui.Seen)
    Assert.Equal({Title & BackupSucsess}, Ui.Messages)
    Assert.True(File.Exists(Path.Combine(folder, "BackedUp.bak")))
    ' The chosen folder is remembered under ASUCABackUp/BackUpPath. The restore test seeds this
    ' same setting to check where the file dialog opens.
    Assert.Equal(folder, GetSetting(Product, "ASUCABackUp", "BackUpPath"))
    Dim saved As Boolean = True
    ' The dialog opens with a folder that does not exist. Its OK must be refused with a message,
    ' and the call returns False.
    Ui.Run(Sub() saved = Manager().BackupDatabase("BackedUp", folder & "/missing", "BackedUp.bak", Nothing), "btnOK")
    Assert.False(saved)
    Assert.Equal({Title & "Đường dẫn thư mục không tồn tại."}, Ui.Messages)
  End Sub

  <Fact>
  Public Sub RestoreOpensTheRememberedFolderAndListsTheNewDatabase()
    Dim file As String = BackupFile("RestoreSource")
    ' Seeds the remembered folder, so the restore file dialog should open in it. Ui records each
    ' file dialog's starting folder in Seen.
    SaveSetting(Product, "ASUCABackUp", "BackUpPath", Path.GetDirectoryName(file))
    Ui.Run(Sub() Manager().ManageDatabase(False, Nothing), Login, "mnuRestore", "btnSelect", file, "txtDatabaseName=Restored|btnOK", "?gdvDatabaseList|mnuClose")
    ' Seen(0) is the file dialog's starting folder, and Seen(1) is the grid after the restore.
    Assert.Equal(Path.GetDirectoryName(file), Ui.Seen(0))
    Assert.Contains("Restored=", Ui.Seen(1))
    Assert.Equal({Title & RestoreSucsess}, Ui.Messages)
  End Sub

  <Fact>
  Public Sub RestoreRefusesEmptyNameNoFileATakenNameAndReportsAFailure()
    Dim file As String = BackupFile("RestoreTaken")
    Dim restored As Boolean = True
    ' Each OK is refused in turn: for an empty name, for no file, for the taken name RestoreTaken
    ' once a file is chosen, and finally for the server failing on a missing ".lost" file. The
    ' dialog stays open throughout, so only the last Cancel ends the call.
    Ui.Run(Sub() restored = Manager().RestoreDatabase(Nothing), "btnOK", "txtDatabaseName=RestoreTaken|btnOK", "btnSelect", file, "btnOK",
           "txtDatabaseName=RestoreLost|txtFileName=" & file & ".lost|btnOK", "btnCancel")
    Assert.False(restored)
    Assert.Equal({Title & "Bạn phải đặt tên cho Dữ liệu kế toán.", Title & "Bạn phải chọn tệp Dữ liệu kế toán đã được sao lưu.",
                  Title & "Tên dữ liệu kế toán đã tồn tại. Vui lòng đặt tên dữ liệu kế toán khác.", Title & RestoreFail}, Ui.Messages)
  End Sub

  <Fact>
  Public Sub AttachRegistersTheFileUnderTheNewName()
    Sql("CREATE DATABASE [AttachSource]")
    ' Detaches through the business layer, so only AttachSource.mdf is left in Data to be attached
    ' under a new name.
    Call New BL.DatabaseManagement(Server, "sa", "sa", False).DetachDatabase("AttachSource")
    ' The old file is attached under the name Attached, so the grid must pair the new name with
    ' AttachSource.mdf.
    Ui.Run(Sub() Manager().ManageDatabase(False, Nothing), Login, "mnuAttach", "txtdbName=Attached|txtPath=" & Path.Combine(Data, "AttachSource.mdf") & "|btnOK", "?gdvDatabaseList|mnuClose")
    Assert.Equal({Title & AttachSuccess}, Ui.Messages)
    Assert.Contains("Attached=" & Path.Combine(Data, "AttachSource.mdf"), Ui.Seen.Single())
  End Sub

  <Fact>
  Public Sub DetachAsksAndKeepsTheFile()
    Sql("CREATE DATABASE [Detached]")
    Ui.Run(Sub() Manager().ManageDatabase(False, Nothing), Login, "gdvDatabaseList=Detached|mnuDetach", "?gdvDatabaseList|mnuClose")
    ' Ui answers the confirm question with Yes, so the detach goes ahead. The row leaves the grid,
    ' but the file stays on disk.
    Assert.Equal({Title & String.Format(DetachDatabaseQuestion, "Detached"), Title & DetachSuccess}, Ui.Messages)
    Assert.DoesNotContain("Detached=", Ui.Seen.Single())
    Assert.True(File.Exists(Path.Combine(Data, "Detached.mdf")))
  End Sub

  <Fact>
  Public Sub DeleteAsksAndRemovesTheFile()
    Sql("CREATE DATABASE [Deleted]")
    Ui.Run(Sub() Manager().ManageDatabase(False, Nothing), Login, "gdvDatabaseList=Deleted|mnuDelete", "?gdvDatabaseList|mnuClose")
    Assert.Equal({Title & String.Format(DeleteDatabaseQuestion, "Deleted"), Title & DeleteSuccess}, Ui.Messages)
    Assert.DoesNotContain("Deleted=", Ui.Seen.Single())
    ' Unlike detach, delete drops the database together with its file.
    Assert.False(File.Exists(Path.Combine(Data, "Deleted.mdf")))
  End Sub

  <Fact>
  Public Sub UpgradeRunsTheScriptBatchesAndReportsAFailingBatchOrNoSelection()
    Sql("CREATE DATABASE [Scripted]")
    Dim folder As String = NewFolder()
    ' upgrade.sql ends its second batch with a lowercase, space-padded " go " line, to test that
    ' splitting ignores case and blanks. broken.sql uses CRLF line ends, and its second batch
    ' fails on a missing table.
    File.WriteAllText(Path.Combine(folder, "upgrade.sql"), "CREATE TABLE Items (Name nvarchar(20))" & vbLf & "GO" & vbLf & "INSERT INTO Items VALUES ('one');" & vbLf & "INSERT INTO Items VALUES ('two');" & vbLf & " go ")
    File.WriteAllText(Path.Combine(folder, "broken.sql"), "INSERT INTO Items VALUES ('three')" & vbCrLf & "GO" & vbCrLf & "INSERT INTO Missing VALUES (1)")
    Ui.Run(Sub() Manager().ManageDatabase(False, Nothing), Login, "gdvDatabaseList=Scripted|mnuConvert", "btnSelect", Path.Combine(folder, "upgrade.sql"), "btnOK",
           "mnuConvert", "btnSelect", Path.Combine(folder, "broken.sql"), "btnOK", "mnuClose")
    Assert.Equal(Title & RunscriptSucess, Ui.Messages(0))
    Assert.Contains("Missing", Ui.Messages(1))
    ' One and two from upgrade.sql plus three from broken.sql make 3. The batch that ran before
    ' the failing one is kept.
    Assert.Equal(3, CInt(Sql("SELECT COUNT(*) FROM Items", "Scripted")))
    ' After the login is cancelled in separate-app mode, the management window still opens, with
    ' no row selected. Convert then only shows a message, and that message box's caption is empty.
    Ui.Run(Sub() Manager().ManageDatabase(True, Nothing), "btnCancel", "mnuConvert|mnuClose")
    Assert.Equal({": Bạn phải chọn dữ liệu nâng cấp."}, Ui.Messages)
  End Sub

  <Fact>
  Public Sub ConvertRunsTheScriptsBesideTheProgramInNameOrder()
    Sql("CREATE DATABASE [Converted]")
    ' ConvertDatabase reads the Convert folder beside the running program, so the scripts are
    ' written there.
    Dim folder As String = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Convert")).FullName
    ' The scripts are written in reverse order. 1.sql must run first to create the table, so a
    ' count of 1 shows the files ran in name order.
    File.WriteAllText(Path.Combine(folder, "2.sql"), "INSERT INTO Items VALUES ('one')")
    File.WriteAllText(Path.Combine(folder, "1.sql"), "CREATE TABLE Items (Name nvarchar(20))")
    Manager().ConvertDatabase("Converted")
    Assert.Equal(1, CInt(Sql("SELECT COUNT(*) FROM Items", "Converted")))
  End Sub

  <Fact>
  Public Sub SharedHelpersTitleMessagesRefineTitlesAndPickFolders()
    Dim folder As String = NewFolder()
    Dim chosen As String = Nothing, cancelled As String = Nothing
    ' The two folder browsers are answered with folder and then "" to cancel. The message box uses
    ' no step.
    Ui.Run(Sub()
             CommonFunction.ShowExclamation("warned")
             chosen = frmRestore.GetNetworkFolders()
             cancelled = frmRestore.GetNetworkFolders()
           End Sub, folder, "")
    Assert.Equal({Title & "warned"}, Ui.Messages)
    Assert.Equal(folder, chosen)
    Assert.Equal("", cancelled)
    ' Surrounding blanks and the trailing "(*)" marker are removed.
    Assert.Equal("Server name", CommonFunction.RefineTitleText(" Server name (*) "))
    Dim table As New DataTable
    table.Columns.Add("Name")
    table.Rows.Add("first")
    ' GetCurrentRow returns the binding source's current DataRow itself, and Nothing when there is
    ' no source.
    Assert.Same(table.Rows(0), CommonFunction.GetCurrentRow(New BindingSource(table, "")))
    Assert.Null(CommonFunction.GetCurrentRow(Nothing))
  End Sub

End Class
