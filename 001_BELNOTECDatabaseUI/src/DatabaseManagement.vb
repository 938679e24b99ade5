' Wraps database administration for the UI. It keeps the server name, user, password and
' Windows-authentication flag, which ConnectServer fills from a server dialog. It hands these
' settings either to dialogs (restore, database management) or to a new BL.DatabaseManagement
' built on each call for backup, attach, detach, delete, script and conversion work. The
' dialog-driven methods return True only when the user confirms with OK and the follow-up step
' succeeds. ConnectServer or the property setters must run before the other calls, because each of
' them reads the stored settings.
Imports System.IO

Public Class DatabaseManagement

#Region "Member Variables"
  Private m_ServerName As String
  Private m_DBUser As String
  Private m_DBPassword As String
  Private m_WindowsAuthentication As Boolean
#End Region

#Region "Properties"
  Public Property ServerName() As String
    Get
      Return m_ServerName
    End Get
    Set(ByVal value As String)
      m_ServerName = value
    End Set
  End Property

  Public Property DBUser() As String
    Get
      Return m_DBUser
    End Get
    Set(ByVal value As String)
      m_DBUser = value
    End Set
  End Property


  Public Property DBPassword() As String
    Get
      Return m_DBPassword
    End Get
    Set(ByVal value As String)
      m_DBPassword = value
    End Set
  End Property
  Public Property WindowsAuthentication() As Boolean
    Get
      Return m_WindowsAuthentication
    End Get
    Set(ByVal value As Boolean)
      m_WindowsAuthentication = value
    End Set
  End Property
#End Region

#Region "Public Method"

  ''' <summary>
  ''' Copies the stored settings into the restore dialog and returns True only when it closes with
  ''' OK; any restore work happens inside that dialog.
  ''' </summary>
  Public Function RestoreDatabase(ByVal ownerForm As Form) As Boolean
    Dim bResult As Boolean = False

    Dim oForm As New frmRestore
    With oForm
      .StartPosition = FormStartPosition.CenterScreen
      .WindowState = FormWindowState.Normal
      .ServerName = ServerName
      .DBUser = DBUser
      .DBPassword = DBPassword
      .Owner = ownerForm
      .WindowsAuthentication = m_WindowsAuthentication
      If .ShowDialog() = Windows.Forms.DialogResult.OK Then
        bResult = True
      End If
      ' Disposed explicitly because a form shown with ShowDialog is not disposed when it closes.
      .Dispose()
    End With

    Return bResult
  End Function

  ''' <summary>
  ''' Prefills the dialog with the given name, folder and file; the user may edit the folder and
  ''' file, and the edited values are the ones used.
  ''' </summary>
  Public Function BackupDatabase(ByVal databaseName As String, ByVal folderPath As String, ByVal fileName As String, ByVal ownerForm As Form) As Boolean
    Dim bResult As Boolean = False
    Dim oForm As New frmBackup
    With oForm
      .WindowState = FormWindowState.Normal
      .StartPosition = FormStartPosition.CenterScreen
      .Owner = ownerForm
      .lblDatabase.Text = databaseName
      .txtPath.Text = folderPath
      .txtFileName.Text = fileName
      If .ShowDialog() = Windows.Forms.DialogResult.OK Then
        Dim oDbManage As New BL.DatabaseManagement(ServerName, DBUser, DBPassword, m_WindowsAuthentication)
        ' The folder is checked after the dialog closes; a missing folder shows a warning and
        ' returns False without attempting the backup.
        If Not Directory.Exists(.txtPath.Text) Then
          CommonFunction.ShowExclamation("Đường dẫn thư mục không tồn tại.")
          .Dispose()
          Return False
        ElseIf oDbManage.BackupDatabase(databaseName, .txtFileName.Text, .txtPath.Text) Then
          ' On success, remembers the chosen folder in the per-user VB settings store under
          ' section ASUCABackUp, key BackUpPath.
          SaveSetting(Application.ProductName, "ASUCABackUp", "BackUpPath", .txtPath.Text)
          CommonFunction.ShowInfoMessage(My.Resources.BackupSucsess)
          bResult = True
        End If
      End If
      .Dispose()

    End With
    Return bResult
  End Function

  ''' <summary>
  ''' Builds a BL object from the stored settings and returns its result; exceptions are rethrown to
  ''' the caller with their stack intact.
  ''' </summary>
  Public Function DetachDatabase(ByVal databaseName As String) As Boolean
    Dim bResult As Boolean
    Try
      Dim odbmanage As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
      bResult = odbmanage.DetachDatabase(databaseName)
    Catch ex As Exception
      Throw
    End Try
    Return bResult
  End Function
  ''' <summary>
  ''' Same pattern as DetachDatabase, so a failure reaches the caller as an exception rather than as
  ''' False.
  ''' </summary>
  Public Function DeleteDatabase(ByVal databaseName As String) As Boolean
    Dim bResult As Boolean
    Try
      Dim odbmanage As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
      bResult = odbmanage.DeleteDatabase(databaseName)
    Catch ex As Exception
      Throw
    End Try
    Return bResult
  End Function

  Public Function AttachDatabase(ByVal ownerForm As Form) As Boolean
    Dim bResult As Boolean = False
    Dim oForm As New frmAttach
    With oForm
      .WindowState = FormWindowState.Normal
      .StartPosition = FormStartPosition.CenterScreen
      .Owner = ownerForm
      If .ShowDialog() = Windows.Forms.DialogResult.OK Then
        Dim oDbManage As New BL.DatabaseManagement(ServerName, DBUser, DBPassword, m_WindowsAuthentication)
        ' Uses the trimmed database name and file path from the dialog; the success message and
        ' True both depend on the BL call returning True.
        If oDbManage.AttachDatabase(.txtdbName.Text.Trim(), .txtPath.Text.Trim()) Then
          CommonFunction.ShowInfoMessage(My.Resources.AttachSuccess)
          bResult = True

        End If
      End If
      .Dispose()
    End With
    Return bResult
  End Function

  ''' <summary>
  ''' Prefills only the user and password, not the server. Cancel leaves all four settings
  ''' unchanged.
  ''' </summary>
  Public Function ConnectServer(ByVal ownerForm As Form) As Boolean

    Dim oForm As New frmServer
    Dim bResult As Boolean = False

    Try
      With oForm

        .WindowState = FormWindowState.Normal
        .StartPosition = FormStartPosition.CenterScreen
        .Owner = ownerForm
        .txtUserName.Text = DBUser
        .txtDBPassword.Text = DBPassword
        If .ShowDialog() = Windows.Forms.DialogResult.OK Then
          ' On OK, all four settings are overwritten, so every later call targets this server; the
          ' password is trimmed too, dropping any leading or trailing spaces.
          m_ServerName = .cboServer.Text.Trim
          m_DBUser = .txtUserName.Text.Trim
          m_DBPassword = .txtDBPassword.Text.Trim
          m_WindowsAuthentication = .chkLoginMode.Checked

          bResult = True
        End If

        .Dispose()
      End With
    Catch ex As Exception
      ' Any exception raised while showing the dialog is reported to the user and turned into
      ' False.
      bResult = False
      CommonFunction.ShowExceptionMessage(ex)

    End Try
    Return bResult

  End Function


  ''' <summary>
  ''' With IsApp False, the server dialog must succeed first, and the management form receives the
  ''' settings it produced. With IsApp True, the form opens maximized without any settings passed
  ''' in.
  ''' </summary>
  Sub ManageDatabase(ByVal IsApp As Boolean, ByVal ownerForm As Form)
    Dim oForm As frmDatabaseManagement = Nothing
    If Not IsApp Then
      If ConnectServer(ownerForm) Then
        oForm = New frmDatabaseManagement()
        With oForm
          .ServerName = ServerName
          .DBUser = DBUser
          .DBPassword = DBPassword
          .WindowsAuthentication = m_WindowsAuthentication
          .IsAppSeperate = False
          .WindowState = FormWindowState.Normal
          .Owner = ownerForm
          .StartPosition = FormStartPosition.CenterScreen
          .ShowDialog()
          .Dispose()
        End With
      End If
    Else
      oForm = New frmDatabaseManagement()
      With oForm
        .IsAppSeperate = True
        .WindowState = FormWindowState.Maximized
        .StartPosition = FormStartPosition.CenterScreen
        .Owner = ownerForm
        .ShowDialog()
        .Dispose()
      End With
    End If
    oForm = Nothing

  End Sub

  ''' <summary>
  ''' Passes the script file and target database straight to a BL object built from the stored
  ''' settings; nothing is returned to the caller.
  ''' </summary>
  Public Sub Runscript(ByVal filename As String, ByVal databaseName As String)
    Dim oDbManage As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
    oDbManage.Runscript(filename, databaseName)
  End Sub

  ''' <summary>
  ''' Like Runscript, this uses the current stored settings, so ConnectServer must have set them
  ''' first.
  ''' </summary>
  Public Sub ConvertDatabase(ByVal databaseName As String)
    Dim oDbManage As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
    oDbManage.ConvertDatabase(databaseName)
  End Sub

#End Region

End Class
