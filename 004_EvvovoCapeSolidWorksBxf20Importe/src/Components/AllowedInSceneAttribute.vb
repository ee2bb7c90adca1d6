Namespace Components
''' <summary>
''' Marks the library items and links that may be placed in the scene directly.
''' </summary>
<AttributeUsage(AttributeTargets.Class, Inherited:=False)>
Public NotInheritable Class AllowedInSceneAttribute
    Inherits Attribute
End Class
End Namespace
