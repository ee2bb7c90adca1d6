Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The settings of this library, read by LibrarySettingsProvider from its .dll.config.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.Configuration.SettingsProvider(GetType(Global.Evvovo.Cape.Configuration.LibrarySettingsProvider))>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public ReadOnly Property DisableApplicationStartLogging() As Boolean
            Get
                Return CType(Me("DisableApplicationStartLogging"), Boolean)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("localhost")>
        Public ReadOnly Property MailHost() As String
            Get
                Return CType(Me("MailHost"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("noreply@localhost")>
        Public ReadOnly Property MailNoReplyAddress() As String
            Get
                Return CType(Me("MailNoReplyAddress"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("CAPE")>
        Public ReadOnly Property MailNoReplyTitle() As String
            Get
                Return CType(Me("MailNoReplyTitle"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Evvovo.Cape.My.MySettings
            Get
                Return Global.Evvovo.Cape.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
