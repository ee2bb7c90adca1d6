Imports System.Globalization
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Util
    ''' <summary>
    ''' Reads and writes typed custom properties through a <see cref="CustomPropertyManager"/>: each
    ''' value is stored with the SolidWorks property type of its .NET type, in invariant format.
    ''' </summary>
    Public Class SolidPropertyManager

        ''' <summary>
        ''' Every read and write goes through this manager; this class neither creates nor releases
        ''' it.
        ''' </summary>
        Private ReadOnly _propertyManager As CustomPropertyManager

        Public Sub New(propertyManager As CustomPropertyManager)
            If propertyManager Is Nothing Then Throw New ArgumentNullException(NameOf(propertyManager))
            _propertyManager = propertyManager
        End Sub

        ''' <summary>
        ''' Text is stored exactly as given, with no formatting.
        ''' </summary>
        Public Sub SetValue(name As String, value As String)
            Add(name, swCustomInfoType_e.swCustomInfoText, value)
        End Sub

        Public Sub SetValue(name As String, value As Boolean)
            ' Stored as the words "Yes" and "No"; GetBoolean turns "Yes" or "True", in any case,
            ' back into True.
            Add(name, swCustomInfoType_e.swCustomInfoYesOrNo, If(value, "Yes", "No"))
        End Sub

        Public Sub SetValue(name As String, value As Integer)
            ' The invariant culture keeps the text free of culture-specific signs and separators,
            ' and GetInt32 parses it back with the same culture.
            Add(name, swCustomInfoType_e.swCustomInfoNumber, value.ToString(CultureInfo.InvariantCulture))
        End Sub

        Public Sub SetValue(name As String, value As Double)
            ' The "R" round-trip format with the invariant culture writes a value that GetDouble
            ' parses back to the same Double, always with a dot as the decimal separator.
            Add(name, swCustomInfoType_e.swCustomInfoDouble, value.ToString("R", CultureInfo.InvariantCulture))
        End Sub

        Public Sub SetValue(name As String, value As Date)
            ' The invariant short date format drops the time of day, so GetDate returns midnight
            ' of the stored day.
            Add(name, swCustomInfoType_e.swCustomInfoDate, value.ToString("d", CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>
        ''' Stores a value of one of the types above by its own type, anything else as text.
        ''' </summary>
        Public Sub SetValue(name As String, value As Object)
            ' Each type is dispatched to its typed overload; Nothing ends in the text branch as an
            ' empty string.
            If TypeOf value Is Boolean Then
                SetValue(name, CBool(value))
            ElseIf TypeOf value Is Integer OrElse TypeOf value Is Short OrElse TypeOf value Is Byte Then
                ' Short and Byte are widened to Integer; Long and unsigned types are not listed,
                ' so they are stored as text.
                SetValue(name, CInt(value))
            ElseIf TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal Then
                ' Single and Decimal become Double, so a Decimal with more significant digits than
                ' a Double holds is rounded.
                SetValue(name, CDbl(value))
            ElseIf TypeOf value Is Date Then
                SetValue(name, CDate(value))
            Else
                SetValue(name, Convert.ToString(value, CultureInfo.InvariantCulture))
            End If
        End Sub

        Public Function GetString(name As String) As String
            Dim value As String = Nothing, resolvedValue As String = Nothing, wasResolved As Boolean
            ' Only NotPresent gives Nothing; any other result returns the value as entered, not
            ' the resolved one.
            If _propertyManager.Get5(name, False, value, resolvedValue, wasResolved) = swCustomInfoGetResult_e.swCustomInfoGetResult_NotPresent Then
                Return Nothing
            End If
            Return value
        End Function

        Public Function GetBoolean(name As String) As Boolean
            ' A missing property gives Nothing here, which matches neither string, so it reads as
            ' False.
            Dim value As String = GetString(name)
            Return String.Equals(value, "Yes", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(value, Boolean.TrueString, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function GetInt32(name As String) As Integer
            ' A missing property passes Nothing to Integer.Parse, which throws
            ' ArgumentNullException; GetDouble and GetDate behave the same way.
            Return Integer.Parse(GetString(name), CultureInfo.InvariantCulture)
        End Function

        Public Function GetDouble(name As String) As Double
            Return Double.Parse(GetString(name), CultureInfo.InvariantCulture)
        End Function

        Public Function GetDate(name As String) As Date
            Return Date.Parse(GetString(name), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The value typed by its SolidWorks property type; Nothing when the property is missing.
        ''' </summary>
        Public Function GetValue(name As String) As Object
            ' Presence is checked first, so a missing property returns Nothing instead of making a
            ' typed reader throw.
            If GetString(name) Is Nothing Then Return Nothing
            ' The type stored in SolidWorks picks the reader, not the shape of the text.
            Select Case CType(_propertyManager.GetType2(name), swCustomInfoType_e)
                Case swCustomInfoType_e.swCustomInfoYesOrNo
                    Return GetBoolean(name)
                Case swCustomInfoType_e.swCustomInfoNumber
                    Return GetInt32(name)
                Case swCustomInfoType_e.swCustomInfoDouble
                    Return GetDouble(name)
                Case swCustomInfoType_e.swCustomInfoDate
                    Return GetDate(name)
                ' Text and any other type come back as the raw string.
                Case Else
                    Return GetString(name)
            End Select
        End Function

        Private Sub Add(name As String, type As swCustomInfoType_e, value As String)
            ' With DeleteAndAdd, an existing property of the same name is replaced, even when its
            ' type differs.
            Dim result As swCustomInfoAddResult_e = CType(_propertyManager.Add3(name, type, value, swCustomPropertyAddOption_e.swCustomPropertyDeleteAndAdd), swCustomInfoAddResult_e)
            ' Any result other than AddedOrChanged throws, and the message names that result.
            If result <> swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged Then
                Throw New SolidWorksException(String.Format(CultureInfo.InvariantCulture, "Failed to set custom property '{0}': {1}.", name, result))
            End If
        End Sub
    End Class
End Namespace
