Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' A groove of a snippet whose length is a formula, resolved when the snippet is realized.
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=True)>
Public Class GrooveTemplate
    Inherits Groove
    Implements ITemplate(Of Groove)

    ''' <summary>
    ''' XmlSerializer uses this constructor. LengthFormula stays Nothing until the attribute is
    ''' read.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The radius, depth and both orientations are fixed now. The length is 0 as a placeholder
    ''' until Realize resolves LengthFormula.
    ''' </summary>
    Public Sub New(r As Double, d As Double, lengthFormula As String, orientD As Coordinates, orientW As Coordinates)
        MyBase.New(r, d, 0, orientD, orientW)
        Me.LengthFormula = lengthFormula
    End Sub

    Public Function Realize(solver As IFunctionResolver, [variant] As String) As Groove Implements ITemplate(Of Groove).Realize
        ' The length comes only from the formula, through the solver, and never from the
        ' template's own length.
        Dim resolvedLength As Double = SnippetUtils.ResolveFormula(solver, LengthFormula)
        ' The arguments go in the same order as in the constructor above, so the realized Groove
        ' has the template's shape with only the length replaced. For example, a formula that
        ' resolves to 600 gives a groove 600 long. The template itself is not modified.
        Dim result As New Groove(Radius, Depth, resolvedLength, DepthOrientation, LengthOrientation)
        ' Further values of the template are copied onto the new groove.
        SnippetUtils.CopyBasics(Me, result)
        Return result
    End Function

    <XmlAttribute("lengthFormula")>
    Public Property LengthFormula As String
End Class
End Namespace
