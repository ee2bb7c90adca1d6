Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("Evvovo.Cape.Test, PublicKey=0024000004800000140100000602000000240000525341310004000001000100713131f64b86d1971e64aa79ad5b008e17aef2a32b063bd62bf7e949e48e4df4523ec0872e84ab35e774a5c47841881de50d2f85ec3c6ab30b2730ef42fef46af4f2ea46510cd9b6ffe3a2e4f39c9de719ada5265433acd070a4b9f4bf6f4295cac9502b12d8dba69cba80e10d4dbb9a5b0ae730222432fbea93955b094a0f8")>

Namespace Util
    ''' <summary>
    ''' This class has no members. The assembly attribute above lets the named test assembly see
    ''' Friend members such as GetAssemblyRelativeName.
    ''' </summary>
    Friend Class NamespaceDoc
    End Class
End Namespace
