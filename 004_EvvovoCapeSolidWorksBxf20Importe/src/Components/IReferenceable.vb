' Item with a settable id that can build a transformable referencing link from an id factory and a
' list of transformations.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Components
Public Interface IReferenceable
    Property Id As String

    Function CreateLink(idFactory As IIDFactory, ParamArray transforms As Schema.Transformation()) As Schema.ITransformableReferencingLink
End Interface
End Namespace
