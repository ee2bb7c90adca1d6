' Describable item that imports itself into a document wrapper using an import context.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Namespace Components
Public Interface IImportable
    Inherits IDescribable

    Function Import(ctx As ImportContext) As IDocumentWrapper
End Interface
End Namespace
