' Edge machining geometry: a start point, an orientation vector and a distance along the edge.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Components
Public Interface IEdgeMachining
    ReadOnly Property EdgeStartPoint As Coordinates

    Function GetEdgeOrientation() As Coordinates

    ReadOnly Property EdgeDistance As Double
End Interface
End Namespace
