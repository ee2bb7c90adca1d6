Namespace Integration.Published
''' <summary>
''' Marks a public Shared method of an add-in as a command that the add-in's start registers with
''' SolidWorks.
''' </summary>
<AttributeUsage(AttributeTargets.Method, AllowMultiple:=False, Inherited:=False)>
Public NotInheritable Class CallbackMethodAttribute
    Inherits Attribute

    ''' <summary>
    ''' The application name logged when the command starts (at most 20 characters); Nothing logs
    ''' nothing.
    ''' </summary>
    Public Property LoggingApplicationName As String

    ''' <summary>
    ''' The kinds of active document with which the command is enabled.
    ''' </summary>
    Public Property AllowedDocumentTypes As EnabledDocumentTypes = EnabledDocumentTypes.All

    ''' <summary>
    ''' What the command needs of SolidWorks to run.
    ''' </summary>
    Public Property Requirements As ModifyRequirements = ModifyRequirements.None
End Class
End Namespace
