Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The module's settings (Settings.settings). HTNGEndpoint is the channel manager's address
    ''' that every HTNG message is posted to; ServiceLogin and ServicePassword are the platform
    ''' user the module's classes sign in with when no user is logged in.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://connect-htng.ratetiger.com/HTNGConnector/HTNG2013BWs")>
        Public Property HTNGEndpoint() As String
            Get
                Return CType(Me("HTNGEndpoint"), String)
            End Get
            Set(ByVal value As String)
                Me("HTNGEndpoint") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("LORVAVEX")>
        Public Property ServiceLogin() As String
            Get
                Return CType(Me("ServiceLogin"), String)
            End Get
            Set(ByVal value As String)
                Me("ServiceLogin") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("XXXX")>
        Public Property ServicePassword() As String
            Get
                Return CType(Me("ServicePassword"), String)
            End Get
            Set(ByVal value As String)
                Me("ServicePassword") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.LORVAVEX.MINETRA.Satelites.eRevMaxCore.My.MySettings
            Get
                Return Global.LORVAVEX.MINETRA.Satelites.eRevMaxCore.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
