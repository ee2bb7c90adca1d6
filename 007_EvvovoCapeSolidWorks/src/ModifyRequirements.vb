''' <summary>
''' Represents the different requirements that must be met for this item
''' to be enabled.
''' </summary>
<Flags>
Public Enum ModifyRequirements
    ''' <summary>
    ''' Flags enum: each member is a distinct power of two and may be combined with Or. None (0) is
    ''' the empty set.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' SOLIDWORKS is ready to exit.
    ''' </summary>
    [Exit] = 1
    ''' <summary>
    ''' User selects the New item on the File menu.
    ''' </summary>
    [New] = 2
    ''' <summary>
    ''' User selects the Open item on the File menu.
    ''' </summary>
    Open = 4
    ''' <summary>
    ''' User selects the Close item on the File menu.
    ''' </summary>
    Close = 8
    ''' <summary>
    ''' User selects the Save item on the File menu.
    ''' </summary>
    Save = 16
    ''' <summary>
    ''' SOLIDWORKS is ready to print the current document.
    ''' </summary>
    Print = 32
    ''' <summary>
    ''' Document is ready to be modified.
    ''' </summary>
    Modify = 64
    ''' <summary>
    ''' Any bulk entity modification function, such as Rotate, Coil, Extrude, or Fillet, is ready to modify entities.
    ''' </summary>
    ModifyBlock = 128
    ''' <summary>
    ''' Document is ready to be modified at the view level. View settings, such as zoom factor or display mode, for example, can be set by the user.
    ''' </summary>
    ModifyView = 256
    ''' <summary>
    ''' This member is bit 512. New members must each take an unused power of two, or combined masks
    ''' can no longer be told apart.
    ''' </summary>
    ModifyComponentView = 512
    ''' <summary>
    ''' User selects the Edit&gt;Delete menu item.
    ''' </summary>
    Delete = 1024
    ''' <summary>
    ''' User activates a configuration of the current document.
    ''' </summary>
    ActivateConfig = 2048
    ''' <summary>
    ''' User changes the active document.
    ''' </summary>
    ActivateDocument = 4096
    ''' <summary>
    ''' Needs the running SolidWorks only, no document.
    ''' </summary>
    SolidWorks = 8192
End Enum
