Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("13"), Global.System.Configuration.SettingsDescriptionAttribute("Upload Month")> _
        Public Property stMonth() As Byte
            Get
                Return CType(Me("stMonth"),Byte)
            End Get
            Set(ByVal value As Byte)
                Me("stMonth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None"), Global.System.Configuration.SettingsDescriptionAttribute("Upload Directory 1")> _
        Public Property stDir1() As String
            Get
                Return CType(Me("stDir1"),String)
            End Get
            Set(ByVal value As String)
                Me("stDir1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None"), Global.System.Configuration.SettingsDescriptionAttribute("Upload Directory 3")> _
        Public Property stDir3() As String
            Get
                Return CType(Me("stDir3"),String)
            End Get
            Set(ByVal value As String)
                Me("stDir3") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None"), Global.System.Configuration.SettingsDescriptionAttribute("Upload Directory 4")> _
        Public Property stDir4() As String
            Get
                Return CType(Me("stDir4"),String)
            End Get
            Set(ByVal value As String)
                Me("stDir4") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None"), Global.System.Configuration.SettingsDescriptionAttribute("Upload Directory 5")> _
        Public Property stDir5() As String
            Get
                Return CType(Me("stDir5"),String)
            End Get
            Set(ByVal value As String)
                Me("stDir5") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Upload Archive Previous Imports")> _
        Public Property stCBArch() As Boolean
            Get
                Return CType(Me("stCBArch"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBArch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Upload Pause When Replication is Running")> _
        Public Property stCBRepl() As Boolean
            Get
                Return CType(Me("stCBRepl"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBRepl") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Upload to Warehouse")> _
        Public Property stCBUpload() As Boolean
            Get
                Return CType(Me("stCBUpload"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBUpload") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Upload Lock Transactions")> _
        Public Property stCBLock() As Boolean
            Get
                Return CType(Me("stCBLock"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBLock") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Upload Overwrite Existing Data")> _
        Public Property stCBOver() As Boolean
            Get
                Return CType(Me("stCBOver"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBOver") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Upload Older Data")> _
        Public Property stCBOlder() As Boolean
            Get
                Return CType(Me("stCBOlder"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBOlder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1"), Global.System.Configuration.SettingsDescriptionAttribute("Max Simultanious Uploads")> _
        Public Property stSimUpload() As Decimal
            Get
                Return CType(Me("stSimUpload"),Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("stSimUpload") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("30"), Global.System.Configuration.SettingsDescriptionAttribute("Max Upload/Archive Timeout Limit")> _
        Public Property stTimeOut() As Decimal
            Get
                Return CType(Me("stTimeOut"),Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("stTimeOut") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Update Compact DB")> _
        Public Property stCBCompact() As Boolean
            Get
                Return CType(Me("stCBCompact"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBCompact") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Update Fix Addresses")> _
        Public Property stCBFixAdd() As Boolean
            Get
                Return CType(Me("stCBFixAdd"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBFixAdd") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None"), Global.System.Configuration.SettingsDescriptionAttribute("Upload Directory 2")> _
        Public Property stDir2() As String
            Get
                Return CType(Me("stDir2"),String)
            End Get
            Set(ByVal value As String)
                Me("stDir2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Update Rename DB")> _
        Public Property stCBDBRen() As Boolean
            Get
                Return CType(Me("stCBDBRen"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBDBRen") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1901"), Global.System.Configuration.SettingsDescriptionAttribute("Upload Year")> _
        Public Property stYear() As String
            Get
                Return CType(Me("stYear"),String)
            End Get
            Set(ByVal value As String)
                Me("stYear") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Warehouse Server Name")> _
        Public Property stlServer() As String
            Get
                Return CType(Me("stlServer"),String)
            End Get
            Set(ByVal value As String)
                Me("stlServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Warehouse Database Name")> _
        Public Property stlDB() As String
            Get
                Return CType(Me("stlDB"),String)
            End Get
            Set(ByVal value As String)
                Me("stlDB") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("Archive Database Name")> _
        Public Property stlDBArch() As String
            Get
                Return CType(Me("stlDBArch"),String)
            End Get
            Set(ByVal value As String)
                Me("stlDBArch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property stlArch() As Boolean
            Get
                Return CType(Me("stlArch"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stlArch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("SQL Server Authentication")> _
        Public Property stlSQL() As Boolean
            Get
                Return CType(Me("stlSQL"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stlSQL") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SettingsDescriptionAttribute("SQL Username")> _
        Public Property stlSQLUser() As String
            Get
                Return CType(Me("stlSQLUser"),String)
            End Get
            Set(ByVal value As String)
                Me("stlSQLUser") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False"), Global.System.Configuration.SettingsDescriptionAttribute("Send Mail when Upload or Repair Fails")> _
        Public Property stCBFMail() As Boolean
            Get
                Return CType(Me("stCBFMail"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBFMail") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False"), Global.System.Configuration.SettingsDescriptionAttribute("Mail Errors and Omissions Report")> _
        Public Property stCBEO() As Boolean
            Get
                Return CType(Me("stCBEO"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("stCBEO") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1"), Global.System.Configuration.SettingsDescriptionAttribute("SMTP Server for the watcher mails")> _
        Public ReadOnly Property stSMTP() As String
            Get
                Return CType(Me("stSMTP"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SMTP_PASSWORD"), Global.System.Configuration.SettingsDescriptionAttribute("Password of the SMTP account for the watcher mails")> _
        Public ReadOnly Property stSMTPPass() As String
            Get
                Return CType(Me("stSMTPPass"),String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.CaltaTra.My.MySettings
            Get
                Return Global.CaltaTra.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
