' Forwards a SolidWorks document's destroy notification to an SWDocument without keeping that
' SWDocument alive. The base class holds the COM document strongly and the listener only through a
' WeakReference. Each subclass casts Source to PartDoc, AssemblyDoc or DrawingDoc to hook
' DestroyNotify2 to the shared DestroyHandler. Callers use Attach to start listening and Dettach
' to stop. On a real destroy the handler disposes the listener if it still exists, or unhooks
' itself if it has already been collected.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Managed
    Friend MustInherit Class DisposeEventWrapper

        Private _eventSource As ModelDoc2
        ''' <summary>
        ''' Held weakly so that this subscription to the COM document does not stop the SWDocument
        ''' from being garbage-collected.
        ''' </summary>
        Private _weakRef As WeakReference(Of SWDocument)


        Public Sub New(eventSource As ModelDoc2, listener As SWDocument)
            If eventSource Is Nothing Then Throw New ArgumentNullException(NameOf(eventSource))
            If listener Is Nothing Then Throw New ArgumentNullException(NameOf(listener))
            _eventSource = eventSource
            _weakRef = New WeakReference(Of SWDocument)(listener)
        End Sub


        Public ReadOnly Property Source As ModelDoc2
            Get
                Return _eventSource
            End Get
        End Property


        Protected MustOverride Sub AttachDestroyHandler()

        Protected MustOverride Sub DettachDestroyhandler()

        ''' <summary>
        ''' Other destroy types, such as a hidden window, are ignored; only swDestroyNotifyDestroy
        ''' acts, and 0 is returned in every case.
        ''' </summary>
        Protected Function DestroyHandler(destroyType As Integer) As Integer
            If destroyType = swDestroyNotifyType_e.swDestroyNotifyDestroy Then
                Dim document As SWDocument = Nothing
                _weakRef.TryGetTarget(document)
                If document IsNot Nothing Then
                    document.Dispose()
                Else
                    ' The listener is gone, so the handler removes itself instead of staying
                    ' attached to a document nobody tracks.
                    Dettach()
                End If
            End If

            Return 0
        End Function


        Public Sub Attach()
            AttachDestroyHandler()
        End Sub

        Public Sub Dettach()
            DettachDestroyhandler()
        End Sub

    End Class


    Friend Class PartDisposeEventWrapper
        Inherits DisposeEventWrapper

        Public Sub New(eventSource As ModelDoc2, listener As SWDocument)
            MyBase.New(eventSource, listener)
        End Sub


        Protected Overrides Sub AttachDestroyHandler()
            ' Source must be a PartDoc here, or the cast throws InvalidCastException; the assembly
            ' and drawing wrappers below have the same requirement for their own types.
            AddHandler CType(Source, PartDoc).DestroyNotify2, AddressOf DestroyHandler
        End Sub

        Protected Overrides Sub DettachDestroyhandler()
            RemoveHandler CType(Source, PartDoc).DestroyNotify2, AddressOf DestroyHandler
        End Sub

    End Class


    Friend Class AssemblyDisposeEventWrapper
        Inherits DisposeEventWrapper

        Public Sub New(eventSource As ModelDoc2, listener As SWDocument)
            MyBase.New(eventSource, listener)
        End Sub


        Protected Overrides Sub AttachDestroyHandler()
            AddHandler CType(Source, AssemblyDoc).DestroyNotify2, AddressOf DestroyHandler
        End Sub

        Protected Overrides Sub DettachDestroyhandler()
            RemoveHandler CType(Source, AssemblyDoc).DestroyNotify2, AddressOf DestroyHandler
        End Sub

    End Class


    Friend Class DrawingDisposeEventWrapper
        Inherits DisposeEventWrapper

        Public Sub New(eventSource As ModelDoc2, listener As SWDocument)
            MyBase.New(eventSource, listener)
        End Sub


        Protected Overrides Sub AttachDestroyHandler()
            AddHandler CType(Source, DrawingDoc).DestroyNotify2, AddressOf DestroyHandler
        End Sub

        Protected Overrides Sub DettachDestroyhandler()
            RemoveHandler CType(Source, DrawingDoc).DestroyNotify2, AddressOf DestroyHandler
        End Sub

    End Class

End Namespace
