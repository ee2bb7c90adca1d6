Imports System.Windows

Namespace Managed
    ''' <summary>
    ''' Adapts an IWeakEventListener callback into an ordinary .NET event, so code can subscribe to
    ''' DocumentDisposing when notifications come from SWDocumentDisposingEventManager.
    ''' </summary>
    Public Class SWDocumentDisposingListener
        Implements IWeakEventListener

        ''' <summary>
        ''' Raised with the sender and arguments passed on unchanged from the weak-event delivery.
        ''' </summary>
        Public Event DocumentDisposing As EventHandler(Of EventArgs)

        Public Function ReceiveWeakEvent(
           ByVal managerType As Type,
           ByVal sender As Object,
           ByVal e As EventArgs) As Boolean Implements IWeakEventListener.ReceiveWeakEvent
            ' Only events delivered by SWDocumentDisposingEventManager are re-raised; returning
            ' False reports any others as unhandled.
            If managerType Is GetType(SWDocumentDisposingEventManager) Then
                RaiseEvent DocumentDisposing(sender, e)
                ' True reports the event as handled.
                Return True
            Else
                Return False
            End If
        End Function
    End Class
End Namespace
