Imports System.Runtime.CompilerServices
Imports System.Text

Namespace Util
    ''' <summary>
    ''' Utility methods for strings.
    ''' </summary>
    Public Module StringUtils

        ''' <summary>
        ''' Removes all occurences of specified characters.
        ''' </summary>
        ''' <param name="text">Text to remove all specified characters.</param>
        ''' <param name="chars">Array of characters to remove.</param>
        ''' <returns>
        ''' A new <see cref="String"/> with the specified characters removed
        ''' or <see cref="String.Empty"/>.
        ''' </returns>
        Public Function Remove(ByVal text As String, ByVal ParamArray chars() As Char) As String
            If chars Is Nothing Then Throw New ArgumentNullException("chars")

            ' A Char array implements IList(Of Char), so this cast hands the work to the list
            ' overload below.
            Return Remove(text, CType(chars, IList(Of Char)))
        End Function

        ''' <summary>
        ''' Removes all occurences of specified characters.
        ''' </summary>
        ''' <param name="text">Text to remove all specified characters.</param>
        ''' <param name="chars">Array of characters to remove.</param>
        ''' <returns>
        ''' A new <see cref="String"/> with the specified characters removed
        ''' or <see cref="String.Empty"/>.
        ''' </returns>
        Public Function Remove(ByVal text As String, ByVal chars As IList(Of Char)) As String
            If chars Is Nothing Then Throw New ArgumentNullException("chars")

            Dim builder As New StringBuilder()

            ' If text is Nothing, enumerating it throws. An empty text gives an empty string.
            ' Contains is a linear search, so the cost grows with text length times chars count.
            For Each c As Char In text
                If (Not chars.Contains(c)) Then
                    builder.Append(c)
                End If
            Next

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Calculates a valid EAN13 checksum digit based on the specified digit characters.
        ''' </summary>
        ''' <param name="digits">Characters to calculate checksum from.</param>
        ''' <returns>Calculated checksum result.</returns>
        Public Function CalculateChecksumEan13(ByVal digits As String) As Integer
            'Calc Checksum
            'Sum digits at even places (from first) * 3
            'Sum digits at not even place (from first)
            'Add both sums
            'Calc Modulo with 10
            Dim sum As Integer = 0
            Dim i As Integer = 0
            For Each c As Char In digits
                ' Char.GetNumericValue returns -1 for characters that are not digits, and that -1
                ' is summed as it is. Callers must pass digits only.
                Dim num As Integer = CType(Char.GetNumericValue(c), Integer)
                ' The index starts at 0, so the 1st, 3rd and following characters have weight 1
                ' and the 2nd, 4th and following have weight 3. Pass the 12 data digits without
                ' the check digit.
                If (i Mod 2 = 0) Then
                    sum += num
                Else
                    sum += num * 3
                End If
                i += 1
            Next
            Dim checksum As Integer = sum Mod 10
            ' A sum that divides evenly by 10 gives 0, not 10. Example: "400638133393" sums to 89,
            ' and 89 Mod 10 = 9, so the check digit is 10 - 9 = 1.
            If (checksum <> 0) Then
                checksum = 10 - checksum
            End If
            Return checksum
        End Function

        ''' <summary>
        ''' Replaces all occurences of a specified string with another string.
        ''' </summary>
        ''' <param name="text">The text.</param>
        ''' <param name="oldValue">The old string.</param>
        ''' <param name="newValue">The new string.</param>
        ''' <param name="comparison">One of the enumeration values.</param>
        ''' <returns>A <see cref="String"/> with all occurences of old string replaced by the new string.</returns>
        ''' <exception cref="ArgumentNullException">if <paramref name="oldValue"/> is a null reference.</exception>
        Public Function Replace(ByVal text As String, ByVal oldValue As String, ByVal newValue As String, ByVal comparison As StringComparison) As String
            If oldValue Is Nothing Then Throw New ArgumentNullException("oldValue")
            ' An empty oldValue would match at the same index every time and the loop below would
            ' never advance.
            If oldValue.Length = 0 Then Throw New ArgumentException("oldValue is empty.", "oldValue")

            ' If text is Nothing, this call throws.
            Dim index As Integer = text.IndexOf(oldValue, comparison)
            If (index < 0) Then
                ' When nothing matches, the same string instance is returned.
                Return text
            End If

            Dim startIndex As Integer = 0
            Dim builder As New StringBuilder()
            While (index >= 0)
                builder.Append(text.Substring(startIndex, index - startIndex))
                ' The search resumes after the whole match, so matches never overlap. Example:
                ' replacing "aa" with "b" in "aaa" gives "ba".
                startIndex = index + oldValue.Length
                ' A Nothing newValue appends nothing, so that case removes the matches.
                builder.Append(newValue)
                index = text.IndexOf(oldValue, startIndex, comparison)
            End While
            If (startIndex < text.Length) Then
                builder.Append(text.Substring(startIndex))
            End If

            Return builder.ToString()
        End Function

    End Module
End Namespace
