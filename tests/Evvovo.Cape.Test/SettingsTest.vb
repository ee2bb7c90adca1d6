Imports System.Configuration
Imports System.IO
Imports Evvovo.Cape.Configuration

<Assembly: CapeXmlFileCompatibility>

<SettingsProvider(GetType(LibrarySettingsProvider))>
Public NotInheritable Class LibrarySettings
    Inherits ApplicationSettingsBase

    <ApplicationScopedSetting>
    Public ReadOnly Property Server As String
        Get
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
        Dim oldFile As String = CapeXmlFileSettingsPaths.GetSettingsProviderPaths(GetType(SettingsTest).Assembly).LocalUserSettingsPath
        Directory.CreateDirectory(Path.GetDirectoryName(oldFile))
        File.WriteAllText(oldFile, "<settings><user><item name=""Folder"">old-folder</item></user></settings>")
        Try
            Assert.True(LibrarySettingsProvider.RequiresXmlFallback(GetType(SettingsTest).Assembly))
            Dim settings As New LibrarySettings()
            Assert.Equal("from-config", settings.Server)
            Assert.Equal("old-folder", settings.Folder)
            settings.Folder = "new-folder"
            settings.Save()
            Assert.False(LibrarySettingsProvider.RequiresXmlFallback(GetType(SettingsTest).Assembly))
            Assert.Equal("new-folder", New LibrarySettings().Folder)
        Finally
            Directory.Delete(Path.GetDirectoryName(oldFile), True)
            Dim roaming As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CAPE.NET\Config")
            If Directory.Exists(roaming) Then Directory.Delete(roaming, True)
        End Try
    End Sub
End Class
