' Passes an ISWDocument's Disposed event to IWeakEventListener objects through the WPF weak event
' pattern, so a document does not hold its subscribers in memory. Listeners are added and removed
' through the shared methods. The base class calls StartListening for a document's first listener
' and StopListening after its last, and DeliverEvent hands each raise to the listeners still
' alive.
Imports System.ComponentModel
Imports System.Windows

Namespace Managed.Events
    Public Class DocumentDisposedEventManager
        Inherits WeakEventManager

        Public Shared ReadOnly Property CurrentManager() As DocumentDisposedEventManager
            Get
                Dim managerType As Type = GetType(DocumentDisposedEventManager)
                Dim result As DocumentDisposedEventManager = TryCast(GetCurrentManager(managerType), DocumentDisposedEventManager)
                ' A manager is created and registered only when none exists yet for this thread,
                ' so repeated calls share one instance.
                If result Is Nothing Then
                    result = New DocumentDisposedEventManager()
                    SetCurrentManager(managerType, result)
                End If
                Return result
            End Get
        End Property

        Public Shared Sub AddListener(ByVal source As ISWDocument, ByVal listener As IWeakEventListener)
            CurrentManager.ProtectedAddListener(source, listener)
        End Sub

        Public Shared Sub RemoveListener(ByVal source As ISWDocument, ByVal listener As IWeakEventListener)
            CurrentManager.ProtectedRemoveListener(source, listener)
        End Sub

        Protected Overrides Sub StartListening(ByVal source As Object)
            ' DirectCast assumes an ISWDocument, which the typed AddListener signature guarantees.
            AddHandler DirectCast(source, ISWDocument).Disposed, AddressOf DeliverEvent
        End Sub

        Protected Overrides Sub StopListening(ByVal source As Object)
            RemoveHandler DirectCast(source, ISWDocument).Disposed, AddressOf DeliverEvent
        End Sub
    End Class
End Namespace
