' Passes an ISWApplication's Disposed event to IWeakEventListener objects through the WPF weak
' event pattern, so a subscription does not keep the listener alive. Callers go through the shared
' AddListener and RemoveListener. The base class calls StartListening when a source gets its first
' listener and StopListening when it loses its last, and DeliverEvent sends each raise to the
' listeners still alive.
Imports System.ComponentModel
Imports System.Windows

Namespace Managed.Events
    Public Class ApplicationDisposedEventManager
        Inherits WeakEventManager

        Public Shared ReadOnly Property CurrentManager() As ApplicationDisposedEventManager
            Get
                Dim managerType As Type = GetType(ApplicationDisposedEventManager)
                Dim result As ApplicationDisposedEventManager = TryCast(GetCurrentManager(managerType), ApplicationDisposedEventManager)
                ' GetCurrentManager returns Nothing the first time on a thread, so one instance is
                ' created and registered here and later calls reuse it.
                If result Is Nothing Then
                    result = New ApplicationDisposedEventManager()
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
            ' DirectCast throws if the source is not an ISWApplication; the typed AddListener
            ' parameter keeps other objects out.
            AddHandler DirectCast(source, ISWApplication).Disposed, AddressOf DeliverEvent
        End Sub

        Protected Overrides Sub StopListening(ByVal source As Object)
            RemoveHandler DirectCast(source, ISWApplication).Disposed, AddressOf DeliverEvent
        End Sub
    End Class
End Namespace
