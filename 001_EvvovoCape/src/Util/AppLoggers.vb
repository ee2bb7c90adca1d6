' Forwards application-logging calls to every IAppLogger that MEF imports into one lazily created
' shared instance. Instance creates it on first access through CreateInstance, which runs
' MefUtils.ComposeParts to fill _loggers. Each Log method first checks for an empty list and then
' only writes a debug message; otherwise it calls the loggers in list order.
Imports log4net
Imports System.Collections.Generic
Imports System.ComponentModel.Composition
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.Extensibility
Namespace Util
Friend NotInheritable Class AppLoggers

    Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(AppLoggers))

    Private Sub New()

        ' _loggers starts empty and stays empty if composition imports nothing, a case the Count
        ' checks below handle.
        _loggers = New List(Of IAppLogger)()
    End Sub

    Private Shared Function CreateInstance() As AppLoggers

        Dim _instance As New AppLoggers()
        MefUtils.ComposeParts(_instance)
        Return _instance
    End Function

    Public Shared ReadOnly Property Instance() As AppLoggers

        Get

            Return _instance.Value
        End Get
    End Property


    ''' <summary>
    ''' Passing False makes the value factory run without locking, so Lazy gives no guarantee when
    ''' several threads reach Instance for the first time together.
    ''' </summary>
    Private Shared ReadOnly _instance As New Lazy(Of AppLoggers)(AddressOf CreateInstance, False)

    <ImportMany(GetType(IAppLogger))>
    Private ReadOnly _loggers As List(Of IAppLogger)

    ''' <summary>
    ''' Every logger is tried even after one throws; each failure is logged and turns the result to
    ''' False, while an empty list counts as success.
    ''' </summary>
    Public Function Log(ByVal key As String, ByVal text1 As String, ByVal text2 As String) As Boolean

        If String.IsNullOrEmpty(key) Then Throw New ArgumentNullException("key")
        If _loggers.Count = 0 Then

            _log.DebugFormat("No loggers configured. Will not log message '{0}', using text1='{1}' and text2='{2}'.", key, text1, text2)
            Return True
        End If
        Dim success As Boolean = True
        For Each logger As IAppLogger In _loggers

            Try
                logger.Log(key, text1, text2)
            Catch ex As Exception
                _log.Error(String.Format("Failed to log message '{0}'. Text1 was '{1}', Text2 was '{2}'.", key, text1, text2), ex)
                success = False
            End Try
        Next
        Return success
    End Function

    Public Function LogApplicationStart(ByVal name As String) As Boolean
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        ' The 20-character limit is checked before the empty-list shortcut, so a long name throws
        ' even when no logger exists.
        If name.Length > 20 Then Throw New ArgumentException("Application name may not be longer than 20 characters.", "name")
        If _loggers.Count = 0 Then

            _log.DebugFormat("No loggers configured. Will not log application start '{0}'.", name)
            Return True
        End If
        Dim success As Boolean = True
        For Each logger As IAppLogger In _loggers

            Try
                logger.LogApplicationStart(name)
            Catch ex As Exception
                _log.Error(String.Format("Failed to log start of application '{0}'.", name), ex)
                success = False
            End Try
        Next
        Return success
    End Function

    Public Function LogApplicationSessionStart(ByVal name As String) As Integer

        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        If name.Length > 20 Then Throw New ArgumentException("Application name may not be longer than 20 characters.", "name")
        If _loggers.Count = 0 Then

            _log.DebugFormat("No loggers configured. Will not log application start '{0}'.", name)
            Return 0
        End If
        Dim sessionId As Integer
        ' Only the first logger is called and its id returned, and exceptions are not caught here,
        ' unlike Log; with no loggers the result is 0.
        For Each logger As IAppLogger In _loggers

            sessionId = logger.LogApplicationSessionStart(name)
            Exit For
        Next
        Return sessionId
    End Function

    Public Sub LogApplicationSessionKeepAlive(ByVal sessionId As Integer)
        If _loggers.Count = 0 Then

            _log.DebugFormat("No loggers configured. Will not log application keep alive for session id '{0}'.", sessionId)
        End If
        ' Exceptions are not caught, so one throwing logger stops the call for all loggers after
        ' it.
        For Each logger As IAppLogger In _loggers
            logger.LogApplicationSessionKeepAlive(sessionId)
        Next
    End Sub

    Public Sub LogApplicationSessionEnd(ByVal sessionId As Integer)
        If _loggers.Count = 0 Then

            _log.DebugFormat("No loggers configured. Will not log application keep alive for session id '{0}'.", sessionId)
        End If
        For Each logger As IAppLogger In _loggers
            logger.LogApplicationSessionEnd(sessionId)
        Next
    End Sub
End Class
End Namespace
