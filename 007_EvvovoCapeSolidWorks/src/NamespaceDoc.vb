''' <summary>
''' Empty Friend class that declares no members, fields or methods.
''' </summary>
Friend Class NamespaceDoc

End Class
