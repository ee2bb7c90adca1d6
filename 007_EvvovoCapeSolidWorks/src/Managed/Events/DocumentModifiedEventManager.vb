' Passes an ISWDocument's Modified event to IWeakEventListener objects through the weak event
' pattern, so subscribers are not held alive by the document. It builds on DocumentEventManager,
' which seals the start and stop hooks. This class therefore implements StartListeningImpl and
' StopListeningImpl, which the base calls for a document's first listener and after its last.
' DeliverEvent then fans each modification out to the live listeners.
Imports System.ComponentModel
Imports System.Windows

Namespace Managed.Events
    Public Class DocumentModifiedEventManager
        Inherits DocumentEventManager

        Public Shared ReadOnly Property CurrentManager() As DocumentModifiedEventManager
            Get
                Dim managerType As Type = GetType(DocumentModifiedEventManager)
                Dim result As DocumentModifiedEventManager = TryCast(GetCurrentManager(managerType), DocumentModifiedEventManager)
                ' GetCurrentManager gives Nothing until a manager is registered for this thread,
                ' so the first caller creates it and all others share it.
                If result Is Nothing Then
                    result = New DocumentModifiedEventManager()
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
            ' The source is cast to ISWDocument, which the typed AddListener guarantees.
            AddHandler DirectCast(source, ISWDocument).Modified, AddressOf DeliverEvent
        End Sub

        Protected Overrides Sub StopListeningImpl(ByVal source As Object)
            RemoveHandler DirectCast(source, ISWDocument).Modified, AddressOf DeliverEvent
        End Sub
    End Class
End Namespace
