Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The settings of the importer, read by LibrarySettingsProvider from its .dll.config; the user
    ''' settings are saved per user.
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

        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property ArticleDirectory() As String
            Get
                Return CType(Me("ArticleDirectory"), String)
            End Get
            Set(value As String)
                Me("ArticleDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("%TEMP%\Bxf")>
        Public Property ImportDirectory() As String
            Get
                Return CType(Me("ImportDirectory"), String)
            End Get
            Set(value As String)
                Me("ImportDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property ImportVisible() As Boolean
            Get
                Return CType(Me("ImportVisible"), Boolean)
            End Get
            Set(value As Boolean)
                Me("ImportVisible") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("%TEMP%\Bxf\Articles")>
        Public ReadOnly Property DefaultArticleDirectory() As String
            Get
                Return CType(Me("DefaultArticleDirectory"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("6")>
        Public ReadOnly Property CompareRoundingDigits() As Integer
            Get
                Return CType(Me("CompareRoundingDigits"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public ReadOnly Property MergeMachinings() As Boolean
            Get
                Return CType(Me("MergeMachinings"), Boolean)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.My.MySettings
            Get
                Return Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
