' Passes an ISWDocument's Saving event to IWeakEventListener objects through the weak event
' pattern, so handlers of a pending save are not held alive by the document. It derives from
' DocumentEventManager, so hooking goes through StartListeningImpl and StopListeningImpl. The base
' calls these for a document's first listener and after its last, and DeliverEvent passes each
' save to the listeners still alive.
Imports System.ComponentModel
Imports System.Windows

Namespace Managed.Events
    Public Class DocumentSavingEventManager
        Inherits DocumentEventManager

        Public Shared ReadOnly Property CurrentManager() As DocumentSavingEventManager
            Get
                Dim managerType As Type = GetType(DocumentSavingEventManager)
                Dim result As DocumentSavingEventManager = TryCast(GetCurrentManager(managerType), DocumentSavingEventManager)
                ' The first call on a thread creates and registers the manager; after that, every
                ' call returns the same instance.
                If result Is Nothing Then
                    result = New DocumentSavingEventManager()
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

        Protected Overrides Sub StartListeningImpl(ByVal source As Object)
            ' DirectCast expects an ISWDocument, the only type the shared AddListener accepts.
            AddHandler DirectCast(source, ISWDocument).Saving, AddressOf DeliverEvent
        End Sub

        Protected Overrides Sub StopListeningImpl(ByVal source As Object)
            RemoveHandler DirectCast(source, ISWDocument).Saving, AddressOf DeliverEvent
        End Sub
    End Class
End Namespace
