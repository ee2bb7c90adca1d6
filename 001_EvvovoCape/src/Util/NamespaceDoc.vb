' Lets the test assembly reach Friend members, and declares an empty Friend class.
Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("Evvovo.Cape.Test")>

Namespace Util
    Friend Class NamespaceDoc
    End Class
End Namespace
