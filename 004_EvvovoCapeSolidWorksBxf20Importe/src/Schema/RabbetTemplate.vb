' Rabbet template whose length is a formula rather than a number. The template stores the formula
' text, and Realize resolves it through the given resolver into a concrete Rabbet. Radius, depth
' and both orientations pass through unchanged, while the length held in the base stays 0 inside
' the template.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports System.Xml.Serialization

Namespace Schema
<Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=True)>
Public Class RabbetTemplate
    Inherits Rabbet
    Implements ITemplate(Of Rabbet)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private lengthFormulaField As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The base receives length 0, because the real length exists only after Realize resolves
    ''' LengthFormula.
    ''' </summary>
    Public Sub New(r As Double, d As Double, lengthFormula As String, orientD As Coordinates, orientW As Coordinates)
        MyBase.New(r, d, 0, orientD, orientW)
        Me.LengthFormula = lengthFormula
    End Sub

    ''' <summary>
    ''' Protected overload that passes the orientations as text to the matching base constructor.
    ''' </summary>
    Protected Sub New(r As Double, d As Double, lengthFormula As String, orientD As String, orientW As String)
        MyBase.New(r, d, 0, orientD, orientW)
        Me.LengthFormula = lengthFormula
    End Sub

    Public Function Realize(solver As IFunctionResolver, [variant] As String) As Rabbet Implements ITemplate(Of Rabbet).Realize
        ' The formula is resolved first, so if SnippetUtils.ResolveFormula throws, no Rabbet is
        ' built.
        Dim resolvedLength As Double = SnippetUtils.ResolveFormula(solver, LengthFormula)
        Dim result As New Rabbet(Radius, Depth, resolvedLength, DepthOrientation, LengthOrientation)
        ' SnippetUtils.CopyBasics runs after construction, so shared base data from the template
        ' is carried onto the realized rabbet.
        SnippetUtils.CopyBasics(Me, result)
        Return result
    End Function

    ''' <summary>Expression used to calculate length</summary>
    <XmlAttribute("lengthFormula")>
    Public Property LengthFormula As String
        Get
            Return Me.lengthFormulaField
        End Get
        Set(value As String)
            Me.lengthFormulaField = value
        End Set
    End Property
End Class
End Namespace
