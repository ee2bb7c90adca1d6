' Starts actions as tasks through one TaskFactory and keeps every started task in a list, so
' callers can wait for all of them or prune the finished ones. The factory is fixed at
' construction: a default one, one supplied by the caller, or one built on
' LimitedConcurrencyLevelTaskScheduler when maxThreads is positive. The generic subclass packs a
' typed action and its argument into a TaskParams value. It passes that value as the object state
' of the base AddTask, and unpacks it inside the task to call the action.
Imports System.Threading.Tasks

Namespace Util.Tasks
    ''' <summary>
    ''' Provides a way of executing actions inside <see cref="Task"/> objects.
    ''' </summary>
    Public Class TaskHandler
        Private ReadOnly _taskFactory As TaskFactory
        Private ReadOnly _tasks As New List(Of Task)()

        Public Sub New()
            _taskFactory = New TaskFactory()
        End Sub

        Public Sub New(ByVal taskFactory As TaskFactory)
            If (taskFactory Is Nothing) Then Throw New ArgumentNullException("taskFactory")
            _taskFactory = taskFactory
        End Sub

        ''' <summary>
        ''' A maxThreads of zero or less falls back to a default TaskFactory instead of a limited
        ''' scheduler.
        ''' </summary>
        Public Sub New(ByVal maxThreads As Integer)
            If (maxThreads > 0) Then
                Dim lctls As New LimitedConcurrencyLevelTaskScheduler(maxThreads)
                _taskFactory = New TaskFactory(lctls)
            Else
                _taskFactory = New TaskFactory()
            End If
        End Sub

        Public Sub AddTask(ByVal action As Action)
            _tasks.Add(_taskFactory.StartNew(action))
        End Sub

        Public Sub AddTask(ByVal action As Action(Of Object), ByVal args As Object)
            _tasks.Add(_taskFactory.StartNew(action, args))
        End Sub

        Public Sub RemoveCompleted()
            ' Walks backward so that RemoveAt does not shift the indexes still to be visited.
            For i As Integer = _tasks.Count - 1 To 0 Step -1
                Dim task As Task = _tasks(i)
                If (task.IsCompleted) Then
                    _tasks.RemoveAt(i)
                    task.Dispose()
                End If
            Next
        End Sub

        Public Sub WaitAll()
            ' Waits on a snapshot of the list, so tasks added while waiting are not included.
            Task.WaitAll(_tasks.ToArray())
        End Sub
    End Class

    Public Class TaskHandler(Of T)
        Inherits TaskHandler

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal taskFactory As TaskFactory)
            MyBase.New(taskFactory)
        End Sub

        Public Sub New(ByVal maxThreads As Integer)
            MyBase.New(maxThreads)
        End Sub

        Public Overloads Sub AddTask(ByVal action As Action(Of T), ByVal args As T)
            Dim tp As New TaskParams(action, args)
            ' The boxed TaskParams becomes the task's state object, which ExecuteTaskImpl casts
            ' back to call the typed action.
            MyBase.AddTask(AddressOf ExecuteTaskImpl, tp)
        End Sub

        Private Sub ExecuteTaskImpl(ByVal args As Object)
            Dim tp As TaskParams = CType(args, TaskParams)
            tp.Action.Invoke(tp.Args)
        End Sub

        Private Structure TaskParams
            Public ReadOnly Action As Action(Of T)
            Public ReadOnly Args As T

            Public Sub New(ByVal action As Action(Of T), ByVal args As T)
                Me.Action = action
                Me.Args = args
            End Sub
        End Structure
    End Class
End Namespace
