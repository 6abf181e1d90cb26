Option Strict On
Option Explicit On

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

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property UserMyconnectionstring() As String
            Get
                Return CType(Me("UserMyconnectionstring"), String)
            End Get
            Set(ByVal value As String)
                Me("UserMyconnectionstring") = value
            End Set
        End Property

        'The connection string that frmLogin and frmStatus_Load save as UserMyconnectionstring.
        Public ReadOnly Property autoMinderConnectionString() As String
            Get
                Return UserMyconnectionstring
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.autoMinder.Agent.My.MySettings
            Get
                Return Global.autoMinder.Agent.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
