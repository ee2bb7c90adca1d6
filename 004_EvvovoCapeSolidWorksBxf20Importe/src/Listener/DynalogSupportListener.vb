' Reads a version string once, lazily, from the local machine's 32-bit registry view when the
' import starts. All other listener callbacks keep their inherited empty bodies.
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports Evvovo.Cape.Queries
Imports Evvovo.Cape.SolidWorks.Components
Imports Evvovo.Cape.SolidWorks.Documents
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Listener

    Public Class DynalogSupportListener
        Inherits ImportListener

        Private Const _dynalogRegKey As String = "SOFTWARE\Evvovo\DYNALOG"

        ''' <summary>
        ''' Lazy runs LoadVersion at most once per listener instance, on the first access to Value,
        ''' so repeated starts do not hit the registry again.
        ''' </summary>
        Private _dynalogVersion As Lazy(Of String) = New Lazy(Of String)(AddressOf LoadVersion)

        Private Const _interfaceType As String = "SWX"
        Private Const _dynalogIniFile As String = "%PROGRAMDATA%\"

        ''' <summary>
        ''' Matches two or three dot-separated numbers, for example "12.3" (groups 12, 3) or
        ''' "12.3.4" (groups 12, 3, 4).
        ''' </summary>
        Private Shared ReadOnly _versionFormat As Regex = New Regex("(\d+)\.(\d+)(?:\.(\d+))?")

        Private Shared Function LoadVersion() As String
            ' The 32-bit view is opened explicitly, so on 64-bit Windows the key is looked up
            ' where 32-bit programs see it, whatever the bitness of this process.
            Using view32Bit As RegistryKey = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry32)
                Using regKey As RegistryKey = view32Bit.OpenSubKey(_dynalogRegKey, False)
                    If regKey Is Nothing Then
                        ' Returns Nothing when the key is missing, and also (below) when the
                        ' "Version" value is missing.
                        Return Nothing
                    Else
                        Dim versionValue As String = regKey.GetValue("Version")?.ToString()
                        Return versionValue
                    End If
                End Using
            End Using
        End Function

        Public Overrides Sub OnStart(ctx As ImportContext)
            ' Reading Value triggers the registry lookup on the first start.
            Dim dynalogVersion = _dynalogVersion.Value
        End Sub

    End Class

End Namespace
