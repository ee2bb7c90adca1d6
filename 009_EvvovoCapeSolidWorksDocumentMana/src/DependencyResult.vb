''' <summary>
''' The dependencies of a document: the full paths of the files it references, and what the walk
''' noticed about virtual components and references that could not be resolved.
''' </summary>
Public NotInheritable Class DependencyResult

    Friend Sub New(files As ISet(Of String), transitiveDependencies As IDictionary(Of String, ISet(Of String)),
                   containsVirtualComponents As Boolean, containsInvalidReferences As Boolean,
                   containsTransitiveNonVirtualComponents As Boolean)
        Me.Files = files
        Me.TransitiveDependencies = transitiveDependencies
        Me.ContainsVirtualComponents = containsVirtualComponents
        Me.ContainsInvalidReferences = containsInvalidReferences
        Me.ContainsTransitiveNonVirtualComponents = containsTransitiveNonVirtualComponents
    End Sub

    ''' <summary>
    ''' The full paths of the referenced files.
    ''' </summary>
    Public ReadOnly Property Files As ISet(Of String)

    ''' <summary>
    ''' Per virtual component, the file names it references.
    ''' </summary>
    Public ReadOnly Property TransitiveDependencies As IDictionary(Of String, ISet(Of String))

    Public ReadOnly Property ContainsVirtualComponents As Boolean

    Public ReadOnly Property ContainsInvalidReferences As Boolean

    ''' <summary>
    ''' True when a virtual component references a real file.
    ''' </summary>
    Public ReadOnly Property ContainsTransitiveNonVirtualComponents As Boolean
End Class
