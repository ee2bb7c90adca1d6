Imports System.Xml.Linq

Namespace Xml
''' <summary>
''' The XML data file that a SolidWorks document carries: its component tree, each component with
''' its file and whether it is virtual (&lt;DataFile&gt;&lt;Component Path="..." Virtual="false"&gt;...).
''' </summary>
Public NotInheritable Class DataFile

    Private ReadOnly _root As XElement

    Private Sub New(root As XElement)
        _root = root
    End Sub

    Public Shared Function Parse(xmlPath As String) As DataFile
        Return New DataFile(XDocument.Load(xmlPath).Root)
    End Function

    ''' <summary>
    ''' Adds the files of the components to <paramref name="references"/> (a file name once),
    ''' after <paramref name="changedReferences"/> (old path to new path) were applied.
    ''' </summary>
    ''' <param name="transitive">Also the components inside components.</param>
    ''' <param name="includeVirtual">Virtual components too; else only real files.</param>
    ''' <param name="containsTransitiveNonVirtualComponents">Set when a virtual component contains a
    ''' real file.</param>
    Public Sub GetReferences(transitive As Boolean, includeVirtual As Boolean, references As ICollection(Of String),
                             changedReferences As IDictionary(Of String, String),
                             ByRef containsTransitiveNonVirtualComponents As Boolean)
        Dim fileNames As New HashSet(Of String)(references.Select(Function(r) System.IO.Path.GetFileName(r)), StringComparer.OrdinalIgnoreCase)
        For Each component As XElement In If(transitive, _root.Descendants("Component"), _root.Elements("Component"))
            Dim isVirtual As Boolean = CBool(component.Attribute("Virtual"))
            If Not isVirtual AndAlso component.Ancestors("Component").Any(Function(a) CBool(a.Attribute("Virtual"))) Then
                containsTransitiveNonVirtualComponents = True
            End If
            If isVirtual AndAlso Not includeVirtual Then Continue For
            Dim path As String = CStr(component.Attribute("Path"))
            Dim changed As String = Nothing
            If changedReferences IsNot Nothing AndAlso changedReferences.TryGetValue(path, changed) Then path = changed
            If fileNames.Add(System.IO.Path.GetFileName(path)) Then references.Add(path)
        Next
    End Sub
End Class
End Namespace
