Imports System.Globalization
Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' The length unit of a file's values: mm, cm, m or in (&lt;unit&gt;mm&lt;/unit&gt;).
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
Public Class Unit

    Public Shared ReadOnly MM As New Unit("mm")

    Public Sub New()
        Me.New("mm")
    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    <XmlText()>
    Public Property Name As String

    ''' <summary>
    ''' Converts a value in this unit to meters.
    ''' </summary>
    Public Function ToMeter(value As Double) As Double
        Select Case Name
            Case "mm"
                Return value / 1000
            Case "cm"
                Return value / 100
            Case "m"
                Return value
            Case "in"
                Return value * 0.0254
            Case Else
                Throw New InvalidOperationException(String.Format(CultureInfo.InvariantCulture, "Unknown unit '{0}'.", Name))
        End Select
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
End Namespace
