' Exposes the Disposing event of ISWDocument through the WPF weak event pattern, so a document
' holds no strong reference to its listeners. Callers register with the shared AddListener and
' RemoveListener. The base class calls StartListening when a source gets its first listener and
' StopListening when it loses its last, and DeliverEvent passes each raised Disposing on to the
' registered IWeakEventListener instances.
Imports System.Windows

Namespace Managed
    Public Class SWDocumentDisposingEventManager
        Inherits WeakEventManager

        ''' <summary>
        ''' Private so that CurrentManager is the only way to obtain an instance.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property CurrentManager As SWDocumentDisposingEventManager
            Get
                Dim managerType As Type = GetType(SWDocumentDisposingEventManager)
                Dim manager As SWDocumentDisposingEventManager = CType(GetCurrentManager(managerType), SWDocumentDisposingEventManager)
                If manager Is Nothing Then
                    manager = New SWDocumentDisposingEventManager
                    SetCurrentManager(managerType, manager)
                End If

                Return manager
            End Get
        End Property

        Public Shared Sub AddListener(source As ISWDocument, listener As IWeakEventListener)
            CurrentManager.ProtectedAddListener(source, listener)
        End Sub

        Public Shared Sub RemoveListener(source As ISWDocument, listener As IWeakEventListener)
            CurrentManager.ProtectedRemoveListener(source, listener)
        End Sub

        Protected Overrides Sub StartListening(ByVal source As Object)
            AddHandler CType(source, ISWDocument).Disposing, AddressOf Me.DeliverEvent
        End Sub

        Protected Overrides Sub StopListening(ByVal source As Object)
            RemoveHandler CType(source, ISWDocument).Disposing, AddressOf Me.DeliverEvent
        End Sub
    End Class
End Namespace
