' Two-member enum that names either a Save mode or an Open mode.
Namespace Managed.Events
Public Enum PromptFileNameMode
    Save
    Open
End Enum
End Namespace
