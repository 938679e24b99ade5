' A dialog that restores a database from a backup file chosen by the user. The caller sets the
' server name, user, password and Windows-authentication flag through the properties before
' showing it, and each business-layer call builds a new DatabaseManagement from those four values.
' Choosing a file with btnSelect loads the backup's contents into grdDetail. OK then validates the
' inputs and restores into a Data folder under the startup folder, passing the third column of the
' grid's first row as an integer. A successful restore closes the dialog with OK.
Imports System.Windows.Forms
Imports System.IO
Imports BELNOTEC.Database.BL
Imports System.Reflection
Imports System.Data

Public Class frmRestore

    ''' <summary>
    ''' These connection settings are read every time DatabaseManagement is built, so they must be
    ''' set before btnSelect or btnOK is used.
    ''' </summary>
    Private m_ServerName, m_DBUser, m_DBPassword As String
    Private m_WindowsAuthentication As Boolean

    'Authentication
    Public Property WindowsAuthentication() As Boolean
        Get
            Return m_WindowsAuthentication
        End Get
        Set(ByVal value As Boolean)
            m_WindowsAuthentication = value
        End Set
    End Property
    'Server Name
    Public Property ServerName() As String
        Get
            Return m_ServerName
        End Get
        Set(ByVal value As String)
            m_ServerName = value
        End Set
    End Property
    'DBUser
    Public Property DBUser() As String
        Get
            Return m_DBUser
        End Get
        Set(ByVal value As String)
            m_DBUser = value
        End Set
    End Property
    'DBPassword
    Public Property DBPassword() As String
        Get
            Return m_DBPassword
        End Get
        Set(ByVal value As String)
            m_DBPassword = value
        End Set
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            ShowExclamation(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Opens a folder picker and returns the chosen path, or "" if the user cancels.
    ''' </summary>
    Public Shared Function GetNetworkFolders() As String
        Dim rootFolder As FieldInfo
        Dim dlg As New FolderBrowserDialog
        Dim dlgType As Type = dlg.GetType

        ' Reflection finds the dialog's non-public instance field "rootFolder" so that the
        ' browsing root can be set to the Programs special folder.
        rootFolder = dlgType.GetField("rootFolder", BindingFlags.NonPublic Or BindingFlags.Instance)
        If Environment.GetFolderPath(Environment.SpecialFolder.Programs) <> "" Then rootFolder.SetValue(dlg, Environment.SpecialFolder.Programs)

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Return dlg.SelectedPath
        Else : Return ""
        End If
    End Function

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which shows a message and returns False:
    ''' a name is given, a file is given, and no database with that trimmed name exists on the
    ''' server.
    ''' </summary>
    Private Function ValidateDatabase() As Boolean
        If txtDatabaseName.Text.Trim.Length = 0 Then
            ShowExclamation("Bạn phải đặt tên cho Dữ liệu kế toán.")
            Return False
        End If
        If txtFileName.Text.Trim.Length = 0 Then
            ShowExclamation("Bạn phải chọn tệp Dữ liệu kế toán đã được sao lưu.")
            Return False
        End If

        Dim objInfo As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
        If objInfo.CheckExistDatabase(txtDatabaseName.Text.Trim) Then
            ShowExclamation("Tên dữ liệu kế toán đã tồn tại. Vui lòng đặt tên dữ liệu kế toán khác.")
            Return False
        End If

        Return True
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            grdDetail.Focus()
            If ValidateDatabase() Then
                Dim objInfo As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
                ' With an empty grid (no backup loaded) nothing happens, no message is shown and
                ' the dialog stays open.
                If grdDetail.RowCount > 0 Then
                    ' The cast fails and lands in the Catch below if the grid is not bound to a
                    ' DataTable or column 2 cannot convert to Integer.
                    Dim r As DataRow = CType(grdDetail.Rows(0).DataBoundItem, DataRowView).Row
                    Dim dbName As String = txtDatabaseName.Text.Trim

                    ' Creating the Data folder first guarantees that the path handed to
                    ' RestoreDatabase exists.
                    If Not Directory.Exists(Application.StartupPath & "\Data") Then
                        Directory.CreateDirectory(Application.StartupPath & "\Data")
                    End If
                    Dim DataPath As String = Application.StartupPath & "\Data"

                    If objInfo.RestoreDatabase(dbName, txtFileName.Text.Trim, CType(r(2), Integer), DataPath) Then
                        ShowInfoMessage(My.Resources.RestoreSucsess)
                        ' Setting DialogResult on a modal form closes it and returns OK to the
                        ' caller.
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                    Else : ShowInfoMessage(My.Resources.RestoreFail)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any error is shown in full, and Finally resets the cursor on every path.
            ShowExclamation(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            With OpenFileDialog
                'KHOI TAO CAC THAM SO CAN THIET
                Dim sBackUpPath As String = Application.StartupPath & "\Backup"
                'NAP THONG TIN TU REGISTER
                sBackUpPath = GetSetting(Application.ProductName, "ASUCABackUp", "BackUpPath", sBackUpPath)
                'TAO MOI THU MUC CHUA BACKUP
                If Not Directory.Exists(sBackUpPath) Then
                    ' If the saved folder can't be created, the Backup path is used instead, but
                    ' that folder isn't created here.
                    Try : Directory.CreateDirectory(sBackUpPath)
                    Catch ex As Exception : sBackUpPath = Application.StartupPath & "\Backup"
                    End Try
                End If

                .InitialDirectory = sBackUpPath
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    'GAN DUONG DAN DO VAO TEXTBOX
                    txtFileName.Text = .FileName
                    ' Cancelling clears the text box, so a later OK fails validation on the
                    ' missing file.
                    If txtFileName.Text.Trim.Length > 0 Then
                        'Display
                        LoadBackUpFile()
                    End If
                Else : txtFileName.Text = ""
                End If
            End With
        Catch ex As Exception
            ShowExclamation(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the table read from the chosen backup to the grid; btnOK later reads row 0 of this
    ''' table.
    ''' </summary>
    Private Sub LoadBackUpFile()
        Dim objInfo As New BL.DatabaseManagement(m_ServerName, m_DBUser, m_DBPassword, m_WindowsAuthentication)
        Dim dt As DataTable = objInfo.LoadBackupFile(txtFileName.Text.Trim)
        grdDetail.DataSource = dt
    End Sub

End Class
