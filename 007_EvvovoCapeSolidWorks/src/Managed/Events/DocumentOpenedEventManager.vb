' Passes an ISWApplication's DocumentOpened event to IWeakEventListener objects through the weak
' event pattern, so a listener is not kept alive by the application. Listeners register with the
' shared methods. The base class hooks DocumentOpened for an application's first listener and
' unhooks it after the last, and DeliverEvent forwards each opened document to listeners still
' alive.
Imports System.ComponentModel
Imports System.Windows

Namespace Managed.Events
    Public Class DocumentOpenedEventManager
        Inherits WeakEventManager

        Public Shared ReadOnly Property CurrentManager() As DocumentOpenedEventManager
            Get
                Dim managerType As Type = GetType(DocumentOpenedEventManager)
                Dim result As DocumentOpenedEventManager = TryCast(GetCurrentManager(managerType), DocumentOpenedEventManager)
                ' No manager exists on this thread until the first call creates and registers one;
                ' later calls return the same one.
                If result Is Nothing Then
                    result = New DocumentOpenedEventManager()
                    SetCurrentManager(managerType, result)
                End If
                Return result
            End Get
        End Property

        Public Shared Sub AddListener(ByVal source As ISWApplication, ByVal listener As IWeakEventListener)
            CurrentManager.ProtectedAddListener(source, listener)
        End Sub

        Public Shared Sub RemoveListener(ByVal source As ISWApplication, ByVal listener As IWeakEventListener)
            CurrentManager.ProtectedRemoveListener(source, listener)
        End Sub

        Protected Overrides Sub StartListening(ByVal source As Object)
            ' The cast to ISWApplication relies on AddListener accepting only that type.
            AddHandler DirectCast(source, ISWApplication).DocumentOpened, AddressOf DeliverEvent
        End Sub

        Protected Overrides Sub StopListening(ByVal source As Object)
            RemoveHandler DirectCast(source, ISWApplication).DocumentOpened, AddressOf DeliverEvent
        End Sub
    End Class
End Namespace
