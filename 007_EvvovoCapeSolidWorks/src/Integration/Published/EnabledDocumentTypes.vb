Namespace Integration.Published
''' <summary>
''' The kinds of active document with which a command is enabled.
''' </summary>
<Flags>
Public Enum EnabledDocumentTypes
    None = 0
    NoDocument = 1
    Part = 2
    Assembly = 4
    Drawing = 8
    All = NoDocument Or Part Or Assembly Or Drawing
End Enum
End Namespace
