Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks

Namespace Extension
    Public Module AttributeExtensions

        ''' <summary>
        ''' Gets the value of an attribute's parameter.
        ''' </summary>
        ''' <param name="attribute">The attribute to operate on.</param>
        ''' <param name="name">
        ''' The name of the parameter to return the value for.
        ''' </param>
        ''' <returns>
        ''' The value or <c>Nothing</c> if no parameter with the given name exists.
        ''' </returns>
        ''' <exception cref="System.ArgumentException">
        ''' The name is either <c>Nothing</c> or an empty string.
        ''' </exception>
        Public Function GetParameterValue(attribute As Attribute, name As String) As String
            ' Nothing and empty names raise different exception types. Both derive from
            ' ArgumentException.
            If name Is Nothing Then Throw New ArgumentNullException(NameOf(name))
            If name = String.Empty Then Throw New ArgumentException("Attribute name must not be empty.", NameOf(name))

            Dim param As Parameter = attribute.GetParameter(name)
            If param IsNot Nothing Then
                Try
                    Return param.GetStringValue()
                Finally
                    ' The parameter is released even if GetStringValue throws.
                    Marshal.ReleaseComObject(param)
                End Try
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' A missing parameter, or text Boolean.TryParse rejects, returns defaultValue. "true" and
        ''' "False" parse; "yes" and "1" give the default.
        ''' </summary>
        Public Function GetParameterValueAsBoolean(attribute As Attribute, name As String, defaultValue As Boolean) As Boolean
            Dim sValue As String = GetParameterValue(attribute, name)
            Dim lValue As Boolean
            If sValue Is Nothing OrElse Not Boolean.TryParse(sValue, lValue) Then
                lValue = defaultValue
            End If

            Return lValue
        End Function

    End Module
End Namespace
