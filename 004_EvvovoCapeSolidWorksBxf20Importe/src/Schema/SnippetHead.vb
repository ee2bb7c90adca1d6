' Head variant for snippets that adds a snippet format version and can realize itself into a plain
' Head. Realize copies the scalar header fields one by one. SnippetVersion and Parameters are not
' copied, so the realized head keeps the empty parameter list its own constructor creates.
Imports System.Globalization
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet

Namespace Schema
<Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=True)>
Public Class SnippetHead
    Inherits Head
    Implements ITemplate(Of Head)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private snippetVersionField As SnippetVersion

    ''' <summary>
    ''' Head's parameterless constructor runs implicitly first, creating the parameter list and a
    ''' Unit. This line then assigns yet another new Unit.
    ''' </summary>
    Public Sub New()
        Me.Unit = New Unit()
    End Sub

    ''' <summary>
    ''' Initializes a standard head for export.
    ''' </summary>
    Public Sub New(unit As Unit)
        ' set default parameters
        Dim currentCultureInfo = CultureInfo.CurrentCulture
        ' Head's parameterless constructor has already run, so the parameter list exists and its
        ' Unit is replaced below. The defaults mirror Head(unit), with SnippetVersion added.
        Me.Language = currentCultureInfo.TwoLetterISOLanguageName
        Me.Date = Date.Now
        Me.DateSpecified = True
        Me.Author = Environment.UserName

        Me.Unit = unit
        Me.Version = VersionType.Item220
        Me.SnippetVersion = Schema.SnippetVersion.Item220
    End Sub

    Public Function Realize(solver As IFunctionResolver, [variant] As String) As Head Implements ITemplate(Of Head).Realize
        ' Because the result comes from Head's parameterless constructor, DateSpecified must be
        ' copied explicitly, or the copied date would not be written.
        Return New Head With {
            .AngularUnit = Me.AngularUnit,
            .Author = Me.Author,
            .Copyright = Me.Copyright,
            .Country = Me.Country,
            .Date = Me.Date,
            .DateSpecified = Me.DateSpecified,
            .Language = Me.Language,
            .Unit = Me.Unit,
            .Version = Me.Version
        }
    End Function

    <XmlElement("snippetVersion")>
    Public Property SnippetVersion As SnippetVersion
        Get
            Return Me.snippetVersionField
        End Get
        Set(value As SnippetVersion)
            Me.snippetVersionField = value
        End Set
    End Property
End Class
End Namespace
