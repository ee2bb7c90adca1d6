Imports System.Diagnostics
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Util
    ''' <summary>
    ''' Provides additional methods beyond the <see cref="Type"/> class.
    ''' </summary>
    Public NotInheritable Class ReflectionUtils
        ' This class contains only static members and does not need to be created.

#Region "Constructors"

        Private Sub New()
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns the MethodBase of caller.
        ''' </summary>
        ''' <returns>
        ''' The <see cref="System.Reflection.MethodBase"/> of the caller.
        ''' </returns>
        Public Shared Function GetCallingMethod() As MethodBase
            Dim trace As New StackTrace()
            ' Frame 0 is this method and frame 1 is its direct caller, so frame 2 is the method
            ' that called that caller. If JIT inlining removes a frame, the result shifts.
            Dim frame As StackFrame = trace.GetFrame(2)
            Dim method As MethodBase = frame.GetMethod()
            Return method
        End Function

        ''' <summary>
        ''' Gets the System.Type name relative to the containing assembly.
        ''' </summary>
        ''' <param name="type">The System.Type.</param>
        ''' <returns>
        ''' The System.Type name relative to the containing assembly.
        ''' </returns>
        Friend Shared Function GetAssemblyRelativeName(ByVal type As Type) As String
            ' Example: assembly name "A.B" and type "A.B.C.D" give "C.D". The prefix match ignores
            ' case.
            Dim prefix As String = type.Assembly.GetName().Name & "."
            Dim typeName As String = type.FullName
            ' A type outside its assembly's root namespace keeps its full name.
            Return If(typeName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase), typeName.Remove(0, prefix.Length), typeName)
        End Function

#End Region

    End Class
End Namespace
