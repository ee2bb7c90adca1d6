Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet
Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' A cut of a snippet whose final size is a formula, resolved when the snippet is realized.
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=True)>
Public Class CutTemplate
    Inherits Cut
    Implements ITemplate(Of Cut)

    ''' <summary>
    ''' XmlSerializer uses this constructor. FinalSizeFormula stays Nothing until the attribute is
    ''' read.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The original size is 0 and not specified, and the final size is 0 as a placeholder. Only the
    ''' formula and the orientation carry meaning until Realize runs.
    ''' </summary>
    Public Sub New(finalSizeFormula As String, orientation As String)
        MyBase.New(0, False, 0, orientation)
        Me.FinalSizeFormula = finalSizeFormula
    End Sub

    Public Function Realize(solver As IFunctionResolver, [variant] As String) As Cut Implements ITemplate(Of Cut).Realize
        ' The final size comes only from the formula, through the solver. The template's own final
        ' size of 0 is never used.
        Dim resolvedSize As Double = SnippetUtils.ResolveFormula(solver, FinalSizeFormula)
        ' The result is a new plain Cut, so the template is left unchanged and can be realized
        ' again. For example, if the formula resolves to 450, the cut keeps the template's
        ' original size, flag and orientation and gets 450 as its final size.
        Dim result As New Cut(OriginalSize, OriginalSizeSpecified, resolvedSize, Orientation)
        ' Further values of the template are carried over to the new cut here.
        SnippetUtils.CopyBasics(Me, result)
        Return result
    End Function

    <XmlAttribute("finalSizeFormula")>
    Public Property FinalSizeFormula As String
End Class
End Namespace
