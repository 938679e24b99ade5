' A Windows Forms screen that lists the databases on a server and lets the user back up, restore,
' attach, detach or delete them, or run a script file against one. The server name, user, password
' and Windows-authentication flag are kept in four fields. The caller sets them through the
' properties, or, when IsAppSeperate is true, the Load handler fills them from a connect dialog.
' Each toolbar item is sent by name to a private routine. That routine copies the four fields onto
' a new DatabaseManagement object, runs one operation and reloads the list when the operation
' reports success.
Imports BELNOTEC.Database.BL

Public Class frmDatabaseManagement

#Region " Properties"
    Private m_ServerName As String
    Private m_DBUser As String
    Private m_DBPassword As String
    Private m_WindowsAuthentication As Boolean

    ''' <summary>
    ''' Defaults to False, so unless the caller sets IsAppSeperate before the form loads, Load skips
    ''' the connect step and uses whatever the connection properties already hold.
    ''' </summary>
    Private m_AppSeperate As Boolean = False

    ''' <summary>
    ''' When true, the form gets its own connection settings on load instead of relying on values
    ''' set by the caller.
    ''' </summary>
    Public Property IsAppSeperate() As Boolean
        Get
            Return m_AppSeperate
        End Get
        Set(ByVal Value As Boolean)
            m_AppSeperate = Value
        End Set
    End Property


    Public Property WindowsAuthentication() As Boolean
        Get
            Return m_WindowsAuthentication
        End Get
        Set(ByVal Value As Boolean)
            m_WindowsAuthentication = Value
        End Set
    End Property
    ''' <summary>
    ''' kết nối server
    ''' </summary>
    ''' <value>ServerName</value>
    ''' <returns>ServerName</returns>
    Public Property ServerName() As String
        Get
            Return m_ServerName
        End Get
        Set(ByVal Value As String)
            m_ServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' kết nối server
    ''' </summary>
    ''' <value>DBUser</value>
    ''' <returns>DBUser</returns>
    Public Property DBUser() As String
        Get
            Return m_DBUser
        End Get
        Set(ByVal Value As String)
            m_DBUser = Value
        End Set
    End Property

    ''' <summary>
    ''' kết nối server
    ''' </summary>
    ''' <value>DBPassword</value>
    ''' <returns>DBPassword</returns>
    Public Property DBPassword() As String
        Get
            Return m_DBPassword
        End Get
        Set(ByVal Value As String)
            m_DBPassword = Value
        End Set
    End Property

#End Region

#Region " Procedure Events "
    Private Sub tbrMain_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tbrMain.ItemClicked
        Try
            ' Any exception that a toolbar action does not catch itself is shown here, so the form
            ' stays open.
            Call ToolBarHandler(Me, e.ClickedItem)
        Catch ex As Exception
            CommonFunction.ShowExceptionMessage(ex)
        End Try
    End Sub
#End Region

#Region "Event Form"
    Private Sub frmDatabaseManagement_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            ' In separate mode the connection comes from ConnectServer. If it returns False, the
            ' fields stay unset and the list is not loaded.
            If Me.IsAppSeperate Then
                Dim oDatabaseManage As DatabaseManagement = New DatabaseManagement
                If oDatabaseManage.ConnectServer(Me) Then
                    ' The results are written straight to the backing fields, so every later
                    ' operation uses this connection.
                    m_ServerName = oDatabaseManage.ServerName
                    m_DBUser = oDatabaseManage.DBUser
                    m_DBPassword = oDatabaseManage.DBPassword
                    m_WindowsAuthentication = oDatabaseManage.WindowsAuthentication
                    Call LoadDatabase()
                End If
            Else
                ' Here the caller must have set ServerName, DBUser, DBPassword and
                ' WindowsAuthentication before showing the form.
                Call LoadDatabase()
            End If

        Catch ex As Exception
            ' Unlike the other handlers, this one shows ex.ToString, which includes the stack
            ' trace, not just the message.
            CommonFunction.ShowExclamation(ex.ToString)
        Finally
            ' The cursor is reset in Finally so it is restored even when connecting or loading
            ' throws.
            Me.Cursor = Cursors.Default
        End Try

    End Sub
#End Region

#Region "Event Functions"
    ''' <summary>
    '''       Toolbar handle event for Toolbar Button
    ''' </summary>
    Private Sub ToolBarHandler(ByVal oSender As frmDatabaseManagement, ByVal oItem As ToolStripItem)
        ' Matching is on the item's Name string with no Case Else, so renaming an item in the
        ' designer leaves its click doing nothing.
        Select Case oItem.Name
            Case "mnuBackup"
                ' Empty folder and file names are passed, and the form is passed as well.
                BackupDatabase("", "")
            Case "mnuRestore"
                Call RestoreDatabase()
            Case "mnuClose"
                oSender.Close()
            Case "mnuAttach"
                Call AttachDatabase()
            Case "mnuDetach"
                Call DetachDatabase()
            Case "mnuDelete"
                Call DeleteDatabase()
            Case "mnuConvert"
                Call Runscript()
        End Select
    End Sub
#End Region

#Region "Private business"

    ''' <summary>
    ''' load database list from server
    ''' </summary>
    Private Sub LoadDatabase()
        Dim oRow As DataRow
        ' This is the only routine that hands the connection to the constructor. The others create
        ' an empty object and set its properties.
        Dim oDatabaseManage As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
        Dim odt As DataTable
        Dim tmpRow As DataRow

        ' The returned table must have Name and PrimaryFilePath columns. They are copied into
        ' DatabaseName and DatabasePath, which the other routines read back.
        odt = oDatabaseManage.LoadDatabaseList
        ' Cleared first so that reloading after a restore, attach, detach or delete replaces the
        ' list instead of appending duplicates.
        dsDatabase.DatabaseList.Clear()
        For Each tmpRow In odt.Rows
            oRow = dsDatabase.DatabaseList.NewRow
            oRow("DatabaseName") = tmpRow("Name")
            oRow("DatabasePath") = tmpRow("PrimaryFilePath")
            dsDatabase.DatabaseList.Rows.Add(oRow)
        Next

    End Sub

    ''' <summary>
    ''' backup Current Database
    ''' </summary>
    Private Sub BackupDatabase(ByVal folderPath As String, ByVal fileName As String)
        Dim oRow As DataRow
        Dim oDatabase As DatabaseManagement = New DatabaseManagement
        Dim strDatabase As String

        ' With no current row the backup silently does nothing. Only Runscript tells the user a
        ' selection is needed.
        If Not (bsDatabaseList.Current Is Nothing) Then
            oRow = CType(bsDatabaseList.Current, DataRowView).Row
            ' The name comes from the DatabaseName column filled by LoadDatabase.
            strDatabase = oRow("DatabaseName")

            With oDatabase
                .ServerName = m_ServerName
                .DBUser = m_DBUser
                .DBPassword = m_DBPassword
                .WindowsAuthentication = m_WindowsAuthentication
            End With

            Try
                Me.Cursor = Cursors.WaitCursor
                oDatabase.BackupDatabase(strDatabase, folderPath, fileName, Me)
            Catch ex As Exception
                CommonFunction.ShowExclamation(ex.Message)
            Finally
                ' The cursor is restored whether the backup succeeds or throws.
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Restore Database
    ''' </summary>
    Private Sub RestoreDatabase()
        Dim oDatabaseManagement As New DatabaseManagement

        With oDatabaseManagement
            .ServerName = m_ServerName
            .DBUser = m_DBUser
            .DBPassword = m_DBPassword
            .WindowsAuthentication = m_WindowsAuthentication
        End With

        Try
            Me.Cursor = Cursors.WaitCursor
            If oDatabaseManagement.RestoreDatabase(Me) Then
                Call LoadDatabase()
            End If
        Catch ex As Exception
            CommonFunction.ShowExclamation(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Like RestoreDatabase, this needs no selection and reloads the list only when AttachDatabase
    ''' returns True.
    ''' </summary>
    Private Sub AttachDatabase()
        Dim oDatabaseManagement As New DatabaseManagement

        With oDatabaseManagement
            .ServerName = m_ServerName
            .DBUser = m_DBUser
            .DBPassword = m_DBPassword
            .WindowsAuthentication = m_WindowsAuthentication
        End With

        Try
            Me.Cursor = Cursors.WaitCursor
            If oDatabaseManagement.AttachDatabase(Me) Then
                Call LoadDatabase()
            End If
        Catch ex As Exception
            CommonFunction.ShowExclamation(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' run script 
    ''' </summary>
    Private Sub Runscript()
        Dim oRow As DataRow
        Dim frmConvert As frmConvertDB
        Dim strDatabase As String
        Dim tmpfile As String

        Try
            ' The dialog is created before the selection check, so the Dispose below is reached on
            ' both the selected and not-selected paths.
            frmConvert = New frmConvertDB
            If Not (bsDatabaseList.Current Is Nothing) Then
                oRow = CType(bsDatabaseList.Current, DataRowView).Row
                strDatabase = oRow("DatabaseName")
                tmpfile = Nothing
                With frmConvert
                    ' Only an OK result continues. Any other result closes the dialog with no
                    ' action.
                    If .ShowDialog() = DialogResult.OK Then
                        Try
                            Me.Cursor = Cursors.WaitCursor
                            ' The path is trimmed. A blank path makes OK do nothing, with no
                            ' message.
                            tmpfile = .txtConvertfile.Text.Trim
                            If tmpfile <> "" Then
                                Dim oDatabase As DatabaseManagement = New DatabaseManagement
                                With oDatabase
                                    .ServerName = m_ServerName
                                    .DBUser = m_DBUser
                                    .DBPassword = m_DBPassword
                                    .WindowsAuthentication = m_WindowsAuthentication
                                End With
                                ' The script runs against the database selected when the dialog
                                ' opened.
                                oDatabase.Runscript(tmpfile, strDatabase)
                                ' Reached only if Runscript returns without throwing. Errors go to
                                ' the inner Catch, which shows just the message.
                                CommonFunction.ShowInfoMessage(My.Resources.RunscriptSucess)
                            End If
                        Catch ex As Exception
                            CommonFunction.ShowExclamation(ex.Message)
                        Finally
                            Me.Cursor = Cursors.Default
                        End Try
                    End If
                End With
            Else
                ' Shown when no database row is selected.
                MessageBox.Show("Bạn phải chọn dữ liệu nâng cấp.")
            End If
            frmConvert.Dispose()

        Catch ex As Exception
            CommonFunction.ShowExceptionMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' detach Current Database
    ''' </summary>
    Private Sub DetachDatabase()
        Dim oRow As DataRow
        Dim oDatabase As DatabaseManagement = New DatabaseManagement
        Dim strDatabase As String

        If Not (bsDatabaseList.Current Is Nothing) Then
            oRow = CType(bsDatabaseList.Current, DataRowView).Row
            strDatabase = oRow("DatabaseName")

            With oDatabase
                .ServerName = m_ServerName
                .DBUser = m_DBUser
                .DBPassword = m_DBPassword
                .WindowsAuthentication = m_WindowsAuthentication
            End With

            ' The database name is formatted into the resource question. Answering No leaves the
            ' server untouched and skips the cursor change.
            If (CommonFunction.ShowQuestionMessage(String.Format(My.Resources.DetachDatabaseQuestion, strDatabase), MessageBoxButtons.YesNo) = DialogResult.Yes) Then
                Try
                    Me.Cursor = Cursors.WaitCursor
                    ' The list reloads and the success message appears only when DetachDatabase
                    ' returns True. A False result shows nothing.
                    If oDatabase.DetachDatabase(strDatabase) Then
                        Call LoadDatabase()
                        CommonFunction.ShowInfoMessage(My.Resources.DetachSuccess)
                    End If
                Catch ex As Exception
                    CommonFunction.ShowExclamation(ex.Message)
                Finally
                    Me.Cursor = Cursors.Default
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' delete Current Database
    ''' </summary>
    Private Sub DeleteDatabase()
        Dim oRow As DataRow
        Dim oDatabase As DatabaseManagement = New DatabaseManagement
        Dim strDatabase As String

        ' As with detach, nothing happens without a current row.
        If Not (bsDatabaseList.Current Is Nothing) Then
            oRow = CType(bsDatabaseList.Current, DataRowView).Row
            strDatabase = oRow("DatabaseName")

            With oDatabase
                .ServerName = m_ServerName
                .DBUser = m_DBUser
                .DBPassword = m_DBPassword
                .WindowsAuthentication = m_WindowsAuthentication
            End With

            ' Confirmation is required before anything is sent to the server.
            If (CommonFunction.ShowQuestionMessage(String.Format(My.Resources.DeleteDatabaseQuestion, strDatabase), MessageBoxButtons.YesNo) = DialogResult.Yes) Then
                Try
                    Me.Cursor = Cursors.WaitCursor
                    ' The list reloads and the success message appears only on a True result.
                    ' Exceptions are shown as their message, and the cursor is reset in Finally.
                    If oDatabase.DeleteDatabase(strDatabase) Then
                        Call LoadDatabase()
                        CommonFunction.ShowInfoMessage(My.Resources.DeleteSuccess)
                    End If
                Catch ex As Exception
                    CommonFunction.ShowExclamation(ex.Message)
                Finally
                    Me.Cursor = Cursors.Default
                End Try
            End If
        End If
    End Sub

#End Region

End Class
