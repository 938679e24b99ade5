<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatabaseManagement
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatabaseManagement))
        Me.bsDatabaseList = New System.Windows.Forms.BindingSource(Me.components)
        Me.dsDatabase = New BELNOTEC.Database.UI.DataSetDatabase
        Me.mnuRestore = New System.Windows.Forms.ToolStripButton
        Me.mnuBackup = New System.Windows.Forms.ToolStripButton
        Me.mnuAttach = New System.Windows.Forms.ToolStripButton
        Me.mnuDetach = New System.Windows.Forms.ToolStripButton
        Me.mnuDelete = New System.Windows.Forms.ToolStripButton
        Me.mnuConvert = New System.Windows.Forms.ToolStripButton
        Me.mnuClose = New System.Windows.Forms.ToolStripButton
        Me.tbrMain = New System.Windows.Forms.ToolStrip
        Me.gdvDatabaseList = New System.Windows.Forms.DataGridView
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.bsDatabaseList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbrMain.SuspendLayout()
        CType(Me.gdvDatabaseList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'bsDatabaseList
        '
        Me.bsDatabaseList.DataMember = "DatabaseList"
        Me.bsDatabaseList.DataSource = Me.dsDatabase
        '
        'dsDatabase
        '
        Me.dsDatabase.DataSetName = "DataSetDatabase"
        Me.dsDatabase.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'mnuRestore
        '
        Me.mnuRestore.Image = CType(resources.GetObject("mnuRestore.Image"), System.Drawing.Image)
        Me.mnuRestore.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuRestore.Name = "mnuRestore"
        Me.mnuRestore.Size = New System.Drawing.Size(74, 22)
        Me.mnuRestore.Text = "Phục hồi"
        '
        'mnuBackup
        '
        Me.mnuBackup.Image = CType(resources.GetObject("mnuBackup.Image"), System.Drawing.Image)
        Me.mnuBackup.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuBackup.Name = "mnuBackup"
        Me.mnuBackup.Size = New System.Drawing.Size(66, 22)
        Me.mnuBackup.Text = "Sao lưu"
        '
        'mnuAttach
        '
        Me.mnuAttach.Image = CType(resources.GetObject("mnuAttach.Image"), System.Drawing.Image)
        Me.mnuAttach.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuAttach.Name = "mnuAttach"
        Me.mnuAttach.Size = New System.Drawing.Size(109, 22)
        Me.mnuAttach.Text = "Đăng ký dữ liệu"
        '
        'mnuDetach
        '
        Me.mnuDetach.Image = CType(resources.GetObject("mnuDetach.Image"), System.Drawing.Image)
        Me.mnuDetach.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuDetach.Name = "mnuDetach"
        Me.mnuDetach.Size = New System.Drawing.Size(98, 22)
        Me.mnuDetach.Text = "Gỡ bỏ dữ liệu"
        '
        'mnuDelete
        '
        Me.mnuDelete.Image = CType(resources.GetObject("mnuDelete.Image"), System.Drawing.Image)
        Me.mnuDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(86, 22)
        Me.mnuDelete.Text = "Xóa dữ liệu"
        '
        'mnuConvert
        '
        Me.mnuConvert.Image = CType(resources.GetObject("mnuConvert.Image"), System.Drawing.Image)
        Me.mnuConvert.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuConvert.Name = "mnuConvert"
        Me.mnuConvert.Size = New System.Drawing.Size(117, 22)
        Me.mnuConvert.Text = "Nâng cấp dữ liệu"
        '
        'mnuClose
        '
        Me.mnuClose.Image = CType(resources.GetObject("mnuClose.Image"), System.Drawing.Image)
        Me.mnuClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(56, 22)
        Me.mnuClose.Text = "Đóng"
        '
        'tbrMain
        '
        Me.tbrMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRestore, Me.mnuBackup, Me.mnuAttach, Me.mnuDetach, Me.mnuDelete, Me.mnuConvert, Me.mnuClose})
        Me.tbrMain.Location = New System.Drawing.Point(0, 0)
        Me.tbrMain.Name = "tbrMain"
        Me.tbrMain.Size = New System.Drawing.Size(859, 25)
        Me.tbrMain.TabIndex = 9
        '
        'gdvDatabaseList
        '
        Me.gdvDatabaseList.AllowUserToAddRows = False
        Me.gdvDatabaseList.AllowUserToDeleteRows = False
        Me.gdvDatabaseList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gdvDatabaseList.AutoGenerateColumns = False
        Me.gdvDatabaseList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gdvDatabaseList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gdvDatabaseList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        Me.gdvDatabaseList.DataSource = Me.bsDatabaseList
        Me.gdvDatabaseList.Location = New System.Drawing.Point(12, 28)
        Me.gdvDatabaseList.MultiSelect = False
        Me.gdvDatabaseList.Name = "gdvDatabaseList"
        Me.gdvDatabaseList.ReadOnly = True
        Me.gdvDatabaseList.Size = New System.Drawing.Size(835, 435)
        Me.gdvDatabaseList.TabIndex = 10
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "DatabaseName"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Tên dữ liệu"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "DatabasePath"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Đường dẫn"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'frmDatabaseManagement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(859, 475)
        Me.Controls.Add(Me.gdvDatabaseList)
        Me.Controls.Add(Me.tbrMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmDatabaseManagement"
        Me.Text = "Quản lý dữ liệu"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.bsDatabaseList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsDatabase, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbrMain.ResumeLayout(False)
        Me.tbrMain.PerformLayout()
        CType(Me.gdvDatabaseList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bsDatabaseList As System.Windows.Forms.BindingSource
    Friend WithEvents mnuRestore As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuBackup As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuAttach As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuDetach As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuConvert As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbrMain As System.Windows.Forms.ToolStrip
    Friend WithEvents gdvDatabaseList As System.Windows.Forms.DataGridView
    Friend WithEvents DatabaseNameDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DatabasePathDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dsDatabase As BELNOTEC.Database.UI.DataSetDatabase
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
