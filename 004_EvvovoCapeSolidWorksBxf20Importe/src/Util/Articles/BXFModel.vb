' Supplies helpers for a SolidWorks BXF import: locators that map component numbers to part or
' assembly files, value types for bounding boxes and edges, a builder that assembles a BXF
' document with generated IDs, a wrapper for open SolidWorks documents, small utilities, and
' machining collectors. The article locators fill a cache on a background worker when the import
' starts, and their Find calls block until that load ends. The collectors take machinings one at a
' time. The first one fixes the orientation, plane and, for extrusions, cut depth that later ones
' must match. The accepted group is then drawn into one shared sketch, while a lone machining
' applies itself. COM objects from the SolidWorks math API are released right after use or on
' Dispose.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Interop
Imports Evvovo.Cape.SolidWorks.Bxf20.Interop.Methods
Imports log4net
Imports SolidWorks.Interop.sldworks

Namespace Util.Articles
    ''' <summary>
    ''' Answers component-number lookups from an in-memory map of keys to model file paths. As an
    ''' import listener it starts filling that map on OnStart and stops the fill on cancel or
    ''' finish. Keys compare case-insensitively, so "ABC-1" and "abc-1" share one entry.
    ''' </summary>
    Public Class IndexedArticleLocator
        Inherits Listener.ImportListener
        Implements IArticleLocator

        ''' <summary>
        ''' Optional index file looked for directly in the configured directory; when it is present,
        ''' the file-system scan is not run at all.
        ''' </summary>
        Public Const IndexFileName As String = "articles.txt"

        ''' <summary>
        ''' Maps each key to every path registered for it, in insertion order, and GetFile later
        ''' picks one of them. Only the worker thread writes it, and Find reads it only after the
        ''' wait handle is set.
        ''' </summary>
        Private ReadOnly _cache As New Dictionary(Of String, IList(Of String))(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Directory and recursion flag fixed at construction and read by the worker when it runs.
        ''' </summary>
        Private _cacheLoaderParams As CacheParams
        ''' <summary>
        ''' Starts unsignalled and is set once loading ends, whether it completed, was cancelled or
        ''' failed. It is never reset, so every later Find passes straight through.
        ''' </summary>
        Private ReadOnly _cacheLoadedWaitHandle As New ManualResetEvent(False)

        ''' <summary>
        ''' Runs _worker_DoWork off the calling thread; the constructor enables cancellation so
        ''' CancelAsync has an effect.
        ''' </summary>
        Private WithEvents _cacheWorker As New BackgroundWorker()

        Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(IndexedArticleLocator))

        Sub New(directory As String, recursive As Boolean)
            _cacheLoaderParams = New CacheParams(directory, recursive)
            _cacheWorker.WorkerSupportsCancellation = True
        End Sub

        ''' <summary>
        ''' Posts an informational message and starts the background load. Find depends on this
        ''' having run, because only the worker started here sets the wait handle.
        ''' </summary>
        Public Overrides Sub OnStart(ctx As ImportContext)
            ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Info, My.Resources.Resources.LoadingArticles)
            _cacheWorker.RunWorkerAsync()
        End Sub

        ''' <summary>
        ''' Requests cancellation. The worker checks for it between scanned files, still sets the
        ''' wait handle and leaves a partial cache for any waiting Find. Reading an index file does
        ''' not check for cancellation.
        ''' </summary>
        Public Overrides Sub OnImportCanceled(ctx As ImportContext)
            _cacheWorker.CancelAsync()
        End Sub

        ''' <summary>
        ''' Only a worker that is still running is asked to cancel when the import ends.
        ''' </summary>
        Public Overrides Sub OnFinished(ctx As ImportContext)
            If _cacheWorker.IsBusy Then
                _cacheWorker.CancelAsync()
            End If
        End Sub

        ''' <summary>
        ''' Looks up the component number and lets GetFile choose between the part and assembly
        ''' files found. Returns Nothing for a null or empty number, an unknown number, or an entry
        ''' whose paths hold no .sldprt or .sldasm file.
        ''' </summary>
        Public Function Find(ctx As ImportContext, componentNo As String, preferPart As Boolean) As String Implements IArticleLocator.Find
            ' Blocks until the worker has finished, been cancelled or failed, so the cache is
            ' never read while it is still being written.
            _cacheLoadedWaitHandle.WaitOne()

            Dim paths As IList(Of String) = Nothing
            If Not String.IsNullOrEmpty(componentNo) Then
                If _cache.TryGetValue(componentNo, paths) Then
                    Return GetFile(paths, preferPart)
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Works like the other overload but falls back to looking up articleName. The fallback
        ''' runs only when componentNo has no entry; a found entry without a model file returns
        ''' Nothing without trying articleName.
        ''' </summary>
        <Obsolete()>
        Public Function Find(ctx As ImportContext, componentNo As String, articleName As String, preferPart As Boolean) As String Implements IArticleLocator.Find
            _cacheLoadedWaitHandle.WaitOne()

            Dim paths As IList(Of String) = Nothing
            If Not String.IsNullOrEmpty(componentNo) Then
                If _cache.TryGetValue(componentNo, paths) Then
                    Return GetFile(paths, preferPart)
                End If
            End If

            If Not String.IsNullOrEmpty(articleName) Then
                If _cache.TryGetValue(articleName, paths) Then
                    If _log.IsDebugEnabled Then _log.DebugFormat("Failed to find item '{0}' in cache. Trying the article number '{1}' instead.", componentNo, articleName)
                    Return GetFile(paths, preferPart)
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Chooses one model file from the paths under a key. With preferPart True and the paths
        ''' a.slddrw, b.sldasm, c.sldasm, no .sldprt exists, so c.sldasm is returned; adding
        ''' d.sldprt anywhere in the list makes d.sldprt the result.
        ''' </summary>
        Private Shared Function GetFile(fileNames As IEnumerable(Of String), preferPart As Boolean) As String
            Dim preferExt = If(preferPart, ".sldprt", ".sldasm")
            Dim otherExt = If(preferPart, ".sldasm", ".sldprt")
            Dim lastFile As String = Nothing

            ' Returns the first file with the preferred extension, otherwise the last listed file
            ' with the other model extension. Returns Nothing when there is neither, e.g. for a
            ' drawing alone.
            For Each fileName In fileNames
                ' The comparison ignores case, so "A.SLDPRT" counts as a preferred part as
                ' well.
                If Path.GetExtension(fileName).Equals(preferExt, StringComparison.OrdinalIgnoreCase) Then
                    Return fileName
                End If
                If Path.GetExtension(fileName).Equals(otherExt, StringComparison.OrdinalIgnoreCase) Then lastFile = fileName
            Next

            Return lastFile
        End Function

        ''' <summary>
        ''' Appends fileName to the list under key and creates the list on first use. Duplicates are
        ''' kept, so the same path can appear twice under one key.
        ''' </summary>
        Private Sub AddToCache(key As String, fileName As String)
            Dim paths As IList(Of String) = Nothing
            If Not _cache.TryGetValue(key, paths) Then
                paths = New List(Of String)()
                _cache.Add(key, paths)
            End If
            paths.Add(fileName)
        End Sub

        ''' <summary>
        ''' Fills the cache from the index file if the directory has one, otherwise from the
        ''' SolidWorks files found there. Any exception is logged, not rethrown, and whatever was
        ''' cached so far stays. The Finally block releases waiting Find calls in every outcome.
        ''' </summary>
        Private Sub _worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _cacheWorker.DoWork
            Try
                Dim indexFile = Path.Combine(_cacheLoaderParams.Directory, IndexFileName)
                ' When an index file exists, the directory is not scanned and GetComponentNo is
                ' not used, so a subclass override has no effect on keys read from the file.
                If File.Exists(indexFile) Then
                    ReadIndexFileToCache(indexFile)
                    Return
                End If

                ' The pattern matches .sldprt and .sldasm, but also any other extension starting
                ' with .sld, such as drawings. Those files are cached too, but GetFile never
                ' returns them.
                For Each fileName In Directory.EnumerateFiles(_cacheLoaderParams.Directory, "*.sld*", If(_cacheLoaderParams.Recursive, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
                    If Path.GetFileName(fileName).StartsWith("~", StringComparison.Ordinal) Then Continue For
                    ' When GetComponentNo returns Nothing, the file is left out of the cache.
                    Dim key = GetComponentNo(fileName)
                    If key IsNot Nothing Then
                        AddToCache(key, fileName)
                    End If
                    ' Checked after each file, so a cancel stops the scan after the current file
                    ' and keeps the entries added so far.
                    If _cacheWorker.CancellationPending Then
                        Exit For
                    End If
                Next

                If _log.IsDebugEnabled Then
                    _log.DebugFormat("{0} items were loaded into the cache.", _cache.Count)
                End If
            Catch ex As Exception
                _log.Error("Failed to load article locator index.", ex)
            Finally
                ' Dispose closes this handle; the check skips the Set when the locator was
                ' disposed before the worker got here.
                If Not _cacheLoadedWaitHandle.SafeWaitHandle.IsClosed Then
                    _cacheLoadedWaitHandle.[Set]()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Each line is either "key=path" or a bare path. "A-1 = sub\a.sldprt" gives key A-1 and
        ''' the path sub\a.sldprt under the index folder. A bare line "C:\m\b.sldasm" gives key b
        ''' and that path unchanged.
        ''' </summary>
        Private Sub ReadIndexFileToCache(fileName As String)
            Dim directory = Path.GetDirectoryName(fileName)

            Using reader = New StreamReader(fileName)
                Dim line = reader.ReadLine()
                While line IsNot Nothing
                    ' Splitting into at most two parts keeps any further '=' in the path:
                    ' "k=a=b.sldprt" yields key k and value a=b.sldprt.
                    Dim parts = line.Split(New Char() {"="c}, 2)
                    Dim key, value As String

                    If parts.Length = 2 Then
                        key = parts(0).Trim()
                        value = parts(1).Trim()
                    Else
                        ' Without '=' the file name without extension becomes the key. An empty
                        ' line gives an empty key, which Find never queries because it skips null
                        ' or empty numbers.
                        key = Path.GetFileNameWithoutExtension(line)
                        value = line
                    End If

                    ' Relative paths are resolved against the folder that holds the index file,
                    ' not against the working directory.
                    If Not Path.IsPathRooted(value) Then value = Path.Combine(directory, value)
                    AddToCache(key, value)

                    line = reader.ReadLine()
                End While
            End Using
        End Sub

        ''' <summary>
        ''' Derives the cache key from a scanned file path. The base version uses the file name
        ''' without extension, so C:\m\A-100.sldprt is keyed A-100, and returning Nothing excludes
        ''' the file.
        ''' </summary>
        Protected Overridable Function GetComponentNo(fileName As String) As String
            Return Path.GetFileNameWithoutExtension(fileName)
        End Function

        ''' <summary>
        ''' Disposes the worker and the wait handle before the base listener is disposed.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _cacheWorker.Dispose()
                _cacheLoadedWaitHandle.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Immutable pair of the constructor arguments, so the worker reads exactly the values
        ''' fixed at construction.
        ''' </summary>
        Private Structure CacheParams
            Public ReadOnly Directory As String
            Public ReadOnly Recursive As Boolean

            Public Sub New(directory As String, recursive As Boolean)
                Me.Directory = directory
                Me.Recursive = recursive
            End Sub
        End Structure

    End Class

    ''' <summary>
    ''' Loads and looks up like the base locator, but scanned files are keyed by
    ''' DataPoolUtils.GetItemNo instead of the plain file name. Keys read from an index file are
    ''' unaffected.
    ''' </summary>
    Public Class ItemPoolArticleLocator
        Inherits IndexedArticleLocator

        Sub New(directory As String, recursive As Boolean)
            MyBase.New(directory, recursive)
        End Sub

        Protected Overrides Function GetComponentNo(fileName As String) As String
            Return DataPoolUtils.GetItemNo(fileName)
        End Function
    End Class
End Namespace

Namespace Util
    ''' <summary>
    ''' Axis-aligned box given by two corner points; the debugger shows it as "Min - Max".
    ''' </summary>
    <DebuggerDisplay("{Min,nq} - {Max,nq}")>
    Public Structure BoundingBox
        ''' <summary>
        ''' Neither constructor checks that Min is at most Max on each axis; values are stored as
        ''' given.
        ''' </summary>
        Public ReadOnly Min As Coordinates
        Public ReadOnly Max As Coordinates

#Region "static convenience methods"

        ''' <summary>
        ''' A degenerate box at the origin. Merging any box with it widens that box to include the
        ''' origin.
        ''' </summary>
        Public Shared ReadOnly Zero As BoundingBox = New BoundingBox(Coordinates.Zero, Coordinates.Zero)

#End Region

#Region "constructors"

        ''' <summary>
        ''' Creates a new <see cref="BoundingBox"/> with the given min and max values.
        ''' </summary>
        Public Sub New(min As Coordinates, max As Coordinates)
            Me.Min = min
            Me.Max = max
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="BoundingBox"/> with the given min and max values.
        ''' </summary>
        ''' <param name="minX">Minimal X coordinate.</param>
        ''' <param name="minY">Minimal Y coordinate.</param>
        ''' <param name="minZ">Minimal Z coordinate.</param>
        ''' <param name="maxX">Maximal X coordinate.</param>
        ''' <param name="maxY">Maximal Y coordinate.</param>
        ''' <param name="maxZ">Maximal Z coordinate.</param>
        Public Sub New(minX As Double, minY As Double, minZ As Double, maxX As Double, maxY As Double, maxZ As Double)
            Min = New Coordinates(minX, minY, minZ)
            Max = New Coordinates(maxX, maxY, maxZ)
        End Sub

#End Region

        ''' <summary>
        ''' Returns the smallest box holding both boxes by taking the per-axis minima and maxima.
        ''' Merging [(0,0,0);(1,1,1)] with [(-1,2,0);(0.5,3,4)] gives [(-1,0,0);(1,3,4)]. Neither
        ''' input is changed.
        ''' </summary>
        Public Function Merge(other As BoundingBox) As BoundingBox
            Dim minX = Math.Min(Min.X, other.Min.X)
            Dim minY = Math.Min(Min.Y, other.Min.Y)
            Dim minZ = Math.Min(Min.Z, other.Min.Z)

            Dim maxX = Math.Max(Max.X, other.Max.X)
            Dim maxY = Math.Max(Max.Y, other.Max.Y)
            Dim maxZ = Math.Max(Max.Z, other.Max.Z)

            Return New BoundingBox(minX, minY, minZ, maxX, maxY, maxZ)
        End Function

        ''' <summary>
        ''' Formats as "[min;max]" from the Coordinates text, without an explicit format provider,
        ''' unlike BxfTargetEdge.ToString.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return [String].Format("[{0};{1}]", Min, Max)
        End Function
    End Structure

    ''' <summary>
    ''' Assembles a BXF document, which Value exposes. The AddToLibrary overloads file library
    ''' entries and give any entry without an ID a new one, and AddDisplayObject adds scene nodes.
    ''' The builder itself is the IIDFactory that numbers those IDs.
    ''' </summary>
    Public Class BxfBuilder
        Implements IIDFactory

        Private _bxf As New Schema.Bxf()
        Private ReadOnly _unit As Schema.Unit
        ''' <summary>
        ''' Next number handed out by CreateID. It only grows, except when Clear is called with
        ''' resetIds True.
        ''' </summary>
        Private _nextId As Integer = 1

        Public ReadOnly Property Value As Schema.Bxf
            Get
                Return _bxf
            End Get
        End Property

        ''' <summary>
        ''' Starts an empty document whose head carries the given unit; the ID counter stays at 1.
        ''' </summary>
        Public Sub New(unit As Schema.Unit)
            _unit = unit
            Clear(False)
        End Sub

        ''' <summary>
        ''' Continues an existing document, so bxf and its Head must not be Nothing. Numbering
        ''' starts at 1000, so the first generated ID is "ID1000".
        ''' </summary>
        Public Sub New(bxf As Schema.Bxf)
            _bxf = bxf
            _unit = bxf.Head.Unit
            _nextId = 1000
        End Sub

        ''' <summary>
        ''' Replaces the document with a new empty one that keeps the builder's unit, so earlier
        ''' references to Value still point at the old document. With resetIds False numbering
        ''' continues, and new IDs stay distinct from those already issued.
        ''' </summary>
        Public Sub Clear(resetIds As Boolean)
            _bxf = New Schema.Bxf()
            _bxf.Head = New Schema.Head(_unit)
            If resetIds Then _nextId = 1
        End Sub

        ''' <summary>
        ''' Formats the counter with at least four digits: 7 gives "ID0007" and 12345 gives
        ''' "ID12345". Each call uses up one number.
        ''' </summary>
        Public Function CreateID() As String Implements IIDFactory.CreateID
            Dim id As String = String.Format(CultureInfo.InvariantCulture, "ID{0:D4}", _nextId)
            _nextId += 1
            Return id
        End Function

        ''' <summary>
        ''' Wraps the single link in a new scene node.
        ''' </summary>
        Public Sub AddDisplayObject(link As Schema.TransformableBXFObjectLink)
            _bxf.Scene.Nodes.Add(New Schema.Node(New Schema.TransformableBXFObjectLink() {link}))
        End Sub

        ''' <summary>
        ''' Builds a node whose content is added through the given ID factory, which need not be
        ''' this builder.
        ''' </summary>
        Public Sub AddDisplayObject(idFactory As IIDFactory, displayObject As Schema.ReferenceableBXFObject, ParamArray transforms As Schema.Transformation())
            Dim node As New Schema.Node()
            node.AddContent(idFactory, displayObject, transforms)
            _bxf.Scene.Nodes.Add(node)
        End Sub

        ''' <summary>
        ''' Adds the part without any duplicate check. A missing ID is generated and an existing one
        ''' is kept.
        ''' </summary>
        Public Sub AddToLibrary(part As Schema.Part)
            If part Is Nothing Then Throw New ArgumentNullException("part")
            If part.Id Is Nothing Then part.Id = CreateID()
            _bxf.Library.Parts.Add(part)
        End Sub

        ''' <summary>
        ''' Reuses an equal machining that is already in the library. The existing instance is
        ''' returned, and the argument is neither added nor given an ID, so callers must continue
        ''' with the returned object.
        ''' </summary>
        Public Function AddToLibrary(machining As Schema.Machining) As Schema.Machining
            For Each existing As Schema.Machining In _bxf.Library.Machinings
                If existing.Equals(machining) Then Return existing
            Next
            If machining.Id Is Nothing Then machining.Id = CreateID()
            _bxf.Library.Machinings.Add(machining)
            Return machining
        End Function

        ''' <summary>
        ''' Same reuse rule as the machining overload, applied to machining groups.
        ''' </summary>
        Public Function AddToLibrary(machiningGroup As Schema.MachiningGroup) As Schema.MachiningGroup
            For Each existing As Schema.MachiningGroup In _bxf.Library.MachiningGroups
                If existing.Equals(machiningGroup) Then Return existing
            Next
            If machiningGroup.Id Is Nothing Then machiningGroup.Id = CreateID()
            _bxf.Library.MachiningGroups.Add(machiningGroup)
            Return machiningGroup
        End Function

        ''' <summary>
        ''' Cabinet groups, cabinets, components and function units are added like parts: Nothing
        ''' throws, a missing ID is generated, and no duplicate check is made.
        ''' </summary>
        Public Sub AddToLibrary(cabinetGroup As Schema.CabinetGroup)
            If cabinetGroup Is Nothing Then Throw New ArgumentNullException("cabinetGroup")
            If cabinetGroup.Id Is Nothing Then cabinetGroup.Id = CreateID()
            _bxf.Library.CabinetGroups.Add(cabinetGroup)
        End Sub

        Public Sub AddToLibrary(cabinet As Schema.Cabinet)
            If cabinet Is Nothing Then Throw New ArgumentNullException("cabinet")
            If cabinet.Id Is Nothing Then cabinet.Id = CreateID()
            _bxf.Library.Cabinets.Add(cabinet)
        End Sub

        Public Sub AddToLibrary(component As Schema.Component)
            If component Is Nothing Then Throw New ArgumentNullException("component")
            If component.Id Is Nothing Then component.Id = CreateID()
            _bxf.Library.Components.Add(component)
        End Sub

        Public Sub AddToLibrary(functionUnit As Schema.FunctionUnit)
            If functionUnit Is Nothing Then Throw New ArgumentNullException("functionUnit")
            If functionUnit.Id Is Nothing Then functionUnit.Id = CreateID()
            _bxf.Library.FunctionUnits.Add(functionUnit)
        End Sub
    End Class

    ''' <summary>
    ''' Holds one open SolidWorks document of a specific type and handles its update flags, saving
    ''' and closing through IDocumentWrapper.
    ''' </summary>
    Friend NotInheritable Class DocumentWrapper(Of T As SolidDocument)
        Implements IDocumentWrapper

        Private ReadOnly _value As T
        ''' <summary>
        ''' Makes Close idempotent, so only the first call asks SolidWorks to close the document.
        ''' </summary>
        Private _wasClosed As Boolean

        Public ReadOnly Property Value As T
            Get
                Return _value
            End Get
        End Property

        Private ReadOnly Property IDocumentWrapper_Value As SolidDocument Implements IDocumentWrapper.Value
            Get
                Return _value
            End Get
        End Property

        Public Sub New(value As T)
            If value Is Nothing Then Throw New ArgumentNullException("value")
            _value = value
        End Sub

        ''' <summary>
        ''' Switches graphics and sketch updating back on, undoing any earlier switch-off on this
        ''' document.
        ''' </summary>
        Public Sub EnableUpdate() Implements IDocumentWrapper.EnableUpdate
            Value.ToggleGraphicsUpdate(True)
            Value.ToggleSketchUpdate(True)
        End Sub

        ''' <summary>
        ''' Re-enables updates first, as Dispose also does, then saves to fileName.
        ''' </summary>
        Public Sub SaveTo(fileName As String) Implements IDocumentWrapper.SaveTo
            EnableUpdate()
            Value.Save(fileName)
        End Sub

        ''' <summary>
        ''' ctx supplies the SolidWorks application that closes the document; any later call does
        ''' nothing.
        ''' </summary>
        Public Sub Close(ctx As SwxContext) Implements IDocumentWrapper.Close
            If ctx Is Nothing Then Throw New ArgumentNullException("ctx")
            If Not _wasClosed Then
                ctx.SWApp.CloseDocument(_value)
                _wasClosed = True
            End If
        End Sub

        ''' <summary>
        ''' Re-enables updates and disposes the wrapped document; it does not close the document in
        ''' SolidWorks, which is done by Close.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            EnableUpdate()
            Value.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Static helpers only; the private constructor prevents instances.
    ''' </summary>
    Friend NotInheritable Class EnumerableUtils
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Chains any number of sequences lazily into one, so Concat({1,2},{},{3}) yields 1,2,3. No
        ''' arguments or a null array give an empty sequence, and a single sequence is returned as
        ''' is.
        ''' </summary>
        Public Shared Function Concat(Of T)(ParamArray lists As IEnumerable(Of T)()) As IEnumerable(Of T)
            If lists Is Nothing OrElse lists.Count() = 0 Then
                Return Enumerable.Empty(Of T)()
            Else
                Dim result As IEnumerable(Of T) = lists(0)
                For i As Integer = 1 To lists.Count() - 1
                    result = Enumerable.Concat(result, lists(i))
                Next
                Return result
            End If
        End Function

        ''' <summary>
        ''' Predicate that accepts every item, for places that need a filter which keeps everything.
        ''' </summary>
        Public Shared Function ToTrue(Of T)(item As T) As Boolean
            Return True
        End Function
    End Class

    <Obsolete("Not relevant here.")>
    Public NotInheritable Class FormulaUtils
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Accepts only plain numbers in invariant format: "12.5" and "1e3" give 12.5 and 1000.
        ''' "1,5", "10+2" or any other expression throws ArgumentException, since NumberStyles.Float
        ''' allows no thousands separators.
        ''' </summary>
        Public Shared Function GetValue(formula As String) As Double
            Dim fieldValue As Double
            If Not Double.TryParse(formula, NumberStyles.Float, CultureInfo.InvariantCulture, fieldValue) Then
                Throw New ArgumentException("Formula are not supported by the importer. Specifiy a proper value instead.", "formula")
            End If

            Return fieldValue
        End Function
    End Class

    ''' <summary>
    ''' Some unit translation capabilities for BXF input units.
    ''' </summary>
    Public NotInheritable Class IdentityTranslator
        Implements IUnitTranslator

        ''' <summary>
        ''' Single shared instance; the private constructor keeps callers on it.
        ''' </summary>
        Public Shared ReadOnly Instance As New IdentityTranslator()

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each member returns its argument unchanged, so values pass through without scaling or
        ''' angle conversion.
        ''' </summary>
        Public Function TranslateAngleToSwx(angle As Double) As Double Implements IUnitTranslator.TranslateAngleToSwx
            Return angle
        End Function

        Public Function TranslateToSwx(coords As Coordinates) As Coordinates Implements IUnitTranslator.TranslateToSwx
            Return coords
        End Function

        Public Function TranslateToSwx(value As Double) As Double Implements IUnitTranslator.TranslateToSwx
            Return value
        End Function

        Public Function TranslateToSwx(coords As Coordinates2D) As Coordinates2D Implements IUnitTranslator.TranslateToSwx
            Return coords
        End Function

    End Class
End Namespace

Namespace Util.Machinings
    ''' <summary>
    ''' Identifies an edge by start- and endpoint by the unique ID given to each Xyz-Coodinate.
    ''' </summary>
    <Obsolete("Not used anymore?")>
    Public Structure BxfEdge
        Implements IEquatable(Of BxfEdge)
        ''' <summary>
        ''' Startpoint of the edge.
        ''' </summary>
        Public ReadOnly StartPoint As String
        ''' <summary>
        ''' Endpoint of the edge.
        ''' </summary>
        Public ReadOnly EndPoint As String

        Public Sub New(startPoint As String, endPoint As String)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        ''' <summary>
        ''' Parses "start end" into an edge; null or empty input gives Nothing. The text is split on
        ''' single spaces and must give exactly two parts. "P1 P2" gives P1 to P2, while "P1", "P1
        ''' P2 P3" or "P1  P2" with a double space throw ArgumentException.
        ''' </summary>
        Public Shared Function CreateOrDefault(edgePoints As String) As BxfEdge?
            If String.IsNullOrEmpty(edgePoints) Then Return Nothing

            Dim parts = edgePoints.Split(" "c)

            If parts.Length <> 2 Then
                Throw New ArgumentException(My.Resources.Resources.InvalidEdgeDefinition, "edgePoints")
            End If
            Return New BxfEdge(parts(0), parts(1))
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ObjectUtils.GetHashCode(StartPoint, EndPoint)
        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is BxfEdge Then Return False
            Return Equals(DirectCast(obj, BxfEdge))
        End Function

        ''' <summary>
        ''' Compares both IDs ordinally and in order, so the edge "A B" differs from "B A".
        ''' </summary>
        Public Overloads Function Equals(other As BxfEdge) As Boolean Implements IEquatable(Of BxfEdge).Equals
            Return String.Equals(StartPoint, other.StartPoint) AndAlso
                   String.Equals(EndPoint, other.EndPoint)
        End Function

        ''' <summary>
        ''' Joins the two IDs with a hyphen, as in "P1-P2".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return StartPoint & "-" & EndPoint
        End Function
    End Structure

    ''' <summary>
    ''' Models an edge to machine (in the BXF target coordinate system).
    ''' </summary>
    <DebuggerDisplay("{StartPoint,nq} -> {EndPoint,nq}")>
    Public Structure BxfTargetEdge
        Public ReadOnly StartPoint As Coordinates
        Public ReadOnly EndPoint As Coordinates

        ''' <summary>
        ''' Creates a new instance of the <see cref="BxfTargetEdge"/> struct.
        ''' </summary>
        ''' <param name="startPoint">Start point</param>
        ''' <param name="endPoint">End point</param>
        Public Sub New(startPoint As Coordinates, endPoint As Coordinates)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        ''' <summary>
        ''' See <see cref="System.Object.ToString"/>.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToString() As String
            ' Formats as "start;end" and passes the invariant culture as format provider.
            Return [String].Format(CultureInfo.InvariantCulture, "{0};{1}", StartPoint, EndPoint)
        End Function
    End Structure

    ''' <summary>
    ''' Groups extruding machinings that share orientation, plane and cut depth, and turns their
    ''' common sketch into one cut feature in the part.
    ''' </summary>
    Friend Class ExtrudingCollector(Of T As Components.IExtrudingMachining)
        Inherits SketchBasedCollector(Of T)

        ''' <summary>
        ''' Every item ever added, used to drop repeats; what counts as a repeat depends on
        ''' MachiningItem equality.
        ''' </summary>
        Private ReadOnly _allAddedMachiningHashes As New HashSet(Of MachiningItem(Of T))()
        ''' <summary>
        ''' Depth of the first machining; every later machining must match it exactly.
        ''' </summary>
        Private _cutDepth As Double
        Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(ExtrudingCollector(Of )))

        Protected Overrides Function IsValidImpl(ctx As ImportContext, machining As T, transform As IMathTransform) As Boolean
            If Not MyBase.IsValidImpl(ctx, machining, transform) Then
                Return False
            End If
            ' Exact Double comparison with no tolerance, so depths 10 and 10.0000001 are not
            ' grouped together.
            Return machining.CutDepth = _cutDepth
        End Function

        ''' <summary>
        ''' Runs after the first item was stored and fixes the cut depth that IsValidImpl checks
        ''' later items against.
        ''' </summary>
        Protected Overrides Sub InitFirst(ctx As ImportContext, machining As T, transform As IMathTransform)
            MyBase.InitFirst(ctx, machining, transform)
            _cutDepth = machining.CutDepth
        End Sub

        ''' <summary>
        ''' A repeat is logged and dropped, yet Add still returns True for it, so the caller treats
        ''' it as taken.
        ''' </summary>
        Protected Overrides Sub AddImpl(item As MachiningItem(Of T))
            If Not _allAddedMachiningHashes.Add(item) Then
                _log.WarnFormat("Skipping duplicate machining '{0}'.", item)
            Else
                MyBase.AddImpl(item)
            End If
        End Sub

        ''' <summary>
        ''' Cuts the active sketch with the stored depth, converted to SolidWorks units; the
        ''' returned feature is released at once, not kept.
        ''' </summary>
        Protected Overrides Sub ProcessSketch(ctx As ImportContext, part As SolidPart, flippedOrientation As Boolean)
            If ctx Is Nothing Then
                Throw New ArgumentNullException("ctx")
            End If

            Dim feature = part.CutActiveSketch(ctx.UnitTranslator.TranslateToSwx(_cutDepth), False)
            Marshal.ReleaseComObject(feature)
        End Sub

    End Class

    ''' <summary>
    ''' Base for collectors whose machinings share one sketch. The first accepted machining fixes
    ''' the plane through its transformed origin and orientation, and later ones are accepted only
    ''' if they lie in that plane. ApplyToImpl draws all of them into a single sketch before a
    ''' subclass turns it into a feature.
    ''' </summary>
    Friend MustInherit Class SketchBasedCollector(Of T As Components.ISketchedMachining)
        Inherits MachiningCollector(Of T)

        ''' <summary>
        ''' Origin of the first machining in model space, which is a point of the shared sketch
        ''' plane.
        ''' </summary>
        Private _insertPoint As Coordinates
        ''' <summary>
        ''' Orientation of the first machining in model space. It is Nothing until the first item is
        ''' added and is released in Dispose.
        ''' </summary>
        Private _orientation As IMathVector
        Private _disposedValue As Boolean

        Protected MustOverride Sub ProcessSketch(ctx As ImportContext, part As SolidPart, flippedOrientation As Boolean)

        ''' <summary>
        ''' Takes the reference orientation and insert point from the first machining by applying
        ''' its transform to its orientation and to the context zero point.
        ''' </summary>
        Protected Overridable Sub InitFirst(ctx As ImportContext, machining As T, transform As IMathTransform)
            _orientation = GetOrientation(ctx, machining, transform)

            Dim pt As IMathPoint = DirectCast(DirectCast(ctx.BxfContext.ZeroPoint, IMathPoint).MultiplyTransform(transform), IMathPoint)
            _insertPoint = Coordinates.Create(pt)
            Marshal.ReleaseComObject(pt)
        End Sub

        ''' <summary>
        ''' The base Add calls IsValid, which accepts anything while the collector is empty. The
        ''' first machining is therefore always stored, and InitFirst then records the reference
        ''' values from it.
        ''' </summary>
        Public Overrides Function Add(ctx As ImportContext, machining As T, edge As BxfEdge?, transform As IMathTransform) As Boolean
            If MyBase.Add(ctx, machining, edge, transform) Then
                ' _orientation is Nothing only before the first successful add, so InitFirst runs
                ' once.
                If _orientation Is Nothing Then
                    InitFirst(ctx, machining, transform)
                End If
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Accepts a machining whose orientation equals the reference and whose origin lies in the
        ''' reference plane. With orientation (0,0,1) and insert point (0,0,10), an origin at
        ''' (5,3,10) gives the vector (-5,-3,0) and dot 0, so it is accepted. An origin at (5,3,12)
        ''' gives (-5,-3,-2) and dot -2, so it is rejected.
        ''' </summary>
        Protected Overridable Function IsValidImpl(ctx As ImportContext, machining As T, transform As IMathTransform) As Boolean
            Dim otherOrientation = GetOrientation(ctx, machining, transform)
            If Not BxfMathUtils.VectorEquals(_orientation, otherOrientation) Then
                ' Released on both branches, because the caller only gets a Boolean back.
                Marshal.ReleaseComObject(otherOrientation)
                Return False
            End If
            Marshal.ReleaseComObject(otherOrientation)

            ' Origin of the candidate machining in model space, computed the same way InitFirst
            ' computes the insert point.
            Dim transformedStartPoint As IMathPoint = DirectCast(DirectCast(ctx.BxfContext.ZeroPoint, IMathPoint).MultiplyTransform(transform), IMathPoint)
            Dim pointData = DirectCast(transformedStartPoint.ArrayData, Double())

            Dim vector As IMathVector = DirectCast(DirectCast(ctx.BxfContext.Math, IMathUtility).CreateVector(New Double() {_insertPoint.X - pointData(0),
                                                                                                                          _insertPoint.Y - pointData(1),
                                                                                                                          _insertPoint.Z - pointData(2)}), IMathVector)
            Dim dot = vector.Dot(_orientation)

            Marshal.ReleaseComObject(vector)
            Marshal.ReleaseComObject(transformedStartPoint)

            If Not BxfMathUtils.NumberEquals(dot, 0.0R) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns the machining orientation in SolidWorks units, transformed into model space; the
        ''' caller owns the returned COM vector and must release it. A zero-length orientation
        ''' cannot define a plane, so it is rejected with ArgumentException before the transform is
        ''' applied.
        ''' </summary>
        Private Shared Function GetOrientation(ctx As ImportContext, machining As T, transform As IMathTransform) As IMathVector
            Dim orientation = ctx.UnitTranslator.TranslateToSwxVector(ctx.BxfContext, machining.GetOrientation(), False)
            If BxfMathUtils.NumberEquals(orientation.GetLength(), 0.0R) Then
                Throw New ArgumentException(My.Resources.Resources.OrientationVectorHasLength0, "machining")
            End If

            Dim result = DirectCast(orientation.MultiplyTransform(transform), IMathVector)
            Marshal.ReleaseComObject(orientation)
            Return result
        End Function

        ''' <summary>
        ''' Sealed, so every collector keeps the null checks and lets an empty collector accept its
        ''' first machining unchecked; subclasses refine only IsValidImpl.
        ''' </summary>
        Protected NotOverridable Overrides Function IsValid(ctx As ImportContext, machining As T, transform As IMathTransform) As Boolean
            If ctx Is Nothing Then
                Throw New ArgumentNullException("ctx")
            End If
            If machining Is Nothing Then
                Throw New ArgumentNullException("machining")
            End If
            If transform Is Nothing Then
                Throw New ArgumentNullException("transform")
            End If

            If Items.Count = 0 Then
                Return True
            End If

            Return IsValidImpl(ctx, machining, transform)
        End Function

        ''' <summary>
        ''' Reached through ApplyTo only with zero or several items, since a single item applies
        ''' itself. An empty collector does nothing here.
        ''' </summary>
        Protected Overrides Sub ApplyToImpl(ctx As ImportContext, part As SolidPart)
            If Items.Count = 0 Then
                Return
            End If

            Dim isFlipped As Boolean
            ' Creates the sketch in the shared plane at the insert point. CreateSketchFor sets
            ' isFlipped, which is then passed on to ProcessSketch.
            Dim sketch = part.CreateSketchFor(ctx.BxfContext, _insertPoint, _orientation, isFlipped)
            Dim sketchTransform = sketch.ModelToSketchTransform

            ' Sketch updating stays off while entities are drawn. The Finally block switches it
            ' back on and releases the sketch objects even if drawing throws.
            part.ToggleSketchUpdate(False)

            Try
                DrawToSketch(ctx, part, sketch, sketchTransform)
            Finally
                Marshal.ReleaseComObject(sketchTransform)
                Marshal.ReleaseComObject(sketch)
                part.ToggleSketchUpdate(True)
            End Try

            ' Runs only once the sketch is complete and updating is back on, so the subclass
            ' builds its feature from the finished sketch.
            ProcessSketch(ctx, part, isFlipped)
        End Sub

        ''' <summary>
        ''' Draws every stored machining at the root point derived from its own transform and the
        ''' model-to-sketch transform. Machinings at different places in the plane thus land at
        ''' their own positions in the one sketch.
        ''' </summary>
        Protected Overridable Sub DrawToSketch(ctx As ImportContext, part As SolidPart, sketch As ISketch, sketchTransform As IMathTransform)
            For Each item In Items
                Dim rootPoint = BxfMathUtils.GetRootPoint(ctx.BxfContext, item.Transform, sketchTransform)
                Dim machining = item.Item
                machining.DrawToSketch(ctx, part, sketch, rootPoint)
            Next
        End Sub

        ''' <summary>
        ''' Releases the reference orientation once; the base class then disposes the items.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    If _orientation IsNot Nothing Then
                        Marshal.ReleaseComObject(_orientation)
                        _orientation = Nothing
                    End If
                    _disposedValue = True
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' Names a collector type for a class, and Inherited True makes subclasses of a marked class
    ''' carry it too.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, Inherited:=True)>
    Friend NotInheritable Class MachiningCollectorAttribute
        Inherits System.Attribute

        Private _collectorType As Type

        Public ReadOnly Property CollectorType As Type
            Get
                Return _collectorType
            End Get
        End Property

        Public Sub New(collectorType As Type)
            _collectorType = collectorType
        End Sub
    End Class

    ''' <summary>
    ''' Holds machinings of type T together with their edge and transform, admitting them through
    ''' IsValid. A single item applies itself, and several are applied together through ApplyToImpl.
    ''' </summary>
    Friend MustInherit Class MachiningCollector(Of T As Components.IMachiningComponent)
        Implements IMachiningCollector

        Private ReadOnly _items As New List(Of MachiningItem(Of T))()
        Private _disposedValue As Boolean

        Protected MustOverride Function IsValid(ctx As ImportContext, machining As T, transform As IMathTransform) As Boolean
        Protected MustOverride Sub ApplyToImpl(ctx As ImportContext, part As SolidPart)

        ''' <summary>
        ''' Uses the first item's display name once something was added, and the bare type name of T
        ''' while the collector is empty.
        ''' </summary>
        Public Overridable ReadOnly Property ItemTypeDisplayName As String Implements IMachiningCollector.ItemTypeDisplayName
            Get
                If _items.Count > 0 Then
                    Dim item = _items.First().Item
                    Return item.DisplayTypeName
                Else
                    Return GetType(T).Name
                End If
            End Get
        End Property

        Protected ReadOnly Property Items As IList(Of MachiningItem(Of T))
            Get
                Return _items
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements IMachiningCollector.Count
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>
        ''' Non-generic entry point. A component of another type, or Nothing, returns False here,
        ''' whereas the typed Add throws on Nothing.
        ''' </summary>
        Private Function IMachiningCollector_Add(ctx As ImportContext, machining As Components.IMachiningComponent, edge As BxfEdge?, transform As IMathTransform) As Boolean _
            Implements IMachiningCollector.Add
            If TypeOf machining Is T Then
                Return Add(ctx, DirectCast(CObj(machining), T), edge, transform)
            End If
            Return False
        End Function

        Public Overridable Function Add(ctx As ImportContext, machining As T, edge As BxfEdge?, transform As IMathTransform) As Boolean
            If machining Is Nothing Then
                Throw New ArgumentNullException("machining")
            End If

            ' Only IsValid decides acceptance. AddImpl may still drop the item, as
            ' ExtrudingCollector does for repeats, and True is returned either way.
            If IsValid(ctx, machining, transform) Then
                AddImpl(New MachiningItem(Of T)(machining, edge, transform))
                Return True
            End If
            Return False
        End Function

        Protected Overridable Sub AddImpl(item As MachiningItem(Of T))
            _items.Add(item)
        End Sub

        ''' <summary>
        ''' With exactly one item, the machining applies itself with its own edge and transform; any
        ''' other count goes to ApplyToImpl.
        ''' </summary>
        Public Overridable Sub ApplyTo(ctx As ImportContext, target As Components.IMachinable, part As SolidPart) Implements IMachiningCollector.ApplyTo
            If Items.Count = 1 Then
                Dim item = Items.First()
                Dim machining = item.Item
                machining.ApplyTo(ctx, target, part, item.Edge, item.Transform)
            Else
                ApplyToImpl(ctx, part)
            End If
        End Sub

        ''' <summary>
        ''' Disposes and clears the items once. _disposedValue is set even when disposing is False,
        ''' and in that case the items are left untouched.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    For Each item In Items
                        item.Dispose()
                    Next
                    Items.Clear()
                End If
                _disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
