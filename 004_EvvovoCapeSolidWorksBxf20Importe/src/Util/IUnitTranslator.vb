' Converts lengths, 3D and 2D coordinates, and angles into the units used on the SolidWorks side.
Namespace Util
Public Interface IUnitTranslator
    Function TranslateToSwx(value As Double) As Double
    Function TranslateToSwx(coords As Coordinates) As Coordinates
    Function TranslateToSwx(coords As Coordinates2D) As Coordinates2D

    Function TranslateAngleToSwx(angle As Double) As Double
End Interface
End Namespace
