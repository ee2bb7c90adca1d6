Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Threading
Imports System.Threading.Tasks

Namespace Util.Tasks
    ''' <summary>
    ''' Provides a <see cref="TaskScheduler"/> optimized for STA (single threaded apartment) tasks.
    ''' </summary>
    Public NotInheritable Class StaTaskScheduler
        Inherits TaskScheduler
        Implements IDisposable

        ''' <summary>
        ''' Holds a collection of scheduled tasks.
        ''' </summary>
        Private ReadOnly _tasks As New BlockingCollection(Of Task)()

        ''' <summary>
        ''' Reference to STA threads created.
        ''' </summary>
        Private ReadOnly _threads As List(Of Thread)

        ''' <summary>
        ''' Determines if <see cref="StaTaskScheduler"/> allows to execute tasks inline.
        ''' </summary>
        Private ReadOnly _allowInline As Boolean

        ''' <summary>
        ''' Creates an STA task scheduler instance.
        ''' </summary>
        ''' <param name="concurrencyLevel">Maximum number of threads.</param>
        ''' <param name="allowInline">Specifies whether tasks can be executed inline.</param>
        Public Sub New(ByVal concurrencyLevel As Int32, ByVal allowInline As Boolean)
            ' At least one worker thread is required.
            If (concurrencyLevel < 1) Then
                Throw New ArgumentOutOfRangeException("concurrencyLevel")
            End If

            Me._allowInline = allowInline

            ' Create and start new STA threads to run the scheduler.
            _threads = Enumerable.Range(0, concurrencyLevel).Select(AddressOf SelectMethod).ToList()
            ' The workers start here and stay alive until Dispose, even while no tasks are queued.
            _threads.ForEach(Sub(t)
                                 t.Start()
                             End Sub)
        End Sub

        ''' <summary>
        ''' Threads are named STA_Worker0 up to STA_Worker(n-1). As background threads, they do not
        ''' keep the process alive on exit.
        ''' </summary>
        Private Function SelectMethod(ByVal i As Integer) As Thread
            Dim th As New Thread(New ThreadStart(AddressOf ThreadStart)) With {
                .Name = "STA_Worker" & i.ToString(CultureInfo.InvariantCulture)
            }
            ' The apartment state must be set before the thread is started.
            th.SetApartmentState(ApartmentState.STA)
            th.IsBackground = True
            Return th
        End Function

        Private Sub ThreadStart()
            ' GetConsumingEnumerable blocks while the queue is empty. It ends only after
            ' CompleteAdding has been called and the queue is drained.
            For Each t As Task In _tasks.GetConsumingEnumerable()
                TryExecuteTask(t)
            Next
        End Sub

        ''' <summary>
        ''' Every queued task is run by one of the STA worker threads.
        ''' </summary>
        Protected Overrides Sub QueueTask(ByVal task As Task)
            ' Push it into the blocking collection of tasks
            _tasks.Add(task)
        End Sub

        Protected Overrides Function GetScheduledTasks() As IEnumerable(Of Task)
            ' This returns a snapshot copy, so later queueing does not change the returned
            ' sequence.
            Return _tasks.ToArray()
        End Function

        Protected Overrides Function TryExecuteTaskInline(ByVal task As Task, ByVal taskWasPreviouslyQueued As Boolean) As Boolean
            ' A task runs inline only when that is allowed and the calling thread is itself STA,
            ' so tasks never run on an MTA thread.
            Return _allowInline AndAlso Thread.CurrentThread.GetApartmentState() = ApartmentState.STA AndAlso TryExecuteTask(task)
        End Function

        Public Overrides ReadOnly Property MaximumConcurrencyLevel() As Int32
            Get
                ' This equals the concurrencyLevel passed to the constructor.
                Return _threads.Count
            End Get
        End Property

#Region "IDisposable Members"

        Public Sub Dispose() Implements IDisposable.Dispose
            If (Not _tasks Is Nothing) Then
                ' Indicate that no new tasks will be coming in
                _tasks.CompleteAdding()

                ' Wait for all threads to finish processing tasks
                For Each th As Thread In _threads
                    ' Join waits until every queued task has run. Calling Dispose from a task on
                    ' this scheduler would wait on its own thread forever.
                    th.Join()
                Next

                ' Cleanup
                _tasks.Dispose()
            End If
        End Sub

#End Region

    End Class
End Namespace
