' Disposable SolidDocument wrapper that can re-enable updates, save to a file and close.
Namespace Util
Public Interface IDocumentWrapper
    Inherits IDisposable

    ReadOnly Property Value As SolidDocument

    Sub EnableUpdate()
    Sub SaveTo(fileName As String)
    Sub Close(ctx As SwxContext)
End Interface
End Namespace
