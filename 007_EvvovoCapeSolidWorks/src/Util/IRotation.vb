' Read-only interface that exposes three Double angles named for the X, Y and Z axes.
Namespace Util
Public Interface IRotation

    ReadOnly Property AngleX As Double
    ReadOnly Property AngleY As Double
    ReadOnly Property AngleZ As Double

End Interface
End Namespace
