Namespace Managed
''' <summary>
''' Inherits ISWDocument directly, so unlike parts and assemblies it has no configuration contract.
''' </summary>
Public Interface ISWDrawing
    Inherits ISWDocument

    ''' <summary>
    ''' Gets the underlying SOLIDWORKS Drawing document.
    ''' </summary>
    ReadOnly Property Drawing As Global.SolidWorks.Interop.sldworks.DrawingDoc

End Interface
End Namespace
