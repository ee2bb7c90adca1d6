Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' The state of one dependency walk of <see cref="SolidDocMgrDocument.GetDependencies2"/>: the
''' search option, the files found and checked, and what was noticed on the way. Dispose releases
''' the search option.
''' </summary>
Friend NotInheritable Class DependencyContext
    Implements IDisposable

    Private ReadOnly _transitiveDependencies As New Dictionary(Of String, ISet(Of String))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(rootPath As String, searchOption As SwDMSearchOption, inContext As Boolean, externalReferences As Boolean)
        Me.RootDocument = System.IO.Path.GetFileName(rootPath)
        Me.SearchOption = searchOption
        Me.InContext = inContext
        Me.ExternalReferences = externalReferences
    End Sub

    ''' <summary>
    ''' The file name of the document whose dependencies are collected.
    ''' </summary>
    Public ReadOnly Property RootDocument As String
    Public ReadOnly Property SearchOption As SwDMSearchOption
    Public ReadOnly Property InContext As Boolean
    Public ReadOnly Property ExternalReferences As Boolean

    ''' <summary>
    ''' The full paths of the referenced files, each file name once.
    ''' </summary>
    Public ReadOnly Property References As New List(Of String)

    ''' <summary>
    ''' The file names already looked at.
    ''' </summary>
    Public ReadOnly Property CheckedFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Public Property ContainsVirtualComponents As Boolean
    Public Property ContainsInvalidReferences As Boolean
    Public Property ContainsTransitiveNonVirtualComponents As Boolean
    Public Property HasVirtualDocumentOpenFailure As Boolean

    ''' <summary>
    ''' Records that the virtual component <paramref name="componentName"/> references
    ''' <paramref name="fileName"/>.
    ''' </summary>
    Public Sub RegisterTransitiveDependency(componentName As String, fileName As String)
        Dim files As ISet(Of String) = Nothing
        If Not _transitiveDependencies.TryGetValue(componentName, files) Then
            files = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            _transitiveDependencies.Add(componentName, files)
        End If
        files.Add(fileName)
    End Sub

    Public Function ToResult() As DependencyResult
        Return New DependencyResult(New HashSet(Of String)(References, StringComparer.OrdinalIgnoreCase),
                                    _transitiveDependencies, ContainsVirtualComponents,
                                    ContainsInvalidReferences, ContainsTransitiveNonVirtualComponents)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Marshal.ReleaseComObject(SearchOption)
    End Sub
End Class
