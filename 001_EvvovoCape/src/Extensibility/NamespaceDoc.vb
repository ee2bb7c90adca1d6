Option Explicit On
Option Strict On
Option Infer On

Imports System

Namespace Extensibility
	''' <summary>
	''' Provides types and tools for building extendable .NET applications
	''' </summary>
	Friend Class NamespaceDoc
	End Class
End Namespace

Namespace Interop
	''' <summary>
	''' Provides utilities to simplify interaction with unmanaged interfaces.
	''' </summary>
	Friend Class NamespaceDoc

	End Class

End Namespace
