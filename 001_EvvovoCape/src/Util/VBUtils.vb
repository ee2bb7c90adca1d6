Imports System.Runtime.InteropServices

Namespace Util
    ''' <summary>
    ''' Provides utility methods to side-step VB language restrictions.
    ''' </summary>
    Public NotInheritable Class VBUtils

#Region "Constructors"

        Private Sub New()
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Assigns the specified value to the target and returns it.
        ''' </summary>
        ''' <typeparam name="T">Any type.</typeparam>
        ''' <param name="target">Value that will be assigned.</param>
        ''' <param name="value">Value to be assigned and returned.</param>
        ''' <returns>The assigned value.</returns>
        ''' <example>
        ''' The following code assigns a <c>True</c> value to a boolean field and takes the same value to return it.
        ''' <code lang="VB">
        '''   Return Assign(_disposed, True)
        ''' </code>
        ''' </example>
        Public Overloads Shared Function Assign(Of T)(<Out()> ByRef target As T, ByVal value As T) As T
            ' target is written before the value is returned, so an assignment can be used as an
            ' expression, for example Return Assign(_disposed, True). The Out attribute lets C#
            ' callers pass an out argument.
            target = value
            Return value
        End Function

#End Region

    End Class
End Namespace
