Namespace My

    ''' <summary>
    ''' The program's settings, read from the applicationSettings of App.exe.config; the attributes
    ''' give the same defaults.
    ''' Passwords are stored encoded with IniFileHelper.ShiftAsciiHalf.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public ReadOnly Property SearchContractNr() As Boolean
            Get
                Return CType(Me("SearchContractNr"), Boolean)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public ReadOnly Property WorkflowId() As Integer
            Get
                Return CType(Me("WorkflowId"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:5080/")> _
        Public ReadOnly Property ApiBaseUrl() As String
            Get
                Return CType(Me("ApiBaseUrl"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("importeur")> _
        Public ReadOnly Property Username() As String
            Get
                Return CType(Me("Username"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("÷åìëïí°±")> _
        Public ReadOnly Property Password() As String
            Get
                Return CType(Me("Password"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:5080/")> _
        Public ReadOnly Property ApiBaseUrl2() As String
            Get
                Return CType(Me("ApiBaseUrl2"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("importeur2")> _
        Public ReadOnly Property Username2() As String
            Get
                Return CType(Me("Username2"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("÷åìëïí°²")> _
        Public ReadOnly Property Password2() As String
            Get
                Return CType(Me("Password2"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
