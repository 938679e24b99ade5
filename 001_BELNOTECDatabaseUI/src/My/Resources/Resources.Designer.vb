Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BELNOTEC.Database.UI.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Attach database successful!.
        '''</summary>
        Friend ReadOnly Property AttachSuccess() As String
            Get
                Return ResourceManager.GetString("AttachSuccess", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Backup database successful!.
        '''</summary>
        Friend ReadOnly Property BackupSucsess() As String
            Get
                Return ResourceManager.GetString("BackupSucsess", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cancel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bạn phải chọn {0} trên cây thư mục hoặc danh sách cơ sở dữ liệu sẽ bị xóa! Bạn có chắc muốn xóa ...?.
        '''</summary>
        Friend ReadOnly Property DeleteDatabaseQuestion() As String
            Get
                Return ResourceManager.GetString("DeleteDatabaseQuestion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete is completed!.
        '''</summary>
        Friend ReadOnly Property DeleteSuccess() As String
            Get
                Return ResourceManager.GetString("DeleteSuccess", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bạn phải chọn {0} trên cây thư mục hoặc danh sách cơ sở dữ liệu sẽ bị đóng, và không  cho phép truy cập! Bạn có chắc muốn xóa ...?.
        '''</summary>
        Friend ReadOnly Property DetachDatabaseQuestion() As String
            Get
                Return ResourceManager.GetString("DetachDatabaseQuestion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Detach database completed!.
        '''</summary>
        Friend ReadOnly Property DetachSuccess() As String
            Get
                Return ResourceManager.GetString("DetachSuccess", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Thư mục backup không tồn tại!.
        '''</summary>
        Friend ReadOnly Property FolderNotExists() As String
            Get
                Return ResourceManager.GetString("FolderNotExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File backup không hợp lệ!.
        '''</summary>
        Friend ReadOnly Property InvalidBackupFile() As String
            Get
                Return ResourceManager.GetString("InvalidBackupFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Thông tin chi tiết...&gt;&gt;.
        '''</summary>
        Friend ReadOnly Property MoreInfo() As String
            Get
                Return ResourceManager.GetString("MoreInfo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bạn phải chọn file backup!.
        '''</summary>
        Friend ReadOnly Property MustSelectFile() As String
            Get
                Return ResourceManager.GetString("MustSelectFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property OK16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OK16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Phục hồi không thành công!.
        '''</summary>
        Friend ReadOnly Property RestoreFail() As String
            Get
                Return ResourceManager.GetString("RestoreFail", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Phục hồi dữ liệu thành công!.
        '''</summary>
        Friend ReadOnly Property RestoreSucsess() As String
            Get
                Return ResourceManager.GetString("RestoreSucsess", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Số lượng dòng: {0}.
        '''</summary>
        Friend ReadOnly Property RowCount() As String
            Get
                Return ResourceManager.GetString("RowCount", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Runscript is completed!.
        '''</summary>
        Friend ReadOnly Property RunscriptSucess() As String
            Get
                Return ResourceManager.GetString("RunscriptSucess", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chọn thư mục backup dữ liệu.
        '''</summary>
        Friend ReadOnly Property SelectBackupFolder() As String
            Get
                Return ResourceManager.GetString("SelectBackupFolder", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
