Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Specifies from where the configuration files are read.
''' </summary>
''' <remarks>
''' The location of the User's specific configuration file has changed from version 3 to 4.
''' To maintain backwards compatibility, this class reads settings from the previous locations, if they exist.
''' This way settings from previous versions are not lost.
''' </remarks>
Public Class LibrarySettingsProvider
    Inherits SettingsProvider

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The name passed in is ignored. The provider always registers under its own type name,
    ''' LibrarySettingsProvider.
    ''' </summary>
    Public Overrides Sub Initialize(name As String, config As NameValueCollection)
        MyBase.Initialize(Me.[GetType]().Name, config)
    End Sub

    ''' <summary>
    ''' Always the name of this library's assembly, not the application's. Assigned values are
    ''' discarded.
    ''' </summary>
    Public Overrides Property ApplicationName() As String
        Get
            Return Assembly.GetExecutingAssembly().GetName().Name
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Application-scoped values come from the applicationSettings section and user-scoped
    ''' values from userSettings. Both are looked up by the group name in the context. While the
    ''' XML fallback applies, all user-scoped values come from the older file store instead and
    ''' are appended after the others.
    ''' </summary>
    Public Overrides Function GetPropertyValues(context As SettingsContext, collection As SettingsPropertyCollection) As SettingsPropertyValueCollection

        Dim config As System.Configuration.Configuration = LoadConfiguration(context)
        Dim groupName As String = DirectCast(context("GroupName"), String)

        ' Check whether application settings are present
        Dim appSettingsGroup As ConfigurationSectionGroup = config.SectionGroups("applicationSettings")
        Dim appSettingsSection As ClientSettingsSection = Nothing
        If appSettingsGroup IsNot Nothing Then
            ' Sections returns Nothing when the group has no section by that name.
            appSettingsSection = DirectCast(appSettingsGroup.Sections(groupName), ClientSettingsSection)
        End If

        ' Check whether user settings are present
        Dim userSettingsGroup As ConfigurationSectionGroup = config.SectionGroups("userSettings")
        Dim userSettingsSection As ClientSettingsSection = Nothing
        If userSettingsGroup IsNot Nothing Then
            userSettingsSection = DirectCast(userSettingsGroup.Sections(groupName), ClientSettingsSection)
        End If

        ' Check if we need to fall back to the pre-4.0 xml-file-based settings for any user settings.
        Dim needsToFallbackToPre4Settings As Boolean = RequiresXmlFallback(context)

        Dim settingsForXmlProvider As New SettingsPropertyCollection()
        Dim values As New SettingsPropertyValueCollection()
        For Each prop As SettingsProperty In collection

            ' Create new collection of values
            Dim value As New SettingsPropertyValue(prop)

            ' Determine where the setting is stored
            Dim setting As SettingElement = Nothing
            If IsUserSetting(prop) Then

                ' Skipped here and not added to values. The second loop below adds them, so no
                ' property is returned twice.
                If needsToFallbackToPre4Settings Then
                    settingsForXmlProvider.Add(prop)
                    Continue For
                End If

                ' First look in the user settings
                If userSettingsSection IsNot Nothing Then
                    setting = userSettingsSection.Settings.Get(prop.Name)
                End If
            ElseIf appSettingsSection IsNot Nothing Then
                setting = appSettingsSection.Settings.Get(prop.Name)
            End If

            ' If there is no setting, there's nothing to do.
            If setting IsNot Nothing Then
                ' With no stored element the value is left unset, so the property's default
                ' value applies.
                SetValue(prop, setting, value)
            End If

            ' Every requested property gets an entry, even when nothing was stored for it.
            values.Add(value)
        Next

        ' Check if we need to fall back to the pre-4.0 xml-file-based settings for any user settings.
        If needsToFallbackToPre4Settings AndAlso settingsForXmlProvider.Count > 0 Then

            Dim oldXmlValues As SettingsPropertyValueCollection
            Dim oldXmlFileProvider As New CapeXmlFileSettingsProvider()
            oldXmlValues = oldXmlFileProvider.GetPropertyValues(context, settingsForXmlProvider)
            ' Values found in the old store are marked dirty so the next SetPropertyValues
            ' copies them into the new user file. That first save creates the file that ends
            ' the fallback.
            For Each value As SettingsPropertyValue In oldXmlValues

                ' XmlFileSettingsProvider will return new instances of SettingsPropertyValues with the default value set.
                ' If we got the default value back, which means it wasn't persisted in the previous version,
                ' then don't write it out.
                If value.PropertyValue IsNot Nothing Then

                    ' When using an old value for the first time, write it back to the new config.
                    value.IsDirty = True
                Else

                    ' If the value is still the default value, skip saving it to the new config.
                    Dim oldSetting As SettingElement = userSettingsSection?.Settings.[Get](value.Name)
                    If oldSetting IsNot Nothing Then SetValue(value.Property, oldSetting, value)
                    ' After SetValue the value must not count as changed, or SetPropertyValues
                    ' would write it out.
                    value.IsDirty = False
                End If
                values.Add(value)
            Next
        End If

        Return values
    End Function

    ''' <summary>
    ''' Only changed user-scoped values are written. Changed application-scoped values are
    ''' skipped without error. All changes from one call are saved together at the end.
    ''' </summary>
    Public Overrides Sub SetPropertyValues(context As SettingsContext, collection As SettingsPropertyValueCollection)

        Dim config As System.Configuration.Configuration = LoadConfiguration(context)
        Dim groupName As String = DirectCast(context("GroupName"), String)

        'Check whether user settings are present
        Dim userSettingsGroup As ConfigurationSectionGroup = config.SectionGroups("userSettings")
        Dim userSettingsSection As ClientSettingsSection = Nothing
        If userSettingsGroup IsNot Nothing Then
            userSettingsSection = DirectCast(userSettingsGroup.Sections(groupName), ClientSettingsSection)
        End If

        For Each value As SettingsPropertyValue In collection

            If Not value.IsDirty OrElse Not IsUserSetting(value.Property) Then

                'There is no need to save settings that have not been changed
                Continue For
            End If

            If userSettingsSection Is Nothing Then

                'A user setting was changed, but there were no user settings being stored
                Throw New ConfigurationErrorsException("Found user settings. But no userSettings configuration section was found. Check your application config.")
            End If

            Dim setting As SettingElement = userSettingsSection.Settings.[Get](value.Name)
            Dim settingValueXml As XmlDocument

            ' A new element takes its serialization mode from the property and starts in a
            ' fresh document, since there is no existing ValueXml to take an owner document
            ' from.
            If setting Is Nothing Then

                'There is no existing setting yet in the configuration file, create it
                setting = New SettingElement(value.Name, value.Property.SerializeAs)
                userSettingsSection.Settings.Add(setting)
                settingValueXml = New XmlDocument()
            Else
                ' Reusing the existing owner document keeps the new value element in the same
                ' document as the element it replaces.
                settingValueXml = setting.Value.ValueXml.OwnerDocument
            End If

            'Serialize the setting for saving
            Select Case value.Property.SerializeAs

                Case SettingsSerializeAs.String
                    Dim av As XmlElement = settingValueXml.CreateElement("value")
                    ' Invariant culture keeps the stored text independent of the current
                    ' culture.
                    av.InnerText = Convert.ToString(value.SerializedValue, CultureInfo.InvariantCulture)

                    setting.Value.ValueXml = av
                    Exit Select

                Case SettingsSerializeAs.Xml
                    ' SerializedValue must hold the XML text as a String. The DirectCast
                    ' throws for any other type.
                    Using writer As New StringReader(DirectCast(value.SerializedValue, String))
                        Using reader As XmlReader = XmlReader.Create(writer)

                            ' Skips any declaration, comments and whitespace so ReadNode reads
                            ' the root element of the value.
                            reader.MoveToContent()
                            Dim eValue As XmlNode = settingValueXml.ReadNode(reader)
                            Dim av As XmlElement = settingValueXml.CreateElement("value")
                            av.AppendChild(eValue)

                            setting.Value.ValueXml = av
                            ' Leaving the Select from inside the Using blocks still disposes
                            ' the reader and the StringReader.
                            Exit Select
                        End Using
                    End Using

                Case Else
                    ' This throws before config.Save runs, so nothing from this call is
                    ' written, including values handled earlier in the loop.
                    Throw New ConfigurationErrorsException("Can only save settings as XML or String.")
            End Select
        Next

        ' Modified mode writes only what changed. Because the configuration was opened at the
        ' roaming user level, the changes go to the roaming user file.
        config.Save(ConfigurationSaveMode.Modified)
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Xml values are deserialized here from the first child element of ValueXml and marked
    ''' clean. Other modes only set SerializedValue, leaving deserialization to
    ''' SettingsPropertyValue when the value is read.
    ''' </summary>
    Private Shared Sub SetValue(setting As SettingsProperty, settingElement As SettingElement, value As SettingsPropertyValue)

        If setting.SerializeAs = SettingsSerializeAs.Xml Then

            ' Use the ValueXml to deserialize the value.
            Dim xs As New XmlSerializer(setting.PropertyType)
            Dim firstChild As XmlNode = GetFirstChildElement(settingElement.Value.ValueXml)
            If firstChild Is Nothing Then
                Return
            End If
            Using nr As New XmlNodeReader(firstChild)
                value.PropertyValue = xs.Deserialize(nr)
                value.IsDirty = False
            End Using
        Else
            value.SerializedValue = settingElement.Value.ValueXml.InnerText
        End If
    End Sub

    ''' <summary>
    ''' Skips whitespace, text and comment nodes. Returns Nothing when the value holds no
    ''' element.
    ''' </summary>
    Private Shared Function GetFirstChildElement(valueXml As XmlNode) As XmlNode

        For Each childNode As XmlNode In valueXml.ChildNodes

            'Return the first XmlElement in the value Xml element
            If childNode.NodeType = XmlNodeType.Element Then

                Return childNode
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Determines if we should be storing this setting as user scoped
    ''' </summary>
    Private Shared Function IsUserSetting(setting As SettingsProperty) As Boolean

        ' Anything without UserScopedSettingAttribute is handled as application-scoped,
        ' including properties with no scope attribute at all.
        Return setting.Attributes.Item(GetType(UserScopedSettingAttribute)) IsNot Nothing
    End Function

    Private Shared Function GetContextAssembly(context As SettingsContext) As Assembly

        ' The context must carry the settings class Type under this key. Its assembly decides
        ' which config files are used.
        Return DirectCast(context("SettingsClassType"), Type).Assembly
    End Function

    ''' <summary>
    ''' Example: file name Tool.dll.config with roaming set gives
    ''' ApplicationData\CAPE.NET\Config\Tool.dll.config. Without roaming it gives the same path
    ''' under LocalApplicationData.
    ''' </summary>
    Private Shared Function GetUserSettingsPath(settingsFileName As String, roaming As Boolean) As String

        Dim environmentFolder As Environment.SpecialFolder = If(
            roaming, Environment.SpecialFolder.ApplicationData, Environment.SpecialFolder.LocalApplicationData)
        Return Path.Combine(Environment.GetFolderPath(environmentFolder),
                            "CAPE.NET\Config",
                            settingsFileName)
    End Function

    Public Shared Function GetConfigFileName(settingsAssembly As Assembly) As String

        If settingsAssembly Is Nothing Then
            Throw New ArgumentNullException(NameOf(settingsAssembly))
        End If

        ' Example: an assembly at C:\Apps\Tool.dll gives C:\Apps\Tool.dll.config, so each
        ' settings assembly has its own config file beside it.
        Return String.Concat(settingsAssembly.Location, ".config")
    End Function

    Private Shared Function LoadConfiguration(context As SettingsContext) As System.Configuration.Configuration

        Dim exeConfigFileName As String = GetConfigFileName(GetContextAssembly(context))
        Dim exeConfigFileNameOnly As String = Path.GetFileName(exeConfigFileName)
        ' Both user files share the exe config file's name and differ only in their base
        ' folder.
        Dim userConfigFileMap As New ExeConfigurationFileMap With {
            .LocalUserConfigFilename = GetUserSettingsPath(exeConfigFileNameOnly, False),
            .RoamingUserConfigFilename = GetUserSettingsPath(exeConfigFileNameOnly, True),
            .ExeConfigFilename = exeConfigFileName
        }
        Return ConfigurationManager.OpenMappedExeConfiguration(userConfigFileMap, ConfigurationUserLevel.PerUserRoaming)
    End Function

    ''' <summary>
    ''' True only when the assembly carries CapeXmlFileCompatibilityAttribute, neither new
    ''' per-user file exists yet, and the old local XML settings file does. Once either new file
    ''' is written, the fallback stops for good.
    ''' </summary>
    Public Shared Function RequiresXmlFallback(settingsAssembly As Assembly) As Boolean

        If Not Attribute.IsDefined(settingsAssembly, GetType(CapeXmlFileCompatibilityAttribute)) Then

            ' Since upgrading settings is only valid for settings from pre-4.0 versions,
            ' if version 4.0 is found, don't upgrade.
            Return False
        End If

        ' Must give the same file name that LoadConfiguration maps, or this check would look
        ' for a different file than the one saved.
        Dim exeConfigFileName As String = Path.GetFileName(settingsAssembly.Location) & ".config"

        ' If the roaming or local per-user config file exists, then we've already persisted upgraded settings.
        ' Note: We are relying on the file system CompanyName and ProductName elements being the same
        ' as that of the 4.0 elements. So the per-user directories should be the same. The only difference is the
        ' file name.
        If File.Exists(GetUserSettingsPath(exeConfigFileName, True)) OrElse
           File.Exists(GetUserSettingsPath(exeConfigFileName, False)) Then

            Return False
        End If

        ' If the existing XmlFileSettingsProvider config file exists we need to upgrade.
        Return File.Exists(CapeXmlFileSettingsPaths.GetSettingsProviderPaths(settingsAssembly).LocalUserSettingsPath)
    End Function

    Private Shared Function RequiresXmlFallback(context As SettingsContext) As Boolean

        Return RequiresXmlFallback(GetContextAssembly(context))
    End Function

#End Region

End Class
