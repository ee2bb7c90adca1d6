' Presents one named configuration of a SolidDocMgrDocument as a typed, updatable named record.
' Every getter and setter forwards the stored configuration name and the property name to the
' document's configuration-level custom property methods. Setters first convert the value to
' Integer, Double, String, Boolean, Date or Object, and getters convert back. Int64 values are
' written as invariant strings and parsed back, so they are not limited to the Int32 range. Save
' forwards to the document.
Imports Evvovo.Cape.Common.Data

Namespace Util

    ''' <summary>
    ''' As a structure, a default instance has no document, so every member call on it throws
    ''' NullReferenceException. Copies share the same document reference.
    ''' </summary>
    Public Structure DocMgrConfigRecord
        Implements IUpdatableNamedDataRecord

        Private ReadOnly _document As SolidDocMgrDocument
        Private ReadOnly _config As String

        Public Sub New(document As SolidDocMgrDocument, config As String)
            If document Is Nothing Then Throw New ArgumentNullException(NameOf(document))
            ' A Nothing configuration name raises ArgumentException here, not
            ' ArgumentNullException.
            If String.IsNullOrEmpty(config) Then Throw New ArgumentException("Invalid configuration name.", NameOf(config))

            _document = document
            _config = config
        End Sub

        Public Property Item(name As String) As Object Implements INamedDataRecord.Item, IUpdatableNamedDataRecord.Item
            Get
                ' The indexer goes through the untyped GetValue and SetValue paths, not the typed
                ' ones.
                Return GetValue(name)
            End Get
            Set(ByVal value As Object)
                SetValue(name, value)
            End Set
        End Property

        ' IUpdatableNamedDataRecord

        Private Sub SetBoolean(name As String, value As Boolean) Implements IUpdatableNamedDataRecord.SetBoolean
            ' The setters are private, so callers reach them only through the
            ' IUpdatableNamedDataRecord interface.
            _document.SetCustomPropertyOnConfig(_config, name, value)
        End Sub

        Private Sub SetByte(name As String, value As Byte) Implements IUpdatableNamedDataRecord.SetByte
            ' Byte and Short are widened to Integer so they use the Int32 overload; GetByte and
            ' GetInt16 narrow them again.
            _document.SetCustomPropertyOnConfig(_config, name, CInt(value))
        End Sub

        Private Sub SetChar(name As String, value As Char) Implements IUpdatableNamedDataRecord.SetChar
            ' A Char is stored as a one-character string, which GetChar reads back.
            _document.SetCustomPropertyOnConfig(_config, name, value.ToString())
        End Sub

        Private Sub SetDateTime(name As String, value As Date) Implements IUpdatableNamedDataRecord.SetDateTime
            _document.SetCustomPropertyOnConfig(_config, name, value)
        End Sub

        Private Sub SetDecimal(name As String, value As Decimal) Implements IUpdatableNamedDataRecord.SetDecimal
            ' Decimal is narrowed to Double, so digits beyond about 15–17 significant places are
            ' rounded.
            _document.SetCustomPropertyOnConfig(_config, name, Convert.ToDouble(value))
        End Sub

        Private Sub SetDouble(name As String, value As Double) Implements IUpdatableNamedDataRecord.SetDouble
            _document.SetCustomPropertyOnConfig(_config, name, value)
        End Sub

        Private Sub SetFloat(name As String, value As Single) Implements IUpdatableNamedDataRecord.SetFloat
            _document.SetCustomPropertyOnConfig(_config, name, CDbl(value))
        End Sub

        Private Sub SetInt16(name As String, value As Short) Implements IUpdatableNamedDataRecord.SetInt16
            _document.SetCustomPropertyOnConfig(_config, name, CInt(value))
        End Sub

        Private Sub SetInt32(name As String, value As Integer) Implements IUpdatableNamedDataRecord.SetInt32
            _document.SetCustomPropertyOnConfig(_config, name, value)
        End Sub

        Private Sub SetInt64(name As String, value As Long) Implements IUpdatableNamedDataRecord.SetInt64
            ' For example, 9000000000 is written as the text "9000000000", which exceeds the Int32
            ' range that the integer overload is used for.
            _document.SetCustomPropertyOnConfig(_config, name, value.ToString(Globalization.CultureInfo.InvariantCulture))
        End Sub

        Private Sub SetString(name As String, value As String) Implements IUpdatableNamedDataRecord.SetString
            _document.SetCustomPropertyOnConfig(_config, name, value)
        End Sub

        Private Sub SetValue(name As String, value As Object) Implements IUpdatableNamedDataRecord.SetValue
            _document.SetCustomPropertyOnConfig(_config, name, value)
        End Sub

        ' INamedDataRecord

        Private Function GetBoolean(name As String) As Boolean Implements INamedDataRecord.GetBoolean
            ' When the document returns Nothing, the result is False.
            Return If(_document.GetCustomPropertyOnConfigAsBoolean(_config, name), False)
        End Function

        Private Function GetByte(name As String) As Byte Implements INamedDataRecord.GetByte
            ' CByte throws OverflowException outside 0–255; for example, a stored 300 fails.
            Return CByte(_document.GetCustomPropertyOnConfigAsInt32(_config, name))
        End Function

        Private Function GetChar(name As String) As Char Implements INamedDataRecord.GetChar
            Dim str As String = GetString(name)
            ' A missing or empty value yields character zero, and a string longer than one
            ' character throws.
            If String.IsNullOrEmpty(str) Then Return vbNullChar(0)
            If str.Length = 1 Then Return str(0)
            Throw New InvalidOperationException("String is longer than one character.")
        End Function

        Private Function GetDateTime(name As String) As Date Implements INamedDataRecord.GetDateTime
            Return _document.GetCustomPropertyOnConfigAsDate(_config, name)
        End Function

        Private Function GetDecimal(name As String) As Decimal Implements INamedDataRecord.GetDecimal
            ' Read via Double; CDec throws OverflowException for NaN or infinity.
            Return CDec(GetDouble(name))
        End Function

        Private Function GetDouble(name As String) As Double Implements INamedDataRecord.GetDouble
            ' A missing value reads as 0.
            Return If(_document.GetCustomPropertyOnConfigAsDouble(_config, name), 0)
        End Function

        Private Function GetFloat(name As String) As Single Implements INamedDataRecord.GetFloat
            Return CSng(GetDouble(name))
        End Function

        Private Function GetInt16(name As String) As Short Implements INamedDataRecord.GetInt16
            ' CShort throws OverflowException for values such as 40000.
            Return CShort(_document.GetCustomPropertyOnConfigAsInt32(_config, name))
        End Function

        Private Function GetInt32(name As String) As Integer Implements INamedDataRecord.GetInt32
            Return _document.GetCustomPropertyOnConfigAsInt32(_config, name)
        End Function

        Private Function GetInt64(name As String) As Long Implements INamedDataRecord.GetInt64
            Dim str As String = GetString(name)
            ' The string is read first so that values written by SetInt64 keep their full range;
            ' only an empty or missing string falls back to the Int32 read.
            If String.IsNullOrEmpty(str) Then Return _document.GetCustomPropertyOnConfigAsInt32(_config, name)
            ' Integer style allows a sign and surrounding spaces, so " -42 " gives -42, while
            ' "12.5" throws FormatException.
            Return Long.Parse(str, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Function GetString(name As String) As String Implements INamedDataRecord.GetString
            Return _document.GetCustomPropertyOnConfig(_config, name)
        End Function

        Private Function GetValue(name As String) As Object Implements INamedDataRecord.GetValue
            Return _document.GetCustomPropertyOnConfigAsObject(_config, name)
        End Function

        ' Methods

        Public Sub Save() Implements IUpdatableNamedDataRecord.Save
            _document.Save()
        End Sub
    End Structure

End Namespace
