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

        ''' <summary>
        ''' The licence key that the Document Manager wants from its caller; it ships empty.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property DocumentManagerLicenseKey() As String
            Get
                Return CType(Me("DocumentManagerLicenseKey"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Evvovo.Cape.SolidWorks.DocumentManager.My.MySettings
            Get
                Return Global.Evvovo.Cape.SolidWorks.DocumentManager.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
