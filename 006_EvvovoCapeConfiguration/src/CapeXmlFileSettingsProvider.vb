Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml

''' <summary>
''' Where the pre-4.0 XML settings file of an assembly lies: in the same per-user folder as the
''' newer per-user config files, under its own file name.
''' </summary>
Public NotInheritable Class CapeXmlFileSettingsPaths

    Private Sub New(localUserSettingsPath As String)
        Me.LocalUserSettingsPath = localUserSettingsPath
    End Sub

    Public ReadOnly Property LocalUserSettingsPath As String

    Public Shared Function GetSettingsProviderPaths(settingsAssembly As Assembly) As CapeXmlFileSettingsPaths
        If settingsAssembly Is Nothing Then
            Throw New ArgumentNullException(NameOf(settingsAssembly))
        End If

        Return New CapeXmlFileSettingsPaths(Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "CAPE.NET", "Config", Path.GetFileName(settingsAssembly.Location) & ".xml"))
    End Function
End Class

''' <summary>
''' Reads user settings from the pre-4.0 XML settings file
''' (&lt;settings&gt;&lt;user&gt;&lt;item name="..."&gt;value&lt;/item&gt;&lt;/user&gt;&lt;/settings&gt;).
''' LibrarySettingsProvider falls back to it until it has written the new per-user file, so it
''' only reads.
''' </summary>
Public Class CapeXmlFileSettingsProvider
    Inherits SettingsProvider

    Public Overrides Property ApplicationName() As String
        Get
            Return Assembly.GetExecutingAssembly().GetName().Name
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' A setting that the file holds comes back with its serialized value; any other has no value
    ''' (PropertyValue Nothing).
    ''' </summary>
    Public Overrides Function GetPropertyValues(context As SettingsContext, collection As SettingsPropertyCollection) As SettingsPropertyValueCollection
        Dim settingsAssembly As Assembly = DirectCast(context("SettingsClassType"), Type).Assembly
        Dim fileName As String = CapeXmlFileSettingsPaths.GetSettingsProviderPaths(settingsAssembly).LocalUserSettingsPath
        Dim document As New XmlDocument()
        If File.Exists(fileName) Then
            document.Load(fileName)
        End If

        Dim values As New SettingsPropertyValueCollection()
        For Each prop As SettingsProperty In collection
            Dim value As New SettingsPropertyValue(prop)
            Dim node As XmlNode = document.SelectSingleNode(String.Format(CultureInfo.InvariantCulture, "/settings/user/item[@name='{0}']", prop.Name))
            If node IsNot Nothing Then
                value.SerializedValue = node.InnerText
            Else
                value.PropertyValue = Nothing
            End If
            value.IsDirty = False
            values.Add(value)
        Next
        Return values
    End Function

    Public Overrides Sub SetPropertyValues(context As SettingsContext, collection As SettingsPropertyValueCollection)
        Throw New NotSupportedException("The pre-4.0 settings file is only read.")
    End Sub
End Class
