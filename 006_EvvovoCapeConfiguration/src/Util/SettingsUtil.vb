' Reads one optional setting, a backup directory path, from an XML file that sits next to an
' assembly. The value is kept in one process-wide instance. The first call to GetInstance creates
' that instance and loads the file, and later calls return the same object. Loading looks in the
' reference assembly's folder first, then in this library's own folder. If neither file exists, or
' the item is missing, the path is left as Nothing.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml

Namespace Util

    Class SettingsUtil

        Private _userSettingsBackupDirectory As String
        Public ReadOnly Property UserSettingsBackupDirectory As String
            Get
                Return _userSettingsBackupDirectory
            End Get
        End Property

        Private Shared _instance As SettingsUtil

        Private Const _configurationFileName As String = "Evvovo.Cape.Configuration.Config.xml"
        Private Const _backupDirectorySettingName As String = "UserSettingsBackupDirectory"

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Only the first caller's assembly decides which folder is searched. A later call with a
        ''' different assembly still gets the cached result.
        ''' </summary>
        Public Shared Function GetInstance(referenceAssembly As Assembly) As SettingsUtil
            If _instance Is Nothing Then
                _instance = New SettingsUtil()
                _instance.LoadSettings(referenceAssembly)
            End If

            Return _instance
        End Function

        Private Sub LoadSettings(referenceAssembly As Assembly)
            Dim settingsFileName As String = Path.Combine(Path.GetDirectoryName(referenceAssembly.Location), _configurationFileName)
            If File.Exists(settingsFileName) Then
                Dim settings As New XmlDocument()
                settings.Load(settingsFileName)
                ReadSettings(settings)

                Return
            End If

            settingsFileName = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), _configurationFileName)
            If File.Exists(settingsFileName) Then
                Dim settings As New XmlDocument()
                settings.Load(settingsFileName)
                ReadSettings(settings)

                Return
            End If

            _userSettingsBackupDirectory = Nothing
        End Sub

        Private Sub ReadSettings(document As XmlDocument)
            ' Selects an item element under /settings/application whose name attribute equals the
            ' setting name. For example, an item named UserSettingsBackupDirectory with the text
            ' D:\Backup yields D:\Backup. Only the first match is used.
            Dim settingNode As XmlNode = document.SelectSingleNode(String.Format(CultureInfo.InvariantCulture, "/settings/application/item[@name='{0}']", _backupDirectorySettingName))

            If settingNode IsNot Nothing Then
                _userSettingsBackupDirectory = settingNode.InnerText

                Return
            End If

            _userSettingsBackupDirectory = Nothing
        End Sub

    End Class
End Namespace
