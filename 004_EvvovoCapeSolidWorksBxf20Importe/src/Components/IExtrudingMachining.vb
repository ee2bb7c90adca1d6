' Sketched machining that adds a cut depth and equality comparison between such machinings.
Namespace Components
Public Interface IExtrudingMachining
    Inherits ISketchedMachining, IEquatable(Of IExtrudingMachining)

    ReadOnly Property CutDepth As Double
End Interface
End Namespace
