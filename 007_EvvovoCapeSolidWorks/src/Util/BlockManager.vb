' Loads sketch block files into a SolidWorks document and inserts instances of them, caching one
' SketchBlockDefinition per block file. Definitions already in the document can be read at
' construction, keyed by lower-cased file name without extension, so a later InsertBlock for the
' same file reuses the definition rather than making a new one. In drawings, insertion first
' switches to sheet editing and scales the insert point by the sheet scale. For other documents
' built from a SolidDocument, the cache is compared with the document's definition count after
' each new definition and rebuilt on mismatch. Dispose releases the cached COM definitions.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Imports log4net

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Imports Evvovo.Cape.Util.MathUtils
Imports Evvovo.Cape.Interop
Imports Evvovo.Cape.Util

Namespace Util
    ''' <summary>
    ''' The block manager allows to load and use blocks, e.g. fixture files.
    ''' </summary>
    Public Class BlockManager
        Implements IDisposable

        Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(BlockManager))

        Private ReadOnly _drawing As DrawingDoc
        Private ReadOnly _sketchManager As SketchManager
        ''' <summary>
        ''' Maps the lower-cased file name without extension to its definition, so
        ''' C:\Blocks\Fixture.SLDBLK is stored as "fixture". The folder is not part of the key, so
        ''' same-named files in different folders share one entry.
        ''' </summary>
        Private ReadOnly _definitions As New Dictionary(Of String, SketchBlockDefinition)
        ''' <summary>
        ''' Set only by the SolidDocument constructor, to True for anything but a drawing. The
        ''' ModelDoc2 constructors leave it False, so no count check runs for them.
        ''' </summary>
        Private _definitionsAutoRemoved As Boolean
        Private _disposedValue As Boolean

        ''' <summary>
        ''' Get a list of the file names of all blocks inserted into the document.
        ''' </summary>
        Public ReadOnly Property FileNames As IEnumerable(Of String)
            Get
                ' The names are the lower-cased keys, not the paths passed to InsertBlock.
                Return _definitions.Keys
            End Get
        End Property
        ''' <summary>
        ''' Get a list of all blocks inserted into the document.
        ''' </summary>
        Public ReadOnly Property Definitions As IEnumerable(Of SketchBlockDefinition)
            Get
                Return _definitions.Values
            End Get
        End Property

        Public Function GetDefinitionFor(blockPath As String) As SketchBlockDefinition
            ' Reduces the path the same way AddDefinition keys it, so the lookup ignores folder,
            ' extension and letter case.
            Dim fileName As String = Path.GetFileNameWithoutExtension(blockPath).ToLowerInvariant

            Dim result As SketchBlockDefinition = Nothing
            If _definitions.TryGetValue(fileName, result) Then
                Return result
            Else
                Return Nothing
            End If
        End Function

        Public Sub New(document As SolidDocument)
            Me.New(document, True)
        End Sub

        ''' <summary>
        ''' Create a document wide block manager.
        ''' </summary>
        ''' <param name="document">The document to work on.</param>
        ''' <param name="loadDefs">True if the block manager should take into account existing defitions.</param>
        ''' <exception cref="ArgumentNullException">Throw if <paramref name="document"/> is null.</exception>
        Public Sub New(
           document As SolidDocument,
           loadDefs As Boolean)
            If document Is Nothing Then Throw New ArgumentNullException(NameOf(document))

            ' Only a drawing gets _drawing, which drives the sheet editing and point scaling in
            ' InsertBlock.
            Dim drawing As SolidDrawing = TryCast(document, SolidDrawing)
            If drawing IsNot Nothing Then _drawing = drawing.Drawing

            _sketchManager = document.Model.SketchManager
            _definitionsAutoRemoved = (document.ModelType <> swDocumentTypes_e.swDocDRAWING)

            If loadDefs Then Me.LoadDefinitions()
        End Sub

        Public Sub New(model As ModelDoc2)
            Me.New(model, True)
        End Sub

        Public Sub New(
           model As ModelDoc2,
           loadDefs As Boolean)
            If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))

            ' Compares the document type reported by the model, so the DrawingDoc interface is
            ' kept only for drawings.
            If model.GetType = swDocumentTypes_e.swDocDRAWING Then _drawing = model
            _sketchManager = model.SketchManager

            If loadDefs Then Me.LoadDefinitions()
        End Sub

        Private Sub AddDefinition(
           fileName As String,
           definition As SketchBlockDefinition)
            ' Locks the dictionary itself. A name already present is logged and the first
            ' definition stays, so a duplicate neither replaces the entry nor throws.
            SyncLock _definitions
                If String.IsNullOrEmpty(fileName) Then Throw New ArgumentNullException(NameOf(fileName))
                If definition Is Nothing Then Throw New ArgumentNullException(NameOf(definition))

                fileName = fileName.ToLowerInvariant

                If Not _definitions.ContainsKey(fileName) Then
                    If _log.IsDebugEnabled Then _log.DebugFormat("Adding sketch block definition for '{0}' as '{1}'.", definition.FileName, fileName)

                    _definitions.Add(fileName, definition)
                Else
                    _log.WarnFormat("Block Manager already contains an instance of '{0}'.", fileName)
                End If
            End SyncLock
        End Sub

        Private Sub LoadDefinitions()
            ' Nothing comes back when the document has no block definitions, and the loop is then
            ' skipped.
            Dim blockDefinitions As Object() = _sketchManager.GetSketchBlockDefinitions
            If blockDefinitions IsNot Nothing Then
                For Each obj As Object In blockDefinitions
                    Dim definition As SketchBlockDefinition = obj
                    Dim fileName As String = Path.GetFileNameWithoutExtension(definition.FileName)
                    If Not String.IsNullOrEmpty(fileName) Then
                        Me.AddDefinition(fileName, definition)
                    Else
                        If _log.IsDebugEnabled Then _log.DebugFormat(CultureInfo.CurrentUICulture, "Failed to determine file name of sketch block definition, checking instances.")

                        Dim instances As Object() = definition.GetInstances
                        If instances IsNot Nothing Then
                            Dim instance As SketchBlockInstance = instances(0)
                            ' Falls back to the first instance's name, cut at its last hyphen, so
                            ' "Fixture-3" gives "Fixture"; AddDefinition then lower-cases it.
                            fileName = instance.Name.Substring(0, instance.Name.LastIndexOf("-"c))
                            Me.AddDefinition(fileName, definition)

                            MarshalUtils.ReleaseComList(instances)
                        Else
                            _log.Warn("Failed to determine path for SketchBlockDefinition and no instances exist. Skipping.")
                        End If
                    End If
                Next
            End If
        End Sub

        Public Function InsertBlock(
            path As String,
            insertPoint As MathPoint) As SketchBlockInstance
            Return InsertBlock(path, insertPoint, 1.0)
        End Function

        Public Function InsertBlock(
            path As String,
            insertPoint As MathPoint,
            scaleFactor As Double) As SketchBlockInstance
            If path Is Nothing Then Throw New ArgumentNullException(NameOf(path))
            If insertPoint Is Nothing Then Throw New ArgumentNullException(NameOf(insertPoint))

            ' The file must exist even when a cached definition would be used, because the path is
            ' checked before the lookup.
            If Not File.Exists(path) Then Throw New FileNotFoundException(My.Resources.BlockPathNotFound, path)

            Dim pointScaled As Boolean = False

            If _drawing IsNot Nothing Then
                Dim activeView As View = _drawing.ActiveDrawingView
                If activeView IsNot Nothing Then
                    ' A locked view focus is released and editing is switched to the sheet before
                    ' anything is inserted.
                    If activeView.FocusLocked Then activeView.FocusLocked = False
                    _drawing.EditSheet()
                    _drawing.EditSheet()
                    Marshal.ReleaseComObject(activeView)
                End If

                ' When the sheet factor is not 1 within 0.0001, the point is replaced by a scaled
                ' copy. A factor of 2 doubles the coordinates, while 1.00005 leaves the point
                ' unchanged.
                Dim factor As Double = GetScaleFactor()
                If Not NumberEquals(factor, 1.0, 0.0001) Then
                    insertPoint = insertPoint.Scale(factor)
                    pointScaled = True
                End If
            End If

            Dim definition As SketchBlockDefinition = GetDefinitionFor(path)
            If definition IsNot Nothing Then
                If _log.IsDebugEnabled Then _log.DebugFormat("Inserting block from existing definition '{0}'.", path)

                Dim instance As SketchBlockInstance = _sketchManager.InsertSketchBlockInstance(definition, insertPoint, scaleFactor, 0)
                ' Only the scaled copy made above is released; a point supplied by the caller is
                ' not released here.
                If pointScaled Then Marshal.ReleaseComObject(insertPoint)
                If instance Is Nothing Then Throw New SolidWorksException(String.Format(My.Resources.InsertSketchBlockFromInstanceFailed, path))

                Return instance
            Else
                If _log.IsDebugEnabled Then _log.DebugFormat("Inserting definition and block for '{0}'.", path)

                SyncLock Me
                    ' Under the lock, a new definition is made from the file and its first
                    ' instance placed at the point. A failure throws before anything is cached.
                    definition = _sketchManager.MakeSketchBlockFromFile(insertPoint, path, False, scaleFactor, 0)
                    If definition Is Nothing Then Throw New SolidWorksException(String.Format(CultureInfo.CurrentUICulture, My.Resources.MakeSketchBlockFailed, path))

                    Me.AddDefinition(System.IO.Path.GetFileNameWithoutExtension(path), definition)
                End SyncLock
                Dim instance As SketchBlockInstance = definition.GetInstances(0)

                ' For non-drawing documents built from a SolidDocument, the cache is checked
                ' against the document once a definition is added.
                If _definitionsAutoRemoved Then CheckDefinitionStatus()

                If pointScaled Then Marshal.ReleaseComObject(insertPoint)

                Return instance
            End If
        End Function

        ''' <summary>
        ''' Clear the manager and dispose all blocks.
        ''' </summary>
        Private Sub Clear()
            ' Releases each cached COM definition before emptying the cache, so definitions handed
            ' out earlier through Definitions or GetDefinitionFor become released objects.
            For Each definition As SketchBlockDefinition In _definitions.Values
                Marshal.ReleaseComObject(definition)
            Next
            _definitions.Clear()
        End Sub

        Private Sub CheckDefinitionStatus()
            ' A mismatch discards the whole cache and reads it again from the document, for
            ' example 3 definitions in the document against 4 cached.
            If _sketchManager.GetSketchBlockDefinitionCount <> _definitions.Count Then
                If _log.IsDebugEnabled Then _log.DebugFormat("The number of sketch blocks of my list and SolidWorks does not match ({0} != {1}). Rebuilding list.", _definitions.Count, _sketchManager.GetSketchBlockDefinitionCount)

                SyncLock Me
                    Me.Clear()
                    Me.LoadDefinitions()
                End SyncLock
            End If
        End Sub

        Private Function GetScaleFactor() As Double
            If _drawing Is Nothing Then Return 1.0

            Dim currentSheet As Sheet = _drawing.GetCurrentSheet
            Dim properties() As Double = currentSheet.GetProperties

            ' The factor is the sheet property at index 3 divided by the one at index 2, so values
            ' 1 and 2 there give 2.0.
            Return properties(3) / properties(2)
        End Function

        ''' <summary>
        ''' The cache is released only on an explicit Dispose; a repeated call does nothing because
        ''' _disposedValue is already set.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    Me.Clear()
                End If

                _disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
