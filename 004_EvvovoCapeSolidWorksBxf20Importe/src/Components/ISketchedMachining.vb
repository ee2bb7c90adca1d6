' Machining component that gives an orientation and draws its shape into a SolidWorks sketch at an
' insert point.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Components
Public Interface ISketchedMachining
    Inherits IMachiningComponent

    Function GetOrientation() As Coordinates

    Sub DrawToSketch(ctx As ImportContext, part As SolidPart, sketch As Global.SolidWorks.Interop.sldworks.ISketch, insertPoint As Coordinates)
End Interface
End Namespace
