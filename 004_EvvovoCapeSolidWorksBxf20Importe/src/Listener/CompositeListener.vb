' Fans every import-listener callback out to a list of child listeners, so several listeners can
' be driven as one. The class is itself a collection, so children are added with Add, called in
' the order they were added, and found by type with GetListener. Dispose disposes each child and
' then empties the list, so later callbacks reach no child.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports System.Collections.ObjectModel


Namespace Listener
    Public Class CompositeListener
        Inherits Collection(Of IImportListener)
        Implements IImportListener
        Private _disposedValue As Boolean


        ''' <summary>
        ''' Returns the first child whose runtime type is the given type or derives from or
        ''' implements it. For example, asking for GetType(ImportListener) returns the first child
        ''' that inherits ImportListener. Returns Nothing when no child matches or the list is
        ''' empty.
        ''' </summary>
        Public Function GetListener(listenerType As Type) As IImportListener
            If listenerType Is Nothing Then Throw New ArgumentNullException(NameOf(listenerType))
            For Each listener As IImportListener In Me
                If listenerType.IsAssignableFrom(listener.GetType()) Then Return listener
            Next
            Return Nothing
        End Function


        Public Overridable Sub OnFinished(ctx As ImportContext) Implements IImportListener.OnFinished
            ' Children are called in insertion order; an exception thrown by one child ends the
            ' loop, so the children after it are not called.
            For Each listener As IImportListener In Me
                listener.OnFinished(ctx)
            Next
        End Sub

        Public Overridable Sub OnEndImport(ctx As ImportContext, imported As IDescribable, success As Boolean, cause As Exception) Implements IImportListener.OnEndImport
            For Each listener As IImportListener In Me
                listener.OnEndImport(ctx, imported, success, cause)
            Next
        End Sub

        Public Overridable Sub OnStart(ctx As ImportContext) Implements IImportListener.OnStart
            For Each listener As IImportListener In Me
                listener.OnStart(ctx)
            Next
        End Sub

        Public Overridable Sub OnLog(level As MessageLevel, message As String, cause As Exception) Implements IImportListener.OnLog
            For Each listener As IImportListener In Me
                listener.OnLog(level, message, cause)
            Next
        End Sub

        Public Overridable Sub OnImportCanceled(ctx As ImportContext) Implements IImportListener.OnImportCanceled
            For Each listener As IImportListener In Me
                listener.OnImportCanceled(ctx)
            Next
        End Sub

        Public Overridable Sub OnBeginImport(ctx As ImportContext, imported As IDescribable) Implements IImportListener.OnBeginImport
            For Each listener As IImportListener In Me
                listener.OnBeginImport(ctx, imported)
            Next
        End Sub

        ''' <summary>
        ''' Children are disposed only on an explicit Dispose call (disposing = True), and
        ''' _disposedValue keeps a second call from disposing them twice.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._disposedValue Then
                If disposing Then
                    For Each listener As IImportListener In Me
                        listener.Dispose()
                    Next
                    ' Emptying the list after disposing means any later callback reaches no
                    ' disposed child.
                    Clear()
                End If
            End If

            Me._disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class


End Namespace
