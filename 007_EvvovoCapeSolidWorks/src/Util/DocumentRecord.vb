' Presents the custom properties of a SolidWorks document as a named data record, reading and
' writing each value by name through a SolidPropertyManager. The typed setters convert values to
' forms the property manager stores, and the matching getters convert them back. Save writes the
' record by saving the whole parent document.
Imports System.Globalization

Imports Evvovo.Cape.Common.Data

Namespace Util
    ''' <summary>
    ''' Because this is a structure, a default DocumentRecord has both fields set to Nothing, and
    ''' every member then fails with NullReferenceException; only the constructor sets them.
    ''' </summary>
    Public Structure DocumentRecord
        Implements IUpdatableNamedDataRecord

        Private ReadOnly _parentDocument As SolidDocument
        Private ReadOnly _props As SolidPropertyManager

        Public Sub New(
           document As SolidDocument,
           props As SolidPropertyManager)
            If document Is Nothing Then Throw New ArgumentNullException("document")
            If props Is Nothing Then Throw New ArgumentNullException("props")

            _parentDocument = document
            _props = props
        End Sub

        ''' <summary>
        ''' The indexer maps straight to GetValue and SetValue, with no type conversion.
        ''' </summary>
        Public Property Item(name As String) As Object Implements INamedDataRecord.Item, IUpdatableNamedDataRecord.Item
            Get
                Return Me.GetValue(name)
            End Get
            Set(value As Object)
                Me.SetValue(name, value)
            End Set
        End Property

        Public Sub SetBoolean(name As String, value As Boolean) Implements IUpdatableNamedDataRecord.SetBoolean
            _props.SetValue(name, value)
        End Sub

        Public Sub SetByte(name As String, value As Byte) Implements IUpdatableNamedDataRecord.SetByte
            ' Byte and Int16 widen to Int32. Reading back narrows them again, so GetByte throws
            ' OverflowException for a stored 300 and GetInt16 does so for 40000.
            _props.SetValue(name, CInt(value))
        End Sub

        Public Sub SetChar(name As String, value As Char) Implements IUpdatableNamedDataRecord.SetChar
            ' A Char is stored as a one-character string, which GetChar reads back.
            _props.SetValue(name, value.ToString)
        End Sub

        Public Sub SetDateTime(name As String, value As Date) Implements IUpdatableNamedDataRecord.SetDateTime
            _props.SetValue(name, value)
        End Sub

        Public Sub SetDecimal(name As String, value As Decimal) Implements IUpdatableNamedDataRecord.SetDecimal
            ' Decimal and Single are stored as Double, so a Decimal with more than about 15
            ' significant digits loses its last digits on the round trip.
            _props.SetValue(name, CDbl(value))
        End Sub

        Public Sub SetDouble(name As String, value As Double) Implements IUpdatableNamedDataRecord.SetDouble
            _props.SetValue(name, value)
        End Sub

        Public Sub SetFloat(name As String, value As Single) Implements IUpdatableNamedDataRecord.SetFloat
            _props.SetValue(name, CDbl(value))
        End Sub

        Public Sub SetInt16(name As String, value As Int16) Implements IUpdatableNamedDataRecord.SetInt16
            _props.SetValue(name, CInt(value))
        End Sub

        Public Sub SetInt32(name As String, value As Int32) Implements IUpdatableNamedDataRecord.SetInt32
            _props.SetValue(name, value)
        End Sub

        Public Sub SetInt64(name As String, value As Int64) Implements IUpdatableNamedDataRecord.SetInt64
            ' Int64 is stored as an invariant-culture string, so 9007199254740993 stays exact
            ' where a Double would not. GetInt64 parses it back the same way.
            _props.SetValue(name, value.ToString(CultureInfo.InvariantCulture))
        End Sub

        Public Sub SetString(name As String, value As String) Implements IUpdatableNamedDataRecord.SetString
            _props.SetValue(name, value)
        End Sub

        Public Sub SetValue(name As String, value As Object) Implements IUpdatableNamedDataRecord.SetValue
            _props.SetValue(name, value)
        End Sub

        Public Function GetBoolean(name As String) As Boolean Implements INamedDataRecord.GetBoolean
            Return _props.GetBoolean(name)
        End Function

        Public Function GetByte(name As String) As Byte Implements INamedDataRecord.GetByte
            Return CByte(_props.GetInt32(name))
        End Function

        Public Function GetChar(name As String) As Char Implements INamedDataRecord.GetChar
            Dim propValue As String = _props.GetString(name)
            ' A Nothing or empty string reads as the null character instead of failing; more than
            ' one character throws.
            If String.IsNullOrEmpty(propValue) Then
                Return vbNullChar
            ElseIf propValue.Length = 1 Then
                Return propValue.Chars(0)
            Else
                Throw New InvalidOperationException("String is longer than one character.")
            End If
        End Function

        Public Function GetDateTime(name As String) As Date Implements INamedDataRecord.GetDateTime
            Return _props.GetDate(name)
        End Function

        Public Function GetDecimal(name As String) As Decimal Implements INamedDataRecord.GetDecimal
            Return CDec(_props.GetDouble(name))
        End Function

        Public Function GetDouble(name As String) As Double Implements INamedDataRecord.GetDouble
            Return _props.GetDouble(name)
        End Function

        Public Function GetFloat(name As String) As Single Implements INamedDataRecord.GetFloat
            ' Reads through GetDouble and narrows, so a value beyond the Single range becomes
            ' infinity.
            Return CSng(Me.GetDouble(name))
        End Function

        Public Function GetInt16(name As String) As Int16 Implements INamedDataRecord.GetInt16
            Return CShort(_props.GetInt32(name))
        End Function

        Public Function GetInt32(name As String) As Int32 Implements INamedDataRecord.GetInt32
            Return _props.GetInt32(name)
        End Function

        Public Function GetInt64(name As String) As Int64 Implements INamedDataRecord.GetInt64
            ' Parse throws FormatException for a non-integer string and ArgumentNullException for
            ' Nothing. NumberStyles.Integer accepts a leading sign and surrounding white space.
            Return Int64.Parse(_props.GetString(name), NumberStyles.Integer, CultureInfo.InvariantCulture)
        End Function

        Public Function GetString(name As String) As String Implements INamedDataRecord.GetString
            Return _props.GetString(name)
        End Function

        Public Function GetValue(name As String) As Object Implements INamedDataRecord.GetValue
            Return _props.GetValue(name)
        End Function

        Public Sub Save() Implements IUpdatableNamedDataRecord.Save
            ' Saving the record saves the whole parent document, not just its properties.
            _parentDocument.Save()
        End Sub
    End Structure
End Namespace
