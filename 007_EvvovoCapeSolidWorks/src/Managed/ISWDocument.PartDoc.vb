Namespace Managed
''' <summary>
''' Part documents. Like ISWAssembly, configuration support comes from ISWConfigurableDocument.
''' </summary>
Public Interface ISWPart
    Inherits ISWConfigurableDocument

    ''' <summary>
    ''' Gets the underlying SOLIDWORKS Part document.
    ''' </summary>
    ReadOnly Property Part As Global.SolidWorks.Interop.sldworks.PartDoc

End Interface
End Namespace
