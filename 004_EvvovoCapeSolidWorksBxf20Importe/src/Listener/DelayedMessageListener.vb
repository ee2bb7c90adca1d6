' Holds back log messages that arrive before the import starts and replays them to the child
' listeners once they have received OnStart. Listeners that open their output in OnStart, such as
' a log file, then still get the early messages. During a run, messages pass straight through.
' After OnFinished they are queued again until the next OnStart.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Listener

    Friend Class DelayedMessageListener
        Inherits CompositeListener

        Private _wasStarted As Boolean

        Private _messageQueue As Queue(Of DelayedMessage) = New Queue(Of DelayedMessage)()

        Public Overrides Sub OnStart(ctx As ImportContext)
            MyBase.OnStart(ctx)
            _wasStarted = True
            ' Children are started before the flush, so they have their output ready when the
            ' queued messages reach them.
            Flush()
        End Sub

        Public Overrides Sub OnFinished(ctx As ImportContext)
            MyBase.OnFinished(ctx)
            _wasStarted = False
        End Sub

        Private Sub Flush()

            ' The queue replays messages in arrival order. MyBase.OnLog is called directly so the
            ' replay is not queued again.
            For Each it As DelayedMessage In _messageQueue
                MyBase.OnLog(it.Level, it.Message, it.Cause)
            Next

            _messageQueue.Clear()
        End Sub

        ''' <summary>
        ''' NotOverridable keeps subclasses from bypassing the queue-or-forward decision.
        ''' </summary>
        Public NotOverridable Overrides Sub OnLog(level As MessageLevel, message As String, cause As Exception)
            If _wasStarted Then
                MyBase.OnLog(level, message, cause)
            Else
                _messageQueue.Enqueue(New DelayedMessage(level, message, cause))
            End If
        End Sub

        Private Structure DelayedMessage
            Public Sub New(levelValue As MessageLevel, messageValue As String, causeValue As Exception)
                Level = levelValue
                Message = messageValue
                Cause = causeValue
            End Sub

            Public ReadOnly Level As MessageLevel
            Public ReadOnly Message As String
            Public ReadOnly Cause As Exception
        End Structure

    End Class

End Namespace
