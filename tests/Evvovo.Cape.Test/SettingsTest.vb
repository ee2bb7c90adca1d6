Imports System.Configuration
Imports System.IO
Imports Evvovo.Cape.Configuration

<Assembly: CapeXmlFileCompatibility>

''' <summary>
''' The provider on the class, not ApplicationSettingsBase's default, decides where both settings
''' are read and saved.
''' </summary>
<SettingsProvider(GetType(LibrarySettingsProvider))>
Public NotInheritable Class LibrarySettings
    Inherits ApplicationSettingsBase

    <ApplicationScopedSetting>
    Public ReadOnly Property Server As String
        Get
            ' The string index must equal the property name, because ApplicationSettingsBase looks
            ' up values by that name.
            Return CStr(Me("Server"))
        End Get
    End Property

    <UserScopedSetting>
    Public Property Folder As String
        Get
            Return CStr(Me("Folder"))
        End Get
        Set(value As String)
            Me("Folder") = value
        End Set
    End Property
End Class

<Collection("Runtime")>
Public Class SettingsTest

    <Fact>
    Public Sub LibrarySettingsComeFromTheOldFileThenFromTheSavedUserFile()
        ' Locates the old XML settings file for this test assembly, which the test writes itself
        ' so the fallback has something to read.
        Dim oldFile As String = CapeXmlFileSettingsPaths.GetSettingsProviderPaths(GetType(SettingsTest).Assembly).LocalUserSettingsPath
        Directory.CreateDirectory(Path.GetDirectoryName(oldFile))
        ' Writes the old format, with a user item Folder holding "old-folder".
        File.WriteAllText(oldFile, "<settings><user><item name=""Folder"">old-folder</item></user></settings>")
        Try
            ' Fallback is expected while the old file exists and nothing has been saved in the new
            ' way.
            Assert.True(LibrarySettingsProvider.RequiresXmlFallback(GetType(SettingsTest).Assembly))
            Dim settings As New LibrarySettings()
            ' The application-scoped Server is expected to come from the configuration file, not
            ' the old XML file.
            Assert.Equal("from-config", settings.Server)
            Assert.Equal("old-folder", settings.Folder)
            settings.Folder = "new-folder"
            settings.Save()
            ' After Save the saved user settings take over, so the fallback is no longer required.
            Assert.False(LibrarySettingsProvider.RequiresXmlFallback(GetType(SettingsTest).Assembly))
            ' A fresh instance reads the saved value, which shows Save persisted it and did not
            ' just keep it in memory.
            Assert.Equal("new-folder", New LibrarySettings().Folder)
        Finally
            ' Deleting both the old folder and the roaming folder lets the next run start again
            ' from the fallback state.
            Directory.Delete(Path.GetDirectoryName(oldFile), True)
            Dim roaming As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CAPE.NET\Config")
            If Directory.Exists(roaming) Then Directory.Delete(roaming, True)
        End Try
    End Sub
End Class

Public Class TestRegistrySettingsProvider
    Inherits RegistrySettingsProvider

    Protected Overrides ReadOnly Property RegistrySubKey As String
        Get
            ' The test writes and deletes this same subkey under both HKLM and HKCU.
            Return "Software\EvvovoCapeTest"
        End Get
    End Property
End Class

<SettingsProvider(GetType(TestRegistrySettingsProvider))>
Public NotInheritable Class RegistrySettings
    Inherits ApplicationSettingsBase

    ''' <summary>
    ''' The default applies while the registry holds no value for this setting.
    ''' </summary>
    <ApplicationScopedSetting, DefaultSettingValue("none")>
    Public ReadOnly Property ServerX64 As String
        Get
            Return CStr(Me("ServerX64"))
        End Get
    End Property

    <UserScopedSetting, DefaultSettingValue("unset")>
    Public Property Folder As String
        Get
            Return CStr(Me("Folder"))
        End Get
        Set(value As String)
            Me("Folder") = value
        End Set
    End Property
End Class

Public Class RegistrySettingsTest

    <Fact>
    Public Sub SettingsAreReadFromAndSavedToTheRegistry()
        Try
            Dim fresh As New RegistrySettings()
            ' Both properties show their defaults before the test has written anything to the
            ' registry.
            Assert.Equal("none", fresh.ServerX64)
            Assert.Equal("unset", fresh.Folder)

            ' The 64-bit view is opened explicitly, so the key lands in the 64-bit hive even if
            ' the test runs as a 32-bit process.
            Using hkLM = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64),
                  key = hkLM.CreateSubKey("Software\EvvovoCapeTest")
                ' The value is named "Server", yet the test expects the ServerX64 property to read
                ' it from the 64-bit view.
                key.SetValue("Server", "machine-server")
            End Using
            Dim settings As New RegistrySettings()
            Assert.Equal("machine-server", settings.ServerX64)
            settings.Folder = "/data"
            ' The user-scoped setting is expected under HKCU, as the read of the key below
            ' confirms.
            settings.Save()
            Assert.Equal("/data", New RegistrySettings().Folder)
            Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\EvvovoCapeTest")
                Assert.Equal("/data", key.GetValue("Folder"))
            End Using
            ' Saving Nothing reads back as an empty string, not the "unset" default.
            settings.Folder = Nothing
            settings.Save()
            Assert.Equal("", New RegistrySettings().Folder)
        Finally
            ' The False argument skips the exception when the key is absent, so cleanup works even
            ' if the test failed early.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\EvvovoCapeTest", False)
            Using hkLM = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                hkLM.DeleteSubKeyTree("Software\EvvovoCapeTest", False)
            End Using
        End Try
    End Sub
End Class
