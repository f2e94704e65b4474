Option Strict On
Option Explicit On

'Hand-written in the form that the settings designer generates from Settings.settings.

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DebugLevel() As String
            Get
                Return CType(Me("DebugLevel"), String)
            End Get
            Set(ByVal value As String)
                Me("DebugLevel") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ClearLogFile() As Boolean
            Get
                Return CType(Me("ClearLogFile"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ClearLogFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Key() As String
            Get
                Return CType(Me("Key"), String)
            End Get
            Set(ByVal value As String)
                Me("Key") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DefBoilerplateTopicID() As String
            Get
                Return CType(Me("DefBoilerplateTopicID"), String)
            End Get
            Set(ByVal value As String)
                Me("DefBoilerplateTopicID") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DefIDColumn() As String
            Get
                Return CType(Me("DefIDColumn"), String)
            End Get
            Set(ByVal value As String)
                Me("DefIDColumn") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DefImportTable() As String
            Get
                Return CType(Me("DefImportTable"), String)
            End Get
            Set(ByVal value As String)
                Me("DefImportTable") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DefObjectMappingTable() As String
            Get
                Return CType(Me("DefObjectMappingTable"), String)
            End Get
            Set(ByVal value As String)
                Me("DefObjectMappingTable") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DefSource() As String
            Get
                Return CType(Me("DefSource"), String)
            End Get
            Set(ByVal value As String)
                Me("DefSource") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DefSourceDirectory() As String
            Get
                Return CType(Me("DefSourceDirectory"), String)
            End Get
            Set(ByVal value As String)
                Me("DefSourceDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DefSourceType() As String
            Get
                Return CType(Me("DefSourceType"), String)
            End Get
            Set(ByVal value As String)
                Me("DefSourceType") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.aitextraspi_dataimport.My.MySettings
            Get
                Return Global.aitextraspi_dataimport.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
