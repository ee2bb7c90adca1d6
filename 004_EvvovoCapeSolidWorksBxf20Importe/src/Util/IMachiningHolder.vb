' Item exposing its machining group links and single machining links as two separate enumerations.
Imports BxfSchema = Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

Namespace Util
Public Interface IMachiningHolder
    ReadOnly Property MachiningGroupLinks As IEnumerable(Of BxfSchema.MachiningGroupLink)
    ReadOnly Property MachiningLinks As IEnumerable(Of BxfSchema.MachiningLink)
End Interface
End Namespace
