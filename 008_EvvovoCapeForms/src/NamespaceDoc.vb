''' <summary>
''' An empty class, visible only within its assembly, at the root namespace level; it defines no
''' members.
''' </summary>
Friend Class NamespaceDoc
End Class
