Imports System.Threading
Imports System.Threading.Tasks

Namespace Util.Tasks
    ''' <summary>
    ''' A <see cref="TaskScheduler"/> that runs at most a given number of tasks at the same time on
    ''' the thread pool; the others wait in order.
    ''' </summary>
    Public NotInheritable Class LimitedConcurrencyLevelTaskScheduler
        Inherits TaskScheduler

        Private ReadOnly _tasks As New LinkedList(Of Task)()
        Private ReadOnly _maxDegreeOfParallelism As Integer
        Private _runningWorkers As Integer

        Public Sub New(ByVal maxDegreeOfParallelism As Integer)
            If maxDegreeOfParallelism < 1 Then Throw New ArgumentOutOfRangeException("maxDegreeOfParallelism")
            _maxDegreeOfParallelism = maxDegreeOfParallelism
        End Sub

        Public Overrides ReadOnly Property MaximumConcurrencyLevel As Integer
            Get
                Return _maxDegreeOfParallelism
            End Get
        End Property

        Protected Overrides Sub QueueTask(ByVal task As Task)
            SyncLock _tasks
                _tasks.AddLast(task)
                If _runningWorkers < _maxDegreeOfParallelism Then
                    _runningWorkers += 1
                    ThreadPool.UnsafeQueueUserWorkItem(AddressOf RunWorker, Nothing)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' A worker runs queued tasks until the queue is empty, then ends.
        ''' </summary>
        Private Sub RunWorker(ByVal state As Object)
            Do
                Dim item As Task
                SyncLock _tasks
                    If _tasks.Count = 0 Then
                        _runningWorkers -= 1
                        Return
                    End If
                    item = _tasks.First.Value
                    _tasks.RemoveFirst()
                End SyncLock
                TryExecuteTask(item)
            Loop
        End Sub

        ''' <summary>
        ''' Tasks run only on this scheduler's workers, so the limit holds.
        ''' </summary>
        Protected Overrides Function TryExecuteTaskInline(ByVal task As Task, ByVal taskWasPreviouslyQueued As Boolean) As Boolean
            Return False
        End Function

        Protected Overrides Function GetScheduledTasks() As IEnumerable(Of Task)
            SyncLock _tasks
                Return _tasks.ToArray()
            End SyncLock
        End Function
    End Class
End Namespace
