' Source of id strings, one per CreateID call, used by IReferenceable.CreateLink.
Namespace Util
Public Interface IIDFactory
    Function CreateID() As String
End Interface
End Namespace
