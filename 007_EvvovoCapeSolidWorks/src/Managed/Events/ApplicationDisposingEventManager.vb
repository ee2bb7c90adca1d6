' Passes an ISWApplication's Disposing event to IWeakEventListener objects through the WPF weak
' event pattern, so listeners can be garbage collected while still subscribed. Listeners register
' with the shared AddListener and RemoveListener. The base class hooks the application when its
' first listener arrives and unhooks it after the last one leaves, with DeliverEvent fanning each
' raise out.
Imports System.ComponentModel
Imports System.Windows

Namespace Managed.Events
    Public Class ApplicationDisposingEventManager
        Inherits WeakEventManager

        Public Shared ReadOnly Property CurrentManager() As ApplicationDisposingEventManager
            Get
                Dim managerType As Type = GetType(ApplicationDisposingEventManager)
                Dim result As ApplicationDisposingEventManager = TryCast(GetCurrentManager(managerType), ApplicationDisposingEventManager)
                ' The first read on a thread finds no manager, so one is created and registered;
                ' every later read returns that same instance.
                If result Is Nothing Then
                    result = New ApplicationDisposingEventManager()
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
            ' The cast relies on AddListener having accepted only ISWApplication sources.
            AddHandler DirectCast(source, ISWApplication).Disposing, AddressOf DeliverEvent
        End Sub

        Protected Overrides Sub StopListening(ByVal source As Object)
            RemoveHandler DirectCast(source, ISWApplication).Disposing, AddressOf DeliverEvent
        End Sub
    End Class
End Namespace
