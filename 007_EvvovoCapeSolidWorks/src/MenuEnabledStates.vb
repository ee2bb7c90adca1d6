''' <summary>
''' Represents the enable states available for a command (or item in a command group).
''' </summary>
<Flags>
Public Enum MenuEnabledStates
    ''' <summary>
    ''' Item is disabled (grayed-out).
    ''' </summary>
    Disabled = 0
    ''' <summary>
    ''' Item is enabled.
    ''' </summary>
    Enabled = 1
    ''' <summary>
    ''' Item is checked (i.e. selected).
    ''' </summary>
    Checked = 2
End Enum
