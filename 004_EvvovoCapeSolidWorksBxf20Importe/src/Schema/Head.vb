Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Xml.Serialization

Namespace Schema
<Serializable(),
 XmlInclude(GetType(SnippetHead)),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Head

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private versionField As VersionType

    ''' <summary>
    ''' Date is a value type and cannot mark itself absent, so dateFieldSpecified decides whether it
    ''' is written.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private dateField As Date

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private dateFieldSpecified As Boolean

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private authorField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private copyrightField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private unitField As Unit

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private angularUnitField As AngularUnitType

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private countryField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private languageField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private parametersField As Collection(Of Parameter)

    ''' <summary>
    ''' Used when reading XML. It starts with an empty parameter list and a new Unit. DateSpecified
    ''' stays False, so a head built this way writes no date element.
    ''' </summary>
    Sub New()
        Me.parametersField = New Collection(Of Parameter)
        Me.Unit = New Unit
    End Sub

    ''' <summary>
    ''' Initializes a standard head for export.
    ''' </summary>
    Public Sub New(unit As Unit)
        ' Created first, because ParametersSpecified and the Parameters getter both dereference
        ' it.
        Me.parametersField = New Collection(Of Parameter)
        ' set default parameters
        Dim currentCultureInfo = CultureInfo.CurrentCulture
        ' Takes the language code from the current culture, e.g. a German culture gives "de".
        Me.Language = currentCultureInfo.TwoLetterISOLanguageName
        Me.Date = Date.Now
        ' Without this flag, the date just set would be left out on serialization.
        Me.DateSpecified = True
        Me.Author = Environment.UserName

        Me.Unit = unit
        ' Export heads built here always declare VersionType.Item220.
        Me.Version = VersionType.Item220
    End Sub

    <DebuggerBrowsable(DebuggerBrowsableState.Never),
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property ParametersSpecified As Boolean
        Get
            ' The serializer reads this to skip the parameters wrapper when the list is empty.
            Return Me.Parameters.Count <> 0
        End Get
    End Property

    <XmlElement("version")>
    Public Property Version As VersionType
        Get
            Return Me.versionField
        End Get
        Set(value As VersionType)
            Me.versionField = value
        End Set
    End Property

    ''' <summary>
    ''' With DataType date only the day part is written, so the time of day from Date.Now is dropped
    ''' in the XML.
    ''' </summary>
    <XmlElement("date", DataType:="date")>
    Public Property [Date] As Date
        Get
            Return Me.dateField
        End Get
        Set(value As Date)
            Me.dateField = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property DateSpecified As Boolean
        Get
            Return Me.dateFieldSpecified
        End Get
        Set(value As Boolean)
            Me.dateFieldSpecified = value
        End Set
    End Property

    <XmlElement("author")>
    Public Property Author As String
        Get
            Return Me.authorField
        End Get
        Set(value As String)
            Me.authorField = value
        End Set
    End Property

    <XmlElement("copyright")>
    Public Property Copyright As String
        Get
            Return Me.copyrightField
        End Get
        Set(value As String)
            Me.copyrightField = value
        End Set
    End Property

    <XmlElement("unit")>
    Public Property Unit As Unit
        Get
            Return Me.unitField
        End Get
        Set(value As Unit)
            Me.unitField = value
        End Set
    End Property

    <XmlElement("angularUnit")>
    Public Property AngularUnit As AngularUnitType
        Get
            Return Me.angularUnitField
        End Get
        Set(value As AngularUnitType)
            Me.angularUnitField = value
        End Set
    End Property

    <XmlElement("country")>
    Public Property Country As String
        Get
            Return Me.countryField
        End Get
        Set(value As String)
            Me.countryField = value
        End Set
    End Property

    <XmlElement("language")>
    Public Property Language As String
        Get
            Return Me.languageField
        End Get
        Set(value As String)
            Me.languageField = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, so the deserializer adds parsed items into the collection the constructors
    ''' created instead of assigning a new one.
    ''' </summary>
    <XmlArrayItem("parameter", IsNullable:=False),
     XmlArray("parameters")>
    Public ReadOnly Property Parameters As Collection(Of Parameter)
        Get
            Return Me.parametersField
        End Get
    End Property
End Class
End Namespace
