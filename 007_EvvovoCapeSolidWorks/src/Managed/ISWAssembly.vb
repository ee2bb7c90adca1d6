Namespace Managed
''' <summary>
''' Assembly documents. Configuration support comes from ISWConfigurableDocument.
''' </summary>
Public Interface ISWAssembly
    Inherits ISWConfigurableDocument

    ''' <summary>
    ''' Gets the underlying SOLIDWORKS Assembly document.
    ''' </summary>
    ReadOnly Property Assembly As Global.SolidWorks.Interop.sldworks.AssemblyDoc

End Interface
End Namespace
