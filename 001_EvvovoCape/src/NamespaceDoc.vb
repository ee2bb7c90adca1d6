''' <summary>
''' It has no members and exists only to carry namespace documentation.
''' </summary>
Friend Class NamespaceDoc
    ' This NamespaceDoc class is used by the NDoc3 library to generate
    ' namespace comments in the help file.
End Class
