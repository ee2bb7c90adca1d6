Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Util
''' <summary>
''' Enumerates all *.sld*(x) files in the specified directory.
''' </summary>
Public Class SolidDirectoryEnumerator : Implements IEnumerator(Of SolidDocument), IDisposable

    Private _swApp As SolidApplication
    Private _currentDocument As SolidDocument
    Private _files As IList(Of String)
    ''' <summary>
    ''' -2 means not started, -1 means the previously active document has been yielded, and 0 or
    ''' more is an index into _files.
    ''' </summary>
    Private _currentIndex As Integer = -2
    Private _activeDocumentPath As String
    Private _closeCurrentDocument As Boolean
    Private _documentTypes As IList(Of swDocumentTypes_e)
    Private _activateAlreadyOpenDocuments As Boolean = True
    Private _reactivateActiveDocument As Boolean = True

    ''' <summary>
    ''' Determines whether to call ISldWorks.ActivateDoc() 
    ''' on documents that are already open.
    ''' Default = True
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ActivateAlreadyOpenDocuments() As Boolean
        Get
            Return Me._activateAlreadyOpenDocuments
        End Get
        Set(value As Boolean)
            Me._activateAlreadyOpenDocuments = value
        End Set
    End Property

    ''' <summary>Determines whether to reactivate the document that was active prior to enumeration upon completion.</summary>
    Public Property ReactivateActiveDocument() As Boolean
        Get
            Return Me._reactivateActiveDocument
        End Get
        Set(value As Boolean)
            Me._reactivateActiveDocument = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full path of the current document, or null if no document has yet been enumerated.
    ''' </summary>
    Public ReadOnly Property CurrentPath() As String
        Get
            ' While the previously active document is current, the index is still -1, so this
            ' returns Nothing.
            If Me._currentIndex >= 0 AndAlso Me._currentIndex < Me._files.Count Then
                Return Me._files(Me._currentIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <param name="documentTypes">Only documents of these types will be returned.</param>
    Public Sub New(swApp As SolidApplication, directory As String, includeSubdirectories As Boolean, ParamArray documentTypes() As swDocumentTypes_e)
        Me._swApp = swApp
        ' The pattern matches .sldprt, .sldasm and .slddrw files on every platform; HandlesPath
        ' keeps the requested types among them.
        Me._files = System.IO.Directory.GetFiles(directory, "*.sld*", If(includeSubdirectories, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))

        If documentTypes IsNot Nothing AndAlso documentTypes.Length > 0 Then
            Me._documentTypes = documentTypes
        Else
            ' When no types are given, parts, assemblies and drawings are all included.
            Me._documentTypes = New swDocumentTypes_e() {swDocumentTypes_e.swDocPART, swDocumentTypes_e.swDocASSEMBLY, swDocumentTypes_e.swDocDRAWING}
        End If
    End Sub

    Public ReadOnly Property Current() As SolidDocument Implements IEnumerator(Of SolidDocument).Current
        Get
            Return Me._currentDocument
        End Get
    End Property

    Private ReadOnly Property Current2() As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    Private Function GetNextPath() As String
        Dim nextPath As String

        Do
            Me._currentIndex += 1

            If Me._currentIndex >= Me._files.Count Then
                Return Nothing
            End If

            nextPath = Me._files(Me._currentIndex)
        Loop Until Me.HandlesPath(nextPath)

        Return Me._files(Me._currentIndex)
    End Function

    ''' <summary>
    ''' Returns whether this enumerator iterates through the given path. Called before opening. 
    ''' By default, this does not return documents that begin with ~ and returns only documents of the specified types.
    ''' </summary>
    Protected Overridable Function HandlesPath(path As String) As Boolean
        ' File names starting with ~ are skipped. The type is taken from the path, before any file
        ' is opened.
        Return Not System.IO.Path.GetFileName(path).StartsWith("~") AndAlso Me._documentTypes.Contains(SolidDocument.GetDocumentType(path))
    End Function

    ''' <summary>
    ''' Example: with files {a, b, c} and b active, this yields b, a and c, then reactivates b.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Dim nextPath As String

        ' The active document is yielded first, but only if it is in the file list and handled. It
        ' is never closed, since _closeCurrentDocument stays False for it.
        If Me._currentIndex = -2 Then ' At beginning.
            Me._currentIndex += 1
            Me._currentDocument = Me._swApp.GetDocument()

            If Me._currentDocument IsNot Nothing Then
                Me._activeDocumentPath = Me._currentDocument.Path

                If Me._files.Contains(Me._currentDocument.Path) AndAlso Me.HandlesPath(Me._currentDocument.Path) Then
                    Return True
                Else
                    ' Not part of the enumeration. Only the wrapper is disposed, and the document
                    ' stays open.
                    Me._currentDocument.Dispose()
                    Me._currentDocument = Nothing
                End If
            End If
        ElseIf Me._currentDocument IsNot Nothing Then
            ' Only documents that this enumerator opened are closed. Documents that were already
            ' open stay open.
            If Me._closeCurrentDocument Then
                Me._swApp.CloseDocument(Me._currentDocument)
            End If

            Me._currentDocument.Dispose()
            Me._currentDocument = Nothing
        End If

        Me._closeCurrentDocument = False
        nextPath = Me.GetNextPath()

        ' Skip active document

        If Me._activeDocumentPath IsNot Nothing AndAlso Me._activeDocumentPath.Equals(nextPath, StringComparison.OrdinalIgnoreCase) Then
            nextPath = Me.GetNextPath()
        End If

        If nextPath Is Nothing Then ' At end.
            If Me._reactivateActiveDocument AndAlso Me._activeDocumentPath IsNot Nothing Then
                ' Restores, by its path, the document that was active before the enumeration.
                Me._swApp.SetActiveDocument(Me._activeDocumentPath)
            End If

            Return False
        Else
            Me._currentDocument = Me._swApp.GetDocument(nextPath)

            If Me._currentDocument Is Nothing Then ' Document is not open in SolidWorks.
                ' Marked so that this document is closed on the next MoveNext, Reset or Dispose.
                Me._closeCurrentDocument = True
                Me._currentDocument = Me._swApp.OpenDocument(nextPath)
            ElseIf Me._activateAlreadyOpenDocuments Then
                Me._swApp.SetActiveDocument(Me._currentDocument)
            End If

            Return True
        End If
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Me._currentIndex = -2
        Me._activeDocumentPath = Nothing

        If Me._currentDocument IsNot Nothing Then
            If Me._closeCurrentDocument Then
                Me._swApp.CloseDocument(Me._currentDocument)
            End If

            Me._currentDocument.Dispose()
            Me._currentDocument = Nothing
        End If
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                If Me._currentDocument IsNot Nothing Then
                    If Me._closeCurrentDocument Then
                        Me._swApp.CloseDocument(Me._currentDocument)
                    End If

                    Me._currentDocument.Dispose()
                    Me._currentDocument = Nothing
                End If
            End If

            Me._disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
