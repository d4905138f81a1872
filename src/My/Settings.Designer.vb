Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property nx_root() As String
            Get
                Return CType(Me("nx_root"), String)
            End Get
            Set(ByVal value As String)
                Me("nx_root") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property nx_bt_port() As String
            Get
                Return CType(Me("nx_bt_port"), String)
            End Get
            Set(ByVal value As String)
                Me("nx_bt_port") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("NONE")> _
        Public Property nx_ph_drive() As String
            Get
                Return CType(Me("nx_ph_drive"), String)
            End Get
            Set(ByVal value As String)
                Me("nx_ph_drive") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("No Proxy")> _
        Public Property nx_pr_port() As String
            Get
                Return CType(Me("nx_pr_port"), String)
            End Get
            Set(ByVal value As String)
                Me("nx_pr_port") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property nx_pr_addr() As String
            Get
                Return CType(Me("nx_pr_addr"), String)
            End Get
            Set(ByVal value As String)
                Me("nx_pr_addr") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property nx_pr_uid() As String
            Get
                Return CType(Me("nx_pr_uid"), String)
            End Get
            Set(ByVal value As String)
                Me("nx_pr_uid") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property nx_pr_pwd() As String
            Get
                Return CType(Me("nx_pr_pwd"), String)
            End Get
            Set(ByVal value As String)
                Me("nx_pr_pwd") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property nx_gap_day() As Integer
            Get
                Return CType(Me("nx_gap_day"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("nx_gap_day") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property nx_gap_hour() As Integer
            Get
                Return CType(Me("nx_gap_hour"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("nx_gap_hour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property nx_init() As Boolean
            Get
                Return CType(Me("nx_init"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("nx_init") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property nx_ph_update() As Boolean
            Get
                Return CType(Me("nx_ph_update"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("nx_ph_update") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property nx_validate() As Boolean
            Get
                Return CType(Me("nx_validate"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("nx_validate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property nx_bt_type() As Integer
            Get
                Return CType(Me("nx_bt_type"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("nx_bt_type") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property nx_pr_type() As Integer
            Get
                Return CType(Me("nx_pr_type"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("nx_pr_type") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.NetcastXpress.My.MySettings
            Get
                Return Global.NetcastXpress.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
