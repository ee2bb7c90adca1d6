#Region "Imports statements"

Imports System.Text
Imports System.IO
Imports System.Diagnostics.CodeAnalysis
Imports Evvovo.Cape.Util

#End Region

Namespace IO

' ReSharper disable RedundantBaseQualifier
''' <summary>
'''   Represents a writer that outputs a strem in comma separated value (CSV) format. This class provides all feature the <see
'''    cref = "StreamWriter" /> has, except that the CSV content is qouted and values are
'''   separated by semicolon.
''' </summary>
<SuppressMessage("Microsoft.Maintainability", "CA1506: Avoid excessive class coupling")>
Public Class CsvWriter
    Inherits StreamWriter
    ' ReSharper restore RedundantBaseQualifier
#Region "Constructors"

    ''' <summary>
    '''   Creates a new instance of the <see cref = "CsvWriter" /> for the file that <paramref
    '''    name = "path" /> specifies.
    ''' </summary>
    ''' <param name = "path">
    ''' The complete file path to write to. This can be a string like "C:\Temp\file.csv"
    ''' or any other expression that evaluates to one. Cannot be an empty string or only
    '''   white
    ''' space.
    ''' </param>
    <SuppressMessage("Microsoft.Design", "CA1054: UriParametersShouldNotBeStrings")>
    Public Sub New(ByVal path As String)
        ' StreamWriter's own defaults apply here, including UTF-8 without a byte order mark.
        MyBase.New(path)
    End Sub

    ''' <summary>
    '''   Creates a new instance of the <see cref = "CsvWriter" /> for the file that <paramref
    '''    name = "path" /> specifies. Optionally appends to the file if it exists.
    ''' </summary>
    ''' <param name = "path">
    ''' The complete file path to write to. This can be a string like "C:\Temp\file.csv"
    ''' or any other expression that evaluates to one. Cannot be an empty string or only
    '''   white
    ''' space.
    ''' </param>
    ''' <param name = "append">
    ''' Determines whether data is appended to the file. If the file exists and <paramref
    '''    name = "append" /> is False, the file is overwritten. If the file exists and
    ''' <paramref
    '''   name = "append" /> is True, the data is appended to the file. Otherwise, a new
    ''' file is created.
    ''' </param>
    <SuppressMessage("Microsoft.Design", "CA1054: UriParametersShouldNotBeStrings")>
    Public Sub New(ByVal path As String, ByVal append As Boolean)
        MyBase.New(path, append)
    End Sub

    ''' <summary>
    '''   Creates a new instance of the <see cref = "CsvWriter" /> for the file that <paramref
    '''    name = "path" /> specifies. Optionally appends to the file if it exists and
    ''' specifies
    '''   which <paramref name = "encoding" /> to use while reading the file.
    ''' </summary>
    ''' <param name = "path">
    ''' The complete file path to write to. This can be a string like "C:\Temp\file.csv"
    ''' or any other expression that evaluates to one. Cannot be an empty string or only
    '''   white
    ''' space.
    ''' </param>
    ''' <param name = "append">
    ''' Determines whether data is appended to the file. If the file exists and <paramref
    '''    name = "append" /> is False, the file is overwritten. If the file exists and
    ''' <paramref
    '''   name = "append" /> is True, the data is appended to the file. Otherwise, a new
    ''' file is created.
    ''' </param>
    ''' <param name = "encoding">
    ''' The character <paramref name = "encoding" /> to use. This may be NULL (Visual
    ''' Basic: Nothing).
    ''' </param>
    ''' <exception cref = "ArgumentException">path is an empty string ("").</exception>
    ''' <exception cref = "ArgumentNullException">path is null reference (Nothing in Visual Basic).</exception>
    ''' <exception cref = "System.Security.SecurityException">
    ''' The caller does not have
    ''' the required permissions.
    ''' </exception>
    ''' <exception cref = "DirectoryNotFoundException">
    ''' path is an invalid path (for example,
    ''' it is on an unmapped drive).
    ''' </exception>
    ''' <exception cref = "UnauthorizedAccessException">
    ''' Access is denied to the specified file.
    '''   path
    ''' represents a directory or is read-only.
    ''' </exception>
    ''' <exception cref = "IOException">path includes an incorrect or invalid syntax for file name, directory name, or volume
    ''' label
    ''' syntax.</exception>
    <SuppressMessage("Microsoft.Design", "CA1054: UriParametersShouldNotBeStrings")>
    Public Sub New(ByVal path As String, ByVal append As Boolean, ByVal encoding As Encoding)
        MyBase.New(path, append, encoding)
    End Sub

    ''' <summary>
    '''   Creates a new instance of the <see cref = "CsvWriter" /> for the specified <paramref name = "stream" />.
    ''' </summary>
    ''' <param name = "stream">
    '''   The <see cref = "Stream" /> to write to. It must have write permission. Cannot be
    '''   null
    ''' (Visual Basic: Nothing).
    ''' </param>
    ''' <exception cref = "ArgumentException">Stream is not writable.</exception>
    ''' <exception cref = "ArgumentNullException">stream is null reference (Nothing in Visual Basic).</exception>
    Public Sub New(ByVal stream As Stream)
        MyBase.New(stream)
    End Sub

    ''' <summary>
    '''   Creates a new instance of the <see cref = "CsvWriter" /> for the specified <paramref name = "stream" />,
    ''' in the specified <paramref name = "encoding" />.
    ''' </summary>
    ''' <param name = "stream">
    '''   The <see cref = "Stream" /> to write to. It must have write permission. Cannot be
    '''   null
    ''' (Visual Basic: Nothing)
    ''' </param>
    ''' <param name = "encoding">
    '''   The <see cref = "Encoding" /> to use. This can be null (Visual Basic: Nothing).
    ''' </param>
    Public Sub New(ByVal stream As Stream, ByVal encoding As Encoding)
        MyBase.New(stream, encoding)
    End Sub

#End Region

    ''' <summary>
    '''   Start a new value.
    ''' </summary>
    Private Sub WriteStartValue()

        ' MyBase goes straight to StreamWriter, so the quote is written raw and does not re-enter
        ' the overridden Write methods.
        MyBase.Write(""""c)
    End Sub

    ''' <summary>
    '''   End the current value.
    ''' </summary>
    Private Sub WriteEndValue()

        ' Every field ends with a closing quote and a semicolon, so each row ends with a trailing
        ' ";" before its line break.
        MyBase.Write(""";")
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Boolean)

        MyBase.Write(value.ToString())
    End Sub


    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon
    '''   or considering double quotes in the value.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Char)
        ' A quote inside a value is doubled, as CSV expects inside a quoted field. Example: 'a"b'
        ' becomes 'a""b'. Semicolons and line breaks are left as they are, since the field is
        ' quoted.
        If value = """"c Then

            MyBase.Write("""""")
        Else

            MyBase.Write(value)
        End If
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon
    '''   or considering double quotes in the value.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal buffer As Char())
        If (Not buffer Is Nothing) Then
            For Each c As Char In buffer
                Me.WriteValue(c)
            Next
        Else
            MyBase.Write(buffer)
        End If
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon
    '''   or considering double quotes in the value.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal buffer As Char(), ByVal index As Integer, ByVal count As Integer)
        If (Not buffer Is Nothing) Then
            If (index < 0) Then
                Throw New ArgumentOutOfRangeException("index")
            End If
            ' A negative count is rejected here, while a count of zero writes an empty slice
            ' through this overload.
            If (count < 0) Then
                Throw New ArgumentOutOfRangeException("count")
            End If
            ' The slice must fit inside the buffer. Example: with Length 5 and index 3, count may
            ' be at most 2.
            If ((buffer.Length - index) < count) Then
                Throw New ArgumentException("buffer.Length - index < count")
            End If

            ' Characters go through WriteValue(Char) one at a time so that each quote gets
            ' doubled.
            For i As Integer = index To (index + count) - 1
                Me.WriteValue(buffer(i))
            Next
        Else
            Throw New ArgumentNullException("buffer")
        End If
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Decimal)

        MyBase.Write(value.ToString(FormatProvider))
    End Sub


    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Double)
        MyBase.Write(value.ToString(FormatProvider))
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Integer)
        MyBase.Write(value.ToString(FormatProvider))
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Long)
        MyBase.Write(value.ToString(FormatProvider))
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Object)
        MyBase.Write(String.Format(FormatProvider, "{0}", value))
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As Single)
        MyBase.Write(value.ToString(FormatProvider))
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    <CLSCompliant(False)>
    Public Overloads Sub WriteValue(ByVal value As UInteger)
        MyBase.Write(value.ToString(FormatProvider))
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon.
    ''' </summary>
    <CLSCompliant(False)>
    Public Overloads Sub WriteValue(ByVal value As ULong)
        MyBase.Write(value.ToString(FormatProvider))
    End Sub

    ''' <summary>
    '''   Write a value to the strem, without prenending the double qoute and the semicolon
    '''   or considering double quotes in the value.
    ''' </summary>
    Public Overloads Sub WriteValue(ByVal value As String)
        If (Not value Is Nothing) Then
            ' Nothing writes no text, so Write(Nothing) produces an empty field '"";'.
            MyBase.Write(value.Replace("""", """"""))
        Else
            MyBase.Write(value)
        End If
    End Sub

    ''' <summary>
    '''   Formats and writes a value to the stream, without prenending the double qoute and
    '''   the semicolon.
    ''' </summary>
    ''' <param name = "format">A format string (<see cref = "String.Format" />.</param>
    ''' <param name = "arg0">An argument to write to the text stream.</param>
    Public Overloads Sub WriteValue(ByVal format As String, ByVal arg0 As Object)
        MyBase.Write(String.Format(FormatProvider, format, arg0))
    End Sub

    ''' <summary>
    '''   Formats and writes two values to the stream, without prenending the double qoute
    '''   and the semicolon.
    ''' </summary>
    ''' <param name = "format">A format string (<see cref = "String.Format" />.</param>
    ''' <param name = "arg0">The first argument to write to the text stream.</param>
    ''' <param name = "arg1">The second argument to write to the output stream.</param>
    Public Overloads Sub WriteValue(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object)
        MyBase.Write(String.Format(FormatProvider, format, arg0, arg1))
    End Sub

    ''' <summary>
    '''   Formats and writes three values to the stream, without prenending the double qoute
    '''   and the semicolon.
    ''' </summary>
    ''' <param name = "format">A format string (<see cref = "String.Format" />.</param>
    ''' <param name = "arg0">The first argument to write to the text stream.</param>
    ''' <param name = "arg1">The second argument to write to the text stream.</param>
    ''' <param name = "arg2">The third argument to write to the text stream.</param>
    Public Overloads Sub WriteValue(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As _
        Object)
        MyBase.Write(String.Format(FormatProvider, format, arg0, arg1, arg2))
    End Sub

    ''' <summary>
    '''   Formats and writes a value to the stream, without prenending the double qoute and
    '''   the semicolon.
    ''' </summary>
    ''' <param name = "format">A format string (<see cref = "String.Format" />.</param>
    ''' <param name = "arg">An argument to write to the text stream.</param>
    Public Overloads Sub WriteValue(ByVal format As String, ByVal ParamArray arg As Object())
        MyBase.Write(String.Format(FormatProvider, format, arg))
    End Sub

    ''' <summary>
    '''   Writes a character to the stream, prepended by a double qoute.
    ''' </summary>
    ''' <param name = "value">The character to write to the text stream.</param>
    Public Overrides Sub Write(ByVal value As Char)
        ' The order is opening quote, escaped content, then closing quote plus semicolon. Dropping
        ' either wrapper would merge fields. Example: Write("x") then Write("y") gives '"x";"y";'.
        WriteStartValue()
        WriteValue(value)
        WriteEndValue()
    End Sub

    ''' <summary>
    '''   Writes a character array to the stream, prepended by a double qoute.
    ''' </summary>
    ''' <param name = "buffer">
    '''   A character array containing the data to write. This can be null.
    ''' </param>
    Public Overrides Sub Write(ByVal buffer As Char())
        WriteStartValue()
        WriteValue(buffer)
        WriteEndValue()
    End Sub

    ''' <summary>
    '''   Writes a character array to the stream, prepended by a double qoute.
    ''' </summary>
    ''' <param name = "buffer">
    '''   A character array containing the data to write. This can be null.
    ''' </param>
    ''' <param name = "index">The character position in the buffer at which to start retrieving data.</param>
    ''' <param name = "count">The number of characters to write.</param>
    Public Overrides Sub Write(ByVal buffer As Char(), ByVal index As Integer, ByVal count As Integer)
        ' A bad index or count throws after the opening quote is already written, leaving an
        ' unclosed field in the output.
        WriteStartValue()
        WriteValue(buffer, index, count)
        WriteEndValue()
    End Sub

    ''' <summary>
    '''   Writes a string to the stream, prepended by a double qoute.
    ''' </summary>
    ''' <param name = "value">The string to write. If <paramref name = "value" /> is null, nothing is written.</param>
    Public Overrides Sub Write(ByVal value As String)
        WriteStartValue()
        WriteValue(value)
        WriteEndValue()
    End Sub

    Public Overrides Sub WriteLine()
        ' The line break is written without quotes so it ends the row instead of becoming a field.
        ' Example: Write("a"), Write("b"), WriteLine() gives '"a";"b";' and a newline.
        WriteValue(Environment.NewLine)
    End Sub

    Public Overrides Sub WriteLine(ByVal value As String)
        WriteStartValue()
        WriteValue(value)
        WriteEndValue()
        ' Writes the value as a last field, then ends the row. Example: WriteLine("x") gives
        ' '"x";' and a newline.
        WriteLine()
    End Sub

    Public Overrides Sub WriteLine(ByVal value As Char)
        WriteStartValue()
        WriteValue(value)
        WriteEndValue()
        WriteLine()
    End Sub

End Class
End Namespace
