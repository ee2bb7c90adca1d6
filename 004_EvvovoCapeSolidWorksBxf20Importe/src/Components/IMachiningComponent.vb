' Machining that can be referenced and described, and that either adds itself to a machining group
' builder or applies itself directly to a target part. Both paths take an optional edge and a
' SolidWorks transform.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

Namespace Components
Public Interface IMachiningComponent
    Inherits IReferenceable, IDescribable

    Sub AddToCollector(ctx As ImportContext, collector As MachiningGroupBuilder, edge As Machinings.BxfEdge?, transform As Global.SolidWorks.Interop.sldworks.IMathTransform)

    Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As Machinings.BxfEdge?, transform As Global.SolidWorks.Interop.sldworks.IMathTransform)
End Interface
End Namespace
