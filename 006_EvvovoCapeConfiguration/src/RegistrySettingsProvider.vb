Imports System.Configuration
Imports System.Collections.Specialized
Imports Microsoft.Win32

''' <summary>
''' Base class to read/write settings from/to Registry
''' </summary>
Public MustInherit Class RegistrySettingsProvider
    Inherits SettingsProvider

    ''' <summary>
    ''' Registry sub-key that will be used to store the settings.
    ''' </summary>
    Protected MustOverride ReadOnly Property RegistrySubKey As String

    ''' <summary>
    ''' Derived classes supply RegistrySubKey. The same sub-key is used under HKEY_CURRENT_USER
    ''' and HKEY_LOCAL_MACHINE, and in every view.
    ''' </summary>
    Protected Sub New()

        MyBase.New()
    End Sub

    ''' <summary>
    ''' Determines if we can write ApplicationScope settings (HKEY_LOCAL_MACHINE)
    ''' Default is False
    ''' </summary>
    Protected Overridable ReadOnly Property AllowWriteApplicationScopeSettings() As Boolean
        Get
            ' Derived classes return True to let SetPropertyValues create and write keys under
            ' HKEY_LOCAL_MACHINE. Otherwise any changed application-scoped value throws.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Loads the name with the name of the Registry provider (optional)
    ''' </summary>
    Public Overrides Sub Initialize(name As String, config As System.Collections.Specialized.NameValueCollection)

        ' The name passed in is ignored. The provider always registers as
        ' CapeRegistrySettings.
        MyBase.Initialize(ApplicationName, config)
    End Sub

    Public Overrides Property ApplicationName() As String
        Get
            Return "CapeRegistrySettings"
        End Get
        Set(value As String)
            ' Assigned values are discarded so the name stays fixed.
            Return
        End Set
    End Property

    ''' <summary>
    ''' Allows a derived class to examine the value that was just read from the Registry before the SettingsPropertyValue 
    ''' is created and passed back to the caller. By default this does nothing. A derived class could use 
    ''' this, for example, to decrypt the value.
    ''' </summary>
    Protected Overridable Function GetReadValue(setting As SettingsProperty, readValue As Object) As Object

        ' Called only for values found in the registry. When a value is missing, the
        ' property's default is used without passing through here.
        Return readValue
    End Function

    ''' <summary>
    ''' Reads values for the settings from the Registry
    ''' </summary>
    Public Overrides Function GetPropertyValues(context As SettingsContext, collection As SettingsPropertyCollection) As SettingsPropertyValueCollection

        Dim values As New SettingsPropertyValueCollection()

        ' We cache the opened RegistryKey's to "optimize" it a bit
        Dim regKey As RegistryKey = Nothing
        Dim regKeyCurrentUserBase32 As RegistryKey = Nothing
        Dim regKeyCurrentUserBase64 As RegistryKey = Nothing
        Dim regKeyLocalMachineBase32 As RegistryKey = Nothing
        Dim regKeyLocalMachineBase64 As RegistryKey = Nothing
        Dim regKeyLocalMachine As RegistryKey = Nothing
        Dim regKeyCurrentUser As RegistryKey = Nothing
        Dim regKeyLocalMachine64 As RegistryKey = Nothing
        Dim regKeyCurrentUser64 As RegistryKey = Nothing
        Dim regKeyLocalMachine32 As RegistryKey = Nothing
        Dim regKeyCurrentUser32 As RegistryKey = Nothing

        ' If the registry key is not obtained, we won't try again
        Dim isLocalMachineRegistryOpened As Boolean = False
        Dim isCurrentUserRegistryOpened As Boolean = False
        Dim isLocalMachine64RegistryOpened As Boolean = False
        Dim isCurrentUser64RegistryOpened As Boolean = False
        Dim isLocalMachine32RegistryOpened As Boolean = False
        Dim isCurrentUser32RegistryOpened As Boolean = False

        Try

            ' Iterate through the properties that the caller is requesting/wants
            For Each setting As SettingsProperty In collection

                Dim result As Object

                Dim itemValue As SettingsPropertyValue = New SettingsPropertyValue(setting)

                ' Determine the necessary registry key, based on the setting name (HorizontalX64/VerticalX86),
                ' which can be present if the given setting or its value belongs to 64 / 32 bit only
                Dim settingName = setting.Name

                ' First, determine the view
                Dim view As Boolean?

                ' A trailing X64 or X86, in any case, picks the view and is stripped from the
                ' value name. Example: WidthX64 reads value Width from the 64-bit view, and
                ' widthx86 reads width from the 32-bit view. A name that is only the suffix
                ' strips to an empty string, which GetValue treats as the key's default value.
                If settingName.EndsWith("X64", StringComparison.OrdinalIgnoreCase) Then

                    view = True ' Use the 64-bit registry hive only
                    settingName = settingName.Remove(settingName.Length - 3)

                ElseIf settingName.EndsWith("X86", StringComparison.OrdinalIgnoreCase) Then

                    view = False ' Use the 32-bit registry hive only
                    settingName = settingName.Remove(settingName.Length - 3)

                Else

                    ' Without a suffix the key is opened through Registry.CurrentUser or
                    ' Registry.LocalMachine, so the view is that of the running process.
                    view = Nothing ' Use the application default view

                End If

                ' Second, determine if it's per-user (HKEY_CURRENT_USER) or per-machine (HKEY_LOCAL_MACHINE)
                If setting.Attributes.ContainsKey(GetType(System.Configuration.UserScopedSettingAttribute)) Then

                    If view.HasValue AndAlso view.Value Then

                        ' Application requests HorizontalX64
                        If regKeyCurrentUser64 Is Nothing AndAlso Not isCurrentUser64RegistryOpened Then

                            If regKeyCurrentUserBase64 Is Nothing Then
                                regKeyCurrentUserBase64 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64)
                            End If

                            ' Opened read-only. Nothing is written through the keys opened in
                            ' this method.
                            regKeyCurrentUser64 = regKeyCurrentUserBase64.OpenSubKey(RegistrySubKey, False)
                            isCurrentUser64RegistryOpened = True
                        End If

                        regKey = regKeyCurrentUser64

                    ElseIf view.HasValue AndAlso Not view.Value Then

                        ' Application requests HorizontalX86
                        If regKeyCurrentUser32 Is Nothing AndAlso Not isCurrentUser32RegistryOpened Then

                            If regKeyCurrentUserBase32 Is Nothing Then
                                regKeyCurrentUserBase32 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32)
                            End If

                            regKeyCurrentUser32 = regKeyCurrentUserBase32.OpenSubKey(RegistrySubKey, False)
                            isCurrentUser32RegistryOpened = True
                        End If

                        regKey = regKeyCurrentUser32

                    Else

                        ' Application requests Horizontal, using the default view
                        If regKeyCurrentUser Is Nothing AndAlso Not isCurrentUserRegistryOpened Then

                            regKeyCurrentUser = Registry.CurrentUser.OpenSubKey(RegistrySubKey, False)
                            isCurrentUserRegistryOpened = True
                        End If

                        regKey = regKeyCurrentUser

                    End If

                Else

                    ' Every setting without UserScopedSettingAttribute is read from
                    ' HKEY_LOCAL_MACHINE.
                    If view.HasValue AndAlso view.Value Then

                        ' Application requests HorizontalX64
                        If regKeyLocalMachine64 Is Nothing AndAlso Not isLocalMachine64RegistryOpened Then

                            If regKeyLocalMachineBase64 Is Nothing Then
                                regKeyLocalMachineBase64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                            End If

                            regKeyLocalMachine64 = regKeyLocalMachineBase64.OpenSubKey(RegistrySubKey, False)
                            isLocalMachine64RegistryOpened = True
                        End If

                        regKey = regKeyLocalMachine64

                    ElseIf view.HasValue AndAlso Not view.Value Then

                        ' Application requests HorizontalX86
                        If regKeyLocalMachine32 Is Nothing AndAlso Not isLocalMachine32RegistryOpened Then

                            If regKeyLocalMachineBase32 Is Nothing Then
                                regKeyLocalMachineBase32 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                            End If

                            regKeyLocalMachine32 = regKeyLocalMachineBase32.OpenSubKey(RegistrySubKey, False)
                            isLocalMachine32RegistryOpened = True
                        End If

                        regKey = regKeyLocalMachine32

                    Else

                        ' Application requests Horizontal, using the default view
                        If regKeyLocalMachine Is Nothing AndAlso Not isLocalMachineRegistryOpened Then

                            regKeyLocalMachine = Registry.LocalMachine.OpenSubKey(RegistrySubKey, False)
                            isLocalMachineRegistryOpened = True
                        End If

                        regKey = regKeyLocalMachine

                    End If

                End If

                ' Getting value
                If regKey IsNot Nothing Then

                    ' GetValue returns Nothing when the value does not exist, which leads to
                    ' the default below.
                    result = regKey.GetValue(settingName)
                Else

                    result = Nothing
                End If

                ' If the value does not exist in Registry, we use the default value (from Settings.Designer.vb)
                If result IsNot Nothing Then

                    ' No type conversion happens here. The object as stored in the registry
                    ' becomes PropertyValue unless GetReadValue converts it.
                    itemValue.PropertyValue = GetReadValue(setting, result)
                Else

                    ' The value is not stored in the Registry
                    itemValue.SerializedValue = setting.DefaultValue
                End If

                ' init
                itemValue.IsDirty = False

                ' We need to add in the values collection
                values.Add(itemValue)

            Next

        Finally

            ' Runs even when a GetReadValue override throws, so the sub-keys opened during the
            ' loop are closed.
            If regKeyCurrentUser IsNot Nothing Then
                regKeyCurrentUser.Close()
            End If

            If regKeyCurrentUser64 IsNot Nothing Then
                regKeyCurrentUser64.Close()
            End If

            If regKeyCurrentUser32 IsNot Nothing Then
                regKeyCurrentUser32.Close()
            End If

            If regKeyLocalMachine IsNot Nothing Then
                regKeyLocalMachine.Close()
            End If

            If regKeyLocalMachine64 IsNot Nothing Then
                regKeyLocalMachine64.Close()
            End If

            If regKeyLocalMachine32 IsNot Nothing Then
                regKeyLocalMachine32.Close()
            End If

        End Try

        Return values
    End Function

    ''' <summary>
    ''' Allows a derived class to modify the value before it is written to the Registry. By default, this does 
    ''' nothing. A derived class could use this, for example, to encrypt the value.
    ''' </summary>
    ''' <param name="settingsValue">The setting value to write</param>
    ''' <returns>The value to write to the Registry.</returns>
    Protected Overridable Function GetValueToWrite(settingsValue As SettingsPropertyValue) As Object

        ' RegistryKey.SetValue picks the registry value kind from the runtime type of the
        ' returned object.
        Return settingsValue.PropertyValue
    End Function

    ''' <summary>
    ''' Changes (or creates) the properties in the Registry
    ''' </summary>
    Public Overrides Sub SetPropertyValues(context As System.Configuration.SettingsContext, collection As System.Configuration.SettingsPropertyValueCollection)

        ' We cache the Registry Keys since we know for sure we won't need them more than once
        ' Optimization

        'to keep if for UserScopeSettings
        Dim regKeyCurrentUser As RegistryKey = Nothing

        'to keep it for ApplicationScopeSettings
        Dim regKeyLocalMachine As RegistryKey = Nothing

        Try
        ' Iterate throw the collection passed in by the caller
        For Each value As SettingsPropertyValue In collection

            ' Values that were not changed are left untouched in the registry.
            If value.IsDirty Then

                'a property needs to be written on Registry. The registry holds no null value, so
                ' Nothing is written as an empty string.
                Dim valueToWrite As Object = If(GetValueToWrite(value), String.Empty)

                'check if is a UserScope setting or ApplicationScopeSettings
                If value.Property.Attributes.ContainsKey(GetType(System.Configuration.UserScopedSettingAttribute)) Then

                    ' CreateSubKey opens the key writable, creating it if needed. Each hive's
                    ' key is created at most once per call.
                    If regKeyCurrentUser Is Nothing Then

                        regKeyCurrentUser = Registry.CurrentUser.CreateSubKey(RegistrySubKey)

                    End If

                    If regKeyCurrentUser IsNot Nothing Then

                        ' Writes use the full property name and the process's default view.
                        ' The X64/X86 handling of GetPropertyValues does not apply here, so
                        ' WidthX64 is written as a value named WidthX64.
                        regKeyCurrentUser.SetValue(value.Property.Name, valueToWrite)

                    Else

                        Throw New ConfigurationErrorsException("Failed to create registry node: " & "HKEY_CURRENT_USER\" & RegistrySubKey)
                    End If
                Else

                    ' Registry writes take effect at once, so user-scoped values written
                    ' earlier in this loop stay written when this throws.
                    If Not AllowWriteApplicationScopeSettings Then

                        Throw New ConfigurationErrorsException("This SettingsProvider isn't allowed to write ApplicationScope Settings")
                    End If

                    If regKeyLocalMachine Is Nothing Then

                        regKeyLocalMachine = Registry.LocalMachine.CreateSubKey(RegistrySubKey)

                    End If

                    If regKeyLocalMachine IsNot Nothing Then

                        regKeyLocalMachine.SetValue(value.Property.Name, valueToWrite)

                    Else

                        Throw New ConfigurationErrorsException("Failed to create registry node: " & "HKEY_LOCAL_MACHINE\" & RegistrySubKey)

                    End If


                End If

            End If

        Next

        Finally
        ' Close the open keys
        If regKeyCurrentUser IsNot Nothing Then

            regKeyCurrentUser.Close()

        End If

        If regKeyLocalMachine IsNot Nothing Then

            regKeyLocalMachine.Close()

        End If
        End Try

    End Sub

End Class

''' <summary>
''' Marks an assembly whose user settings may still be read from the older XML file store.
''' RequiresXmlFallback checks for it with Attribute.IsDefined.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)>
Public NotInheritable Class CapeXmlFileCompatibilityAttribute
    Inherits Attribute

    Public Sub New()
    End Sub
End Class
