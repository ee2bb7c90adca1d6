' Component contract: import status, import into a document wrapper, and a runtime type check.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Components
Public Interface IComponentInstance
    ReadOnly Property IsImported As Boolean

    Function ImportOnce(ctx As ImportContext) As IDocumentWrapper

    Sub EnsureType(expectedType As Type)
End Interface
End Namespace
