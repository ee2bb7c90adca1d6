' Keeps one SWDocument wrapper per ModelDoc2 in a weak-value dictionary and drops each entry as
' soon as its document reports that it is disposing. Add subscribes the shared listener to the new
' value and Remove unsubscribes it before removing the entry. The listener's event calls Remove
' with the sender's Model. Dispose disposes every wrapper still held and then clears the
' dictionary.
Imports System
Imports System.Collections.Generic
Imports Evvovo.Cape.Common.Collections

Namespace Managed
Friend NotInheritable Class DocumentDictionary
    Inherits WeakValueDictionary(Of Global.SolidWorks.Interop.sldworks.ModelDoc2, SWDocument)
    Implements IDisposable

    Private WithEvents _disposingListener As New SWDocumentDisposingListener()

    Private _disposedValue As Boolean

    Public Overrides Sub Add(key As Global.SolidWorks.Interop.sldworks.ModelDoc2, value As SWDocument)
        MyBase.Add(key, value)
        SWDocumentDisposingEventManager.AddListener(value, _disposingListener)
    End Sub

    Public Overrides Function Remove(key As Global.SolidWorks.Interop.sldworks.ModelDoc2) As Boolean
        Dim value As ISWDocument = Me(key)
        If value IsNot Nothing Then
            SWDocumentDisposingEventManager.RemoveListener(value, _disposingListener)
        End If
        Return MyBase.Remove(key)
    End Function

    Private Sub DocumentDisposingHandler(sender As Object, e As System.EventArgs) Handles _disposingListener.DocumentDisposing
        Remove(CType(sender, ISWDocument).Model)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _disposedValue Then
            ' Snapshot the values first, because each doc.Dispose may raise the disposing event,
            ' whose handler calls Remove and changes the dictionary during the loop.
            Dim docs = New List(Of SWDocument)(MyBase.EnumerateValues())
            For Each doc In docs
                doc.Dispose()
            Next
            Clear()
            ' Set only after cleanup, so later calls to Dispose do nothing.
            _disposedValue = True
        End If
    End Sub

End Class
End Namespace
