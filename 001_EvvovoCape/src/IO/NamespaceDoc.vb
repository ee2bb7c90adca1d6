Namespace IO
''' <summary>
''' Empty Friend class with no members in the Evvovo.Cape.IO namespace.
''' </summary>
Friend Class NamespaceDoc
End Class
End Namespace
