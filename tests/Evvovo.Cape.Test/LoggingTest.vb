Imports System.ComponentModel.Composition
Imports Evvovo.Cape.Util
Imports log4net.Core

''' <summary>
''' An application logger plug-in, found by MEF beside Evvovo.Cape.dll.
''' </summary>
<Export(GetType(IAppLogger))>
Public Class RecordingAppLogger
    Implements IAppLogger

    ''' <summary>
    ''' The list is shared and keeps its entries for the life of the process, so a test must clear
    ''' it before it records anything.
    ''' </summary>
    Public Shared ReadOnly Calls As New List(Of String)

    Public Sub Log(key As String, text1 As String, text2 As String) Implements IAppLogger.Log
        ' Each call is recorded as one string, in the order it arrives, so the test can compare
        ' the whole sequence at once.
        Calls.Add($"log {key} {text1} {text2}")
    End Sub

    Public Sub LogApplicationStart(name As String) Implements IAppLogger.LogApplicationStart
        Calls.Add($"start {name}")
    End Sub

    Public Function LogApplicationSessionStart(name As String) As Integer Implements IAppLogger.LogApplicationSessionStart
        Calls.Add($"session {name}")
        ' The fixed session id 42 lets the test check that CapeLog passes the id it got back into
        ' the keep-alive and end calls.
        Return 42
    End Function

    Public Sub LogApplicationSessionKeepAlive(sessionId As Integer) Implements IAppLogger.LogApplicationSessionKeepAlive
        Calls.Add($"alive {sessionId}")
    End Sub

    Public Sub LogApplicationSessionEnd(sessionId As Integer) Implements IAppLogger.LogApplicationSessionEnd
        Calls.Add($"end {sessionId}")
    End Sub
End Class

<Collection("Runtime")>
Public Class LoggingTest

    <Fact>
    Public Sub ApplicationUsageGoesToThePluggedLoggers()
        ' Entries left by another test in the same process would break the comparison on the exact
        ' sequence below.
        RecordingAppLogger.Calls.Clear()
        Assert.True(CapeLog.DatabaseLoggingEnabled)
        Assert.True(CapeLog.LogApplicationStarted("BxfImport"))
        Dim session As Integer = CapeLog.LogApplicationSessionStart("BxfImport")
        Assert.True(CapeLog.LogApplicationSessionKeepAlive(session))
        Assert.True(CapeLog.LogApplicationSessionEnd(session))
        Assert.True(CapeLog.LogSD("key", "a", "b"))
        ' The expected list shows each CapeLog call reaching the plugged logger once, in call
        ' order, with the session id 42 passed through.
        Assert.Equal({"start BxfImport", "session BxfImport", "alive 42", "end 42", "log key a b"}, RecordingAppLogger.Calls)
        ' The name has 25 characters. Over twenty characters, LogApplicationStarted is expected to
        ' return False.
        Assert.False(CapeLog.LogApplicationStarted("a name longer than twenty"))
        ' An empty key is expected to raise ArgumentNullException, not merely return False.
        Assert.Throws(Of ArgumentNullException)(Function() CapeLog.LogSD("", "a", "b"))
    End Sub

    <Fact>
    Public Sub LoggersWriteToTheConfiguredFile()
        Dim log = CapeLog.GetLogger(GetType(LoggingTest))
        ' Looks up the file that this logger writes to, so the test can read that file afterwards.
        Dim path As String = CapeLog.GetLogFilePath(CType(log, ILoggerWrapper))
        Assert.EndsWith(".log", path)
        ' The configuration file is expected beside the assembly, named as the assembly path with
        ' ".config" added.
        Assert.Equal(CapeLog.GetConfigurationFileLocation(), GetType(CapeLog).Assembly.Location & ".config")

        CapeLog.SetLogLevel(log, "DEBUG")
        Assert.Equal(Level.Debug, CapeLog.GetEffectiveLogLevel(CType(log, ILoggerWrapper)))
        Dim marker As String = Guid.NewGuid().ToString()
        ' The threshold is DEBUG, so this Warn entry is written, and the exception's type and
        ' message go with it.
        CapeLog.LogByLevel(log, marker, Level.Warn, New InvalidOperationException("cause"))
        CapeLog.SetLogLevel(log, Level.Error)
        ' Once the level is raised to Error, this Info entry must be filtered out. The
        ' DoesNotContain check below relies on that.
        CapeLog.LogByLevel(log, marker & "-hidden", Level.Info)
        ' FileShare.ReadWrite lets the open succeed while the logger still holds the file open for
        ' writing.
        Using reader As New System.IO.StreamReader(New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))
            Dim text As String = reader.ReadToEnd()
            ' The expected layout pads the level to five characters, which is why two spaces
            ' follow WARN.
            Assert.Contains("WARN  Evvovo.Cape.Test.LoggingTest - " & marker, text)
            Assert.Contains("InvalidOperationException: cause", text)
            Assert.DoesNotContain(marker & "-hidden", text)
        End Using
    End Sub
End Class
