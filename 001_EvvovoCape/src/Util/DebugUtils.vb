' Provides DEBUG-only helpers that XML-serialize an object to a file under
' CapeEnvironment.GetTempPath(). The file goes into a subdirectory that is either given by the
' caller or built from the calling assembly, class and method. The Conditional attribute removes
' the calls, including their argument evaluation, from callers compiled without DEBUG. Failures
' are logged, not thrown.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports Evvovo.Cape.Environment
Imports log4net
Imports System.Runtime.CompilerServices

Namespace Util
Public NotInheritable Class DebugUtils
    Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(DebugUtils))

    Private Sub New()
        MyBase.New()
    End Sub

    <Conditional("DEBUG")>
    Public Shared Sub WriteData(baseName As String, data As Object)
        Try

            ' The subdirectory becomes the calling assembly name joined with "Class.Method". For
            ' example, a call from Orders.Save in assembly App goes under "App\Orders.Save".
            Dim callingAssemblyName As String = Assembly.GetCallingAssembly().GetName().Name
            Dim callingMethod As MethodBase = ReflectionUtils.GetCallingMethod()
            Dim callingClassName As String = ReflectionUtils.GetAssemblyRelativeName(callingMethod.ReflectedType)
            WriteDataShared(Path.Combine(callingAssemblyName, $"{callingClassName}.{callingMethod.Name}"), baseName, data)
        Catch ex As Exception
            _log.Error("Failed to write debug log data.", ex)
        End Try
    End Sub

    <Conditional("DEBUG")>
    Public Shared Sub WriteData(subDir As String, baseName As String, data As Object)
        Try

            WriteDataShared(subDir, baseName, data)
        Catch ex As Exception
            _log.Error("Failed to write debug log data.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the file "baseName.xml" as indented XML, replacing any existing file with that name.
    ''' If data is Nothing, or its type cannot be XML-serialized, an exception is thrown, and the
    ''' public callers catch it and log it.
    ''' </summary>
    Private Shared Sub WriteDataShared(subDir As String, baseName As String, data As Object)
        Dim logFile As String = Path.Combine(GetLogDirectory(subDir), $"{baseName}.xml")
        Dim xs As XmlSerializer = New XmlSerializer(data.[GetType]())
        Dim xws As XmlWriterSettings = New XmlWriterSettings()
        xws.Indent = True

        Using xw As XmlWriter = XmlWriter.Create(logFile, xws)
            xs.Serialize(xw, data)
        End Using
    End Sub

    ''' <summary>
    ''' With an empty subDir, the temp path itself is used. The directory is created if it is
    ''' missing.
    ''' </summary>
    Private Shared Function GetLogDirectory(ByVal subDir As String) As String
        Dim dir As String

        If Not String.IsNullOrEmpty(subDir) Then
            dir = Path.Combine(CapeEnvironment.GetTempPath(), subDir)
        Else
            dir = CapeEnvironment.GetTempPath()
        End If

        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        Return dir
    End Function

End Class

End Namespace
