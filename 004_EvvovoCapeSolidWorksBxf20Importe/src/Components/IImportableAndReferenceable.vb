Namespace Components
''' <summary>
''' A library item that can be imported and linked to.
''' </summary>
Public Interface IImportableAndReferenceable
    Inherits IImportable, IReferenceable
End Interface
End Namespace
