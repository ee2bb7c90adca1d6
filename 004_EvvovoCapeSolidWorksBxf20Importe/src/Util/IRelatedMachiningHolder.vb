' Same shape as IMachiningHolder, but for related machining group links and related machining
' links.
Imports BxfSchema = Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

Namespace Util
Public Interface IRelatedMachiningHolder
    ReadOnly Property RelatedMachiningGroupLinks As IEnumerable(Of BxfSchema.MachiningGroupLink)
    ReadOnly Property RelatedMachiningLinks As IEnumerable(Of BxfSchema.MachiningLink)
End Interface
End Namespace
