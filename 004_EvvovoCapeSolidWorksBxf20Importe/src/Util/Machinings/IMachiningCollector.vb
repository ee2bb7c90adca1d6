' Disposable collector that gathers machinings, each with an optional edge and a transform. It
' reports how many it holds and a display name for its item type, then applies everything gathered
' to a target part in one ApplyTo call.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports SW = SolidWorks.Interop.sldworks
Imports BxfSchema = Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

Namespace Util.Machinings
Friend Interface IMachiningCollector
    Inherits IDisposable

    ReadOnly Property ItemTypeDisplayName As String

    ReadOnly Property Count As Integer

    Function Add(ctx As ImportContext, machining As IMachiningComponent, edge As BxfEdge?, transform As SW.IMathTransform) As Boolean

    Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart)
End Interface
End Namespace
