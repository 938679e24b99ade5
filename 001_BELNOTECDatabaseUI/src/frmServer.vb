Imports BELNOTEC.Database.BL
Imports System.Data

Public Class frmServer
#Region "Event handlers"
    ''' <summary>
    ''' Close the form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            CommonFunction.ShowExclamation(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Connect to the specified sql server and return to the 
    ''' main form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Dim dbmgr As BL.DatabaseManagement = New BL.DatabaseManagement(Me.cboServer.Text.Trim, _
                                    Me.txtUserName.Text.Trim, Me.txtDBPassword.Text.Trim, Me.chkLoginMode.Checked)

            dbmgr.ConnectServer()
            ' The server name is saved only after ConnectServer returns without throwing, so a
            ' failed connection never replaces the remembered value. Load reads the same section
            ' and key, so change both together.
            SaveSetting(Application.ProductName, "ServerName", "ServerName", Me.cboServer.Text)
            ' Setting DialogResult closes a modal dialog and returns OK to the caller.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            ' None keeps the dialog open after a failure so the user can correct the server name.
            Me.DialogResult = Windows.Forms.DialogResult.None
            CommonFunction.ShowExclamation(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' List all server at dropdown event of the combobox
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cboServer_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServer.DropDown
        Try
            ' The server list is fetched only on the first drop-down. If the search finds no
            ' servers, the list stays empty and the next drop-down searches again.
            If Me.cboServer.Items.Count = 0 Then
                Dim dbmgr As BL.DatabaseManagement = New BL.DatabaseManagement

                Dim dt As DataTable = dbmgr.ListServer(False)
                With Me.cboServer
                    .Items.Clear()
                    For Each dr As DataRow In dt.Rows
                        ' Only the first column of each row is added to the list.
                        .Items.Add(dr.Item(0))
                    Next
                End With
            End If
        Catch ex As Exception
            CommonFunction.ShowExclamation(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Enable or disable authentication mode
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkLoginMode_CheckedChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)
        Try
            If Me.chkLoginMode.Checked Then
                Me.txtUserName.Enabled = False
                Me.txtDBPassword.Enabled = False
            Else
                Me.txtDBPassword.Enabled = True
                Me.txtUserName.Enabled = True
            End If
        Catch ex As Exception
            CommonFunction.ShowExclamation(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' If the form loads, restore the saved server name or
    ''' default to the instance on this computer.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmServer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        Try
            cboServer.Text = GetSetting(Application.ProductName, _
            "ServerName", "ServerName", "")
            ' An empty or blank saved value falls back to the BELNOTEC instance, for example
            ' "PC01\BELNOTEC".
            If cboServer.Text.Trim.Length = 0 Then
                If My.Computer.Name.Length > 0 Then
                    cboServer.Text = My.Computer.Name + "\BELNOTEC"
                Else
                    cboServer.Text = ".\BELNOTEC"
                End If
            End If
        Catch ex As Exception
            CommonFunction.ShowExclamation(ex.ToString)
        End Try
    End Sub
#End Region
End Class
