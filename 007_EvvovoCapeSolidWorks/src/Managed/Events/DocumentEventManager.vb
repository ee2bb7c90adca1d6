' Abstract base for the document weak event managers. It seals StartListening and StopListening,
' so subclasses hook and unhook events through StartListeningImpl and StopListeningImpl. It also
' acts as a weak event listener that can drop a disposing document from the manager.
Imports System.Windows

Namespace Managed.Events
    Public MustInherit Class DocumentEventManager
        Inherits WeakEventManager
        Implements IWeakEventListener

        Protected MustOverride Sub StartListeningImpl(ByVal source As Object)
        Protected MustOverride Sub StopListeningImpl(ByVal source As Object)

        Protected Sub New()

        End Sub

        Protected NotOverridable Overrides Sub StartListening(ByVal source As Object)
            StartListeningImpl(source)
        End Sub

        Protected NotOverridable Overrides Sub StopListening(ByVal source As Object)
            StopListeningImpl(source)
        End Sub

        <Obsolete()> _
        Private Sub DocumentDisposingHandler(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.Remove(sender)
        End Sub

        <Obsolete()> _
        Public Function ReceiveWeakEvent(ByVal managerType As Type, ByVal sender As Object, ByVal e As EventArgs) As Boolean Implements IWeakEventListener.ReceiveWeakEvent
            ' Only a notice from DocumentDisposingEventManager removes the sender's entry from
            ' this manager's table, discarding its listeners. Any other manager type returns
            ' False, meaning the event was not handled here.
            If managerType Is GetType(DocumentDisposingEventManager) Then
                MyBase.Remove(sender)
                Return True
            Else
                Return False
            End If
        End Function
    End Class
End Namespace
