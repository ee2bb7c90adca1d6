' Wraps one SolidWorks Document Manager document and exposes its file-level data without opening
' SolidWorks. This covers saving, reference replacement, preview images, sheet format,
' configurations, dependency discovery, the embedded XML data file and typed custom properties.
' Custom property reads go through lazily filled caches of property names, and each add or delete
' clears or rebuilds the matching cache so the next lookup sees the document's current names.
' Dependency discovery walks the document's external references and opens virtual components
' recursively through one shared DependencyContext. When a virtual component cannot be opened, it
' falls back to the XML data file. Most COM objects obtained along the way are released right
' after use, and Dispose closes the document and releases it together with its configuration
' manager.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Evvovo.Cape.SolidWorks.DocumentManager.Xml
Imports Evvovo.Cape.Util
Imports log4net
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
'''     Class that provides access to file information via the SolidWorks
'''     DocumentManager SDK.
''' </summary>
Public Class SolidDocMgrDocument
    Implements IDisposable

    ''' <summary>
    ''' Shared logger. Messages pass Me as a format argument, and ToString turns that into the
    ''' document's full path.
    ''' </summary>
    Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(SolidDocMgrDocument))

    ''' <summary>
    ''' A shared zero-length array is stored in place of a Nothing name list. This means
    ''' Array.IndexOf lookups never receive Nothing, and a document without properties simply finds
    ''' none.
    ''' </summary>
    Private Shared _emptyStringArray As String() = New String(-1) {}

    ''' <summary>
    ''' The owning Document Manager wrapper. Its Application supplies the search option object for
    ''' dependency discovery. It is Nothing when the obsolete constructor was used.
    ''' </summary>
    Private ReadOnly _app As SolidDocumentManager
    ''' <summary>
    ''' The wrapped COM document. Dispose sets it to Nothing, after which members that read it can
    ''' no longer be used.
    ''' </summary>
    Private _document As ISwDMDocument18

    ''' <summary>
    ''' Fetched once in the constructor and kept for the configuration-level property helpers.
    ''' Dispose releases it together with the document.
    ''' </summary>
    Private ReadOnly _configMgr As ISwDMConfigurationMgr

    ''' <summary>
    ''' German and English names of the document-level custom property that GetSheetFormatWorkaround
    ''' reads to obtain the paper size when the SDK cannot return sheet properties.
    ''' </summary>
    Private Const _formatPropertyGerman As String = "SW-Blattformatgröße"
    Private Const _formatPropertyEnglish As String = "SW-Sheet Format Size"
    ''' <summary>
    ''' Property values that GetSheetFormatWorkaround maps to the enum value 12.
    ''' </summary>
    Private Const _customFormatGerman As String = "Benutzerdefiniert"
    Private Const _customFormatEnglish As String = "Custom"

    ''' <summary>
    ''' Parsed XML data file cached by GetXmlDataFile. The flag records that extraction was
    ''' attempted, so a file without data or a failed extraction is not retried, and later calls
    ''' return whatever was cached, possibly Nothing.
    ''' </summary>
    Private _xmlDataFile As DataFile
    Private _xmlDataFileAccessed As Boolean


    ''' <summary>
    ''' Lazy caches of custom property names: visible names at document level, visible names per
    ''' configuration (keyed case-insensitively by configuration name), and invisible names. Nothing
    ''' means not loaded yet, and the setters reset or rebuild them after adding or deleting a
    ''' property.
    ''' </summary>
    Private _customPropertyNames As String()
    Private ReadOnly _customPropertyNamesByConfig As New Dictionary(Of String, String())(2, System.StringComparer.OrdinalIgnoreCase)
    Private _invisibleCustomPropertyNames As String()

    ''' <summary>
    ''' Texts stored for Yes/No properties. Reading compares only against "Yes", ignoring case, so
    ''' "yes" reads as True and any other non-empty text, including "No", reads as False.
    ''' </summary>
    Private Const _trueValue As String = "Yes"
    Private Const _falseValue As String = "No"

    Public ReadOnly Property Application As SolidDocumentManager
        Get
            Return Me._app
        End Get
    End Property

    Public ReadOnly Property Document As ISwDMDocument18
        Get
            Return Me._document
        End Get
    End Property


    ''' <summary>
    ''' Read from the COM document on every access. It serves as the root of dependency discovery
    ''' and as the source of the extension for GetDocumentType.
    ''' </summary>
    Public ReadOnly Property Path As String
        Get
            Return Me._document.FullName
        End Get
    End Property

    ''' <summary>
    '''     Creates a new instance of this class, wrapping the given SDM document.
    ''' </summary>
    ''' <exception cref="ArgumentNullException">If the document is <c>null</c>.</exception>
    Public Sub New(app As SolidDocumentManager, document As ISwDMDocument18)
        If app Is Nothing Then
            Throw New ArgumentNullException("app")
        ElseIf document Is Nothing Then
            Throw New ArgumentNullException("document")
        End If

        Me._app = app
        Me._document = document

        ' The configuration manager is taken once here for the configuration-level property
        ' helpers. The public configuration queries fetch and release their own managers instead.
        Me._configMgr = document.ConfigurationManager
    End Sub

    ''' <summary>
    '''     Creates a new instance of this class, wrapping the given SDM document.
    ''' </summary>
    ''' <exception cref="ArgumentNullException">If the document is <c>null</c>.</exception>
    <Obsolete("Use overload that passes a SolidDocumentManager instance. Class may not work as expected.")>
    Public Sub New(document As ISwDMDocument18)
        If document Is Nothing Then
            Throw New ArgumentNullException("document")
        End If

        ' No manager is stored, so members that need _app, such as GetDependencies2, require the
        ' other constructor.
        Me._app = Nothing
        Me._document = document

        Me._configMgr = document.ConfigurationManager
    End Sub

    ''' <summary>
    '''     Replaces references in the file.
    '''     For example:
    '''     <code>doc.ReplaceReference("C:\2D\MD_9002-1234\Content\MD_9002-1234-D-18.SLDPRT", "C:\2D\MD_9002-1234\Content\MD_9002-1234-E-18.SLDPRT")</code>
    '''     replaces the reference of the part "MD_9002-1234-D-18.SLDPRT" with the part "MD_9002-1234-E-18.SLDPRT".
    '''     References are typically visited by
    '''     <see cref="SolidDocMgrDocument.GetDependencies2" />.
    ''' </summary>
    ''' <param name="originalPath">From path</param>
    ''' <param name="newPath">To path</param>
    Public Sub ReplaceReference(originalPath As String, newPath As String)
        ' Empty strings are rejected like Nothing, both with ArgumentNullException. The change is
        ' recorded on the COM document, and GetReplacedReferences reads back the changed pairs
        ' through GetChangedReferences.
        If String.IsNullOrEmpty(originalPath) Then
            Throw New ArgumentNullException("originalPath")
        ElseIf String.IsNullOrEmpty(newPath) Then
            Throw New ArgumentNullException("newPath")
        End If

        Me._document.ReplaceReference(originalPath, newPath)
    End Sub

    ''' <summary>
    '''     This method writes any changes made to the properties of the document to disk.
    ''' </summary>
    Public Sub Save()
        ' Any result other than zero is treated as failure. It is raised with the document path
        ' and the SDK error code, so a failed save never passes silently.
        Dim result As SwDmDocumentSaveError = Me._document.Save()

        If result <> CType(0, SwDmDocumentSaveError) Then
            Throw New SolidWorkDocMgrSaveException(Me._document.FullName, result)
        End If
    End Sub

    ''' <summary>
    '''     This method writes any changes made to the properties of the document to the specified file.
    ''' </summary>
    ''' <param name="path">
    '''     specifies the path at which the currently open file will be saved.
    '''     This must be the full path to the file specified as both a local
    '''     file path and the file extension must be included.  Relative paths
    '''     are not supported.
    ''' </param>
    Public Sub SaveAs(path As String)
        ' Uses the same zero-means-success check as Save, but the exception names the target path
        ' instead of the current one.
        Dim result As SwDmDocumentSaveError = Me._document.SaveAs(path)

        If result <> CType(0, SwDmDocumentSaveError) Then
            Throw New SolidWorkDocMgrSaveException(path, result)
        End If
    End Sub

    Public Sub Close()
        ' Only closes the COM document. The reference itself is released later by Dispose, and
        ' after Dispose _document is Nothing, so Close then does nothing.
        If Me._document IsNot Nothing Then
            Me._document.CloseDoc()
        End If
    End Sub

    ''' <summary>
    '''     Obtains the preview image (in png format) from this document, if present.
    ''' </summary>
    ''' <param name="fallbackToBmp"><c>true</c> if the BMP preview shall be queried if there is no PNG preview.</param>
    ''' <exception cref="SolidWorkDocMgrException">If no preview is present or an error occurred.</exception>
    Public Function GetPreview(fallbackToBmp As Boolean) As Image
        ' The Boolean overload of GetPreviewBytes throws, rather than returning Nothing, when the
        ' PNG is missing and no fallback is requested. Nothing reaches this check only when the
        ' bitmap fallback came back without bytes.
        Dim imageBytes As Byte() = Me.GetPreviewBytes(fallbackToBmp)

        If imageBytes Is Nothing Then
            Return Nothing
        End If

        ' Image.FromStream decodes whichever format the bytes hold, PNG from the first attempt or
        ' BMP from the fallback.
        Using memoryStream As New MemoryStream(imageBytes)
            Return Image.FromStream(memoryStream)
        End Using
    End Function

    ''' <summary>
    '''     Obtains the preview image bytes (in png format) from this document, if present.
    ''' </summary>
    ''' <param name="fallbackToBmp"><c>true</c> if the BMP preview shall be queried if there is no PNG preview.</param>
    ''' <exception cref="SolidWorkDocMgrException">If no preview is present or an error occurred.</exception>
    Public Function GetPreviewBytes(fallbackToBmp As Boolean) As Byte()
        Dim previewError As SwDmPreviewError
        ' The PNG preview is tried first. Its error code is used only in the exception message
        ' when no fallback is allowed.
        Dim rawImage As Byte() = DirectCast(Me.Document.GetPreviewPNGBitmapBytes(previewError), Byte())

        If rawImage Is Nothing Then
            If fallbackToBmp Then
                rawImage = Me.GetPreviewBitmapBytes()
            Else
                Throw New SolidWorkDocMgrException(String.Format("Failed to access preview bytes. Error was {0}.", previewError))
            End If
        End If

        Return rawImage
    End Function

    ''' <summary>
    '''     Fallback method for SolidWorks 2013 and prior.
    ''' </summary>
    Private Function GetPreviewBitmapBytes() As Byte()
        Dim previewError As SwDmPreviewError
        Dim rawImage As Byte() = DirectCast(Me.Document.GetPreviewBitmapBytes(previewError), Byte())

        ' Error codes 0 and 2 are both accepted, and the returned bytes are passed through
        ' unchanged, which may be Nothing. Every other code raises SolidWorkDocMgrException.
        Select Case previewError
            Case CType(0, SwDmPreviewError), CType(2, SwDmPreviewError)
                Return rawImage

            Case Else
                Throw New SolidWorkDocMgrException(String.Format("Failed to access preview bitmap bytes. Error was {0}.", previewError))
        End Select
    End Function

    ''' <summary>
    '''     Obtains a previewimage (in png format) from this document, if present.
    ''' </summary>
    ''' <param name="options">Flags that determine exactly which method shall be used to access the preview image.</param>
    ''' <exception cref="SolidWorkDocMgrException">If no preview is present or an error occurred.</exception>
    Public Function GetPreview(Optional options As PreviewOptions = PreviewOptions.FormatFallback) As Image
        ' Decodes the same way as the Boolean overload, but is driven by PreviewOptions, where a
        ' missing preview yields Nothing instead of an exception.
        Dim imageBytes As Byte() = Me.GetPreviewBytes(options)

        If imageBytes Is Nothing Then
            Return Nothing
        End If

        Using memoryStream As New MemoryStream(imageBytes)
            Return Image.FromStream(memoryStream)
        End Using
    End Function

    ''' <summary>
    '''     Obtains the preview image bytes (in png format) from this document, if present.
    ''' </summary>
    ''' <param name="options">Flags that determine exactly which method shall be used to access the preview image.</param>
    ''' <exception cref="SolidWorkDocMgrException">If no preview is present or an error occurred.</exception>
    Public Function GetPreviewBytes(Optional options As PreviewOptions = PreviewOptions.FormatFallback) As Byte()
        ' Each invocation makes exactly one SDK call, and the Bitmap flag alone chooses between
        ' the bitmap and the PNG preview.
        Dim rawImage As Byte()
        Dim errCode As SwDmPreviewError

        ' Fetch preview.
        If options.HasFlag(PreviewOptions.Bitmap) Then
            rawImage = DirectCast(Me.Document.GetPreviewBitmapBytes(errCode), Byte())
        Else
            rawImage = DirectCast(Me.Document.GetPreviewPNGBitmapBytes(errCode), Byte())
        End If

        ' Handle possible errors in fetching the preview.
        If rawImage Is Nothing Then
            If options.HasFlag(PreviewOptions.FormatFallback) Then
                _log.DebugFormat("Failed to read preview data from file {0}: {1}. Falling back to other mode if possible.", Me, errCode.ToString())

                ' Remove fallback flag from option, add / remove bitmap flag.
                Dim optionsForFallabck As PreviewOptions = (options And (Not PreviewOptions.FormatFallback)) Xor PreviewOptions.Bitmap

                rawImage = Me.GetPreviewBytes(optionsForFallabck)
            Else
                ' Without the fallback flag, the failure is only logged and Nothing is returned to
                ' the caller.
                _log.InfoFormat("Failed to read preview data from file {0}: {1}. Not returning image.", Me, errCode.ToString())
            End If
        End If

        Return rawImage
    End Function

    ''' <summary>
    '''     Obtains the sheet format of a certain sheet in the drawing.
    ''' </summary>
    ''' <param name="sheetName">The name of the sheet.</param>
    ''' <returns>
    '''     The sheet format of <paramref name="sheetName" /> or <c>null</c> if the sheet format is not set or
    '''     <paramref name="sheetName" />
    '''     could not be found.
    ''' </returns>
    Public Function GetSheetFormat(sheetName As String) As swDwgPaperSizes_e?
        Dim propertiesObj As Object = Nothing
        ' When GetSheetProperties returns 1, it fills propertiesObj with a Double array whose
        ' first element is converted with CInt and cast to the paper-size enum. Any other result
        ' falls back to reading custom properties.
        Dim result As Integer = Me._document.GetSheetProperties(sheetName, propertiesObj)

        If result = 1 Then
            Dim properties As Double() = DirectCast(propertiesObj, Double())

            Return CType(CInt(properties(0)), swDwgPaperSizes_e)
        Else
            If _log.IsDebugEnabled Then
                _log.DebugFormat("Using old, dirty workaround to get drawing format for {0}!", Me)
            End If

            ' The workaround never returns Nothing, so this overload returns a value for any sheet
            ' name it is given.
            Return GetSheetFormatWorkaround()
        End If
    End Function

    ''' <summary>
    '''     Workaround for SolidWorks 2009 DocumentManager API, which does not provide a method
    '''     to obtain the sheet format w/o opening the document.
    ''' </summary>
    Private Function GetSheetFormatWorkaround() As swDwgPaperSizes_e
        ' Both reads pass Text as the type. The variable is reset in between because
        ' GetCustomProperty returns the stored type through it.
        Dim propertyType As SwDmCustomInfoType = SwDmCustomInfoType.swDmCustomInfoText
        Dim formatGerman As String = Me._document.GetCustomProperty(_formatPropertyGerman, propertyType)
        propertyType = SwDmCustomInfoType.swDmCustomInfoText
        Dim formatEnglish As String = Me._document.GetCustomProperty(_formatPropertyEnglish, propertyType)

        Dim format As String

        ' When both language variants are set, English wins unless the current UI language is
        ' German. For example, with German "A3" and English "A4", UI culture de-DE gives "A3" and
        ' en-US gives "A4".
        If Not [String].IsNullOrEmpty(formatGerman) AndAlso Not [String].IsNullOrEmpty(formatEnglish) Then
            Dim preferEnglish As Boolean = (Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName <> "de")

            _log.WarnFormat("Different German ({0}) and English ({1}) formats in '{2}' detected. Prefer English format = {3}", formatGerman, formatEnglish, Me, preferEnglish)

            If preferEnglish Then
                format = formatEnglish
            Else
                format = formatGerman
            End If
        ElseIf Not [String].IsNullOrEmpty(formatGerman) Then
            format = formatGerman
        ElseIf Not [String].IsNullOrEmpty(formatEnglish) Then
            _log.WarnFormat("Using English drawing format '{0}' only, in '{1}'.", formatEnglish, Me)

            format = formatEnglish
        Else
            ' Neither property is set, so format stays Nothing and falls through to Case Else
            ' below.
            format = Nothing
        End If

        ' Maps the size text to a paper-size enum value by number. For example, "A3" returns 8,
        ' and "Custom" or "Benutzerdefiniert" returns 12. Unknown text, or no text at all, returns
        ' 0, the same value as "A", so callers cannot tell a missing format from size A.
        Select Case format
            Case "A0"
                Return CType(11, swDwgPaperSizes_e)
            Case "A1"
                Return CType(10, swDwgPaperSizes_e)
            Case "A2"
                Return CType(9, swDwgPaperSizes_e)
            Case "A3"
                Return CType(8, swDwgPaperSizes_e)
            Case "A4"
                Return CType(6, swDwgPaperSizes_e)
            Case "A"
                Return CType(0, swDwgPaperSizes_e)
            Case "B"
                Return CType(2, swDwgPaperSizes_e)
            Case "C"
                Return CType(3, swDwgPaperSizes_e)
            Case "D"
                Return CType(4, swDwgPaperSizes_e)
            Case "E"
                Return CType(5, swDwgPaperSizes_e)
            Case _customFormatEnglish, _customFormatGerman
                Return CType(12, swDwgPaperSizes_e)
            Case Else
                Return CType(0, swDwgPaperSizes_e)
        End Select
    End Function

    ''' <summary>
    '''     Returns the active DocumentSheetField value for the whole drawing, or <c>null</c> if none could be determined.
    ''' </summary>
    Public Function GetSheetFormat() As swDwgPaperSizes_e?
        ' Only the first sheet is consulted, so the formats of other sheets do not affect the
        ' result. Nothing is returned only when the document reports no sheets.
        Dim sheetNames As String() = DirectCast(Me._document.GetSheetNames(), String())
        Dim format As swDwgPaperSizes_e?

        If sheetNames IsNot Nothing AndAlso sheetNames.Length > 0 Then
            format = Me.GetSheetFormat(sheetNames(0))
        Else
            format = Nothing
        End If

        Return format
    End Function

    ''' <summary>
    '''     Returns the name of the active configuration or <c>null</c> if none is available.
    ''' </summary>
    Public Function GetActiveConfigurationName() As String
        ' Each configuration query takes its own configuration manager and releases it in Finally,
        ' even when the SDK call throws, instead of sharing _configMgr.
        Dim configMgr As ISwDMConfigurationMgr = Me._document.ConfigurationManager

        Try
            Return configMgr.GetActiveConfigurationName()
        Finally
            Marshal.ReleaseComObject(configMgr)
        End Try
    End Function

    ''' <summary>
    '''     Returns the active configuration.
    ''' </summary>
    Public Function GetActiveConfiguration() As ISwDMConfiguration
        Dim configMgr As ISwDMConfigurationMgr = Me._document.ConfigurationManager

        Try
            Dim configName As String = configMgr.GetActiveConfigurationName()

            ' The configuration object is returned without being released, so releasing it is left
            ' to the caller.
            If configName Is Nothing Then
                Return Nothing
            Else
                Return configMgr.GetConfigurationByName(configName)
            End If
        Finally
            Marshal.ReleaseComObject(configMgr)
        End Try
    End Function

    Public Function GetConfigurationNames() As String()
        Dim configMgr As ISwDMConfigurationMgr = Me._document.ConfigurationManager

        Try
            Return DirectCast(configMgr.GetConfigurationNames(), String())
        Finally
            Marshal.ReleaseComObject(configMgr)
        End Try
    End Function

    Public Function GetConfigurationCount() As Integer
        Dim configMgr As ISwDMConfigurationMgr = Me._document.ConfigurationManager

        Try
            Return configMgr.GetConfigurationCount()
        Finally
            Marshal.ReleaseComObject(configMgr)
        End Try
    End Function

    ''' <summary>
    '''     Visits all external references (part dependencies) in a document and all document-internal references, as listed by GetAllExternalReferences:
    ''' </summary>
    Public Function GetDependencies() As ISet(Of String)
        ' Behaves like GetDependencies(True, True): in-context components and external references
        ' are both included, and only the file set of the result is kept.
        Dim result As DependencyResult = Me.GetDependencies2(True, True)

        Return result.Files
    End Function

    ''' <summary>
    '''     Visits all external references (part dependencies) in a document and all document-internal references, as listed by GetAllExternalReferences:
    ''' </summary>
    Public Function GetDependencies(inContext As Boolean, externalReferences As Boolean) As ISet(Of String)
        Dim result As DependencyResult = Me.GetDependencies2(inContext, externalReferences)

        Return result.Files
    End Function


    ''' <summary>
    '''     Visits all external references (part dependencies) in a document and all document-internal referencs, as listed by GetAllExternalReferences:
    ''' </summary>
    Public Function GetDependencies2(inContext As Boolean, externalReferences As Boolean) As DependencyResult
        ' The filter starts at 65 and is replaced, not combined, by 26 when inContext is set.
        ' externalReferences then ORs in 2 and 32. For example, both flags True give 26 Or 2 Or 32
        ' = 58, only externalReferences gives 65 Or 2 Or 32 = 99, and neither leaves 65.
        Dim searchOption As SwDMSearchOption = _app.Application.GetSearchOptionObject()
        searchOption.SearchFilters = 65

        If inContext Then
            searchOption.SearchFilters = 26
        End If

        If externalReferences Then
            searchOption.SearchFilters = searchOption.SearchFilters Or 2 Or 32
        End If

        ' Adds the folder of the document being scanned to the search paths used when its
        ' references are resolved.
        searchOption.AddSearchPath(System.IO.Path.GetDirectoryName(Me.Path))

        ' The context carries the shared search option, the two flags and all collected results
        ' through every recursive call. It is disposed after ToResult has built the returned
        ' value.
        Using context As New DependencyContext(Me.Path, searchOption, inContext, externalReferences)
            ' The root call passes False for the virtual flag, so the name without extension given
            ' here is not used to label anything. Only virtual documents record their findings
            ' under a component name.
            CollectDependencies(context, System.IO.Path.GetFileNameWithoutExtension(Me.Path), Me._document, False)

            ' The XML fallback runs only when at least one virtual component failed to open. Its
            ' references are added to the same context before ToResult.
            If context.HasVirtualDocumentOpenFailure Then
                ' Transitive dependencies hidden in a virtual component cannot be found if the virtual component fails to load.
                ' In such cases, read the dependencies directly from the datafile; it'll be slower, but it'll give results.
                _log.DebugFormat("Failed to check at least one virtual component in document {0}. Will try to read the XML datafile to get the entire structure.", Me)

                CollectDependenciesFromDataFile(context)
            End If

            Return context.ToResult()
        End Using
    End Function

    ''' <summary>
    ''' Scans one document's external references into the context. For non-part documents with
    ''' flagged references, it recurses into their virtual components. isPart is decided only by the
    ''' ".sldprt" extension, compared ignoring case.
    ''' </summary>
    Private Shared Sub CollectDependencies(context As DependencyContext, componentName As String, document As ISwDMDocument18, isVirtualDoc As Boolean)
        Dim isPart As Boolean = (".sldprt").Equals(System.IO.Path.GetExtension(document.FullName), StringComparison.OrdinalIgnoreCase)

        Dim openErrorsObj As Object = Nothing
        Dim referencedDocObj As Object = Nothing
        Dim resolvedDocObj As Object = Nothing

        ' GetAllExternalReferences4 returns the reference paths and fills parallel arrays through
        ' its ByRef arguments. The loop reads openErrors and referencedDocs with the same index as
        ' the path array.
        Dim externalReferencesRaw As String() = DirectCast(document.GetAllExternalReferences4(context.SearchOption, openErrorsObj, referencedDocObj, resolvedDocObj), String())

        Dim openErrors As Integer() = DirectCast(openErrorsObj, Integer())
        Dim referencedDocs As Boolean() = DirectCast(referencedDocObj, Boolean())

        ' Starts as False, since Nothing converts to False for a Boolean. It becomes True once any
        ' entry is flagged in the referenced-document array.
        Dim hasInvalidPartReferences As Boolean = Nothing

        If externalReferencesRaw IsNot Nothing Then
            For i As Integer = 0 To externalReferencesRaw.Length - 1
                Dim referencedFilePath As String = externalReferencesRaw(i)
                Dim openError As Integer = openErrors(i)

                ' Entries whose open error code is 1 are skipped entirely and neither collected
                ' nor flagged.
                If openError <> 1 Then
                    ' Unflagged entries become file dependencies. Flagged entries are not
                    ' collected but mark this document as having such references.
                    If Not referencedDocs(i) Then
                        Dim fileName As String = System.IO.Path.GetFileName(referencedFilePath)

                        ' Ignore any file references to the current toplevel document.
                        If Not context.RootDocument.Equals(fileName, StringComparison.OrdinalIgnoreCase) Then
                            ' Inside a virtual component, each outside file is also registered
                            ' under that component's name. It sets both the transitive-non-virtual
                            ' and invalid-reference flags on the context.
                            If isVirtualDoc Then
                                context.RegisterTransitiveDependency(componentName, fileName)
                                context.ContainsTransitiveNonVirtualComponents = True
                                context.ContainsInvalidReferences = True
                            End If

                            ' A path is added only when CheckedFiles.Add accepts its file name. A
                            ' name already checked, here or for a virtual component, is not added
                            ' again from another folder.
                            If context.CheckedFiles.Add(fileName) Then
                                context.References.Add(referencedFilePath)
                            End If
                        End If
                    Else
                        hasInvalidPartReferences = True

                        ' In a top-level part, flagged entries set ContainsInvalidReferences. In
                        ' other document types they lead to the virtual component scan below
                        ' instead.
                        If isPart AndAlso Not isVirtualDoc Then
                            context.ContainsInvalidReferences = True
                        End If
                    End If
                End If
            Next

            ' Only non-part documents with flagged entries are searched for virtual components,
            ' and only when the context was created for in-context search.
            If hasInvalidPartReferences AndAlso Not isPart Then
                context.ContainsVirtualComponents = True

                If context.InContext Then
                    ' Only the top-level call does this, when the caller did not request external
                    ' references. Because the search option is shared, bit 32 stays set for every
                    ' later lookup in this run, including recursive ones.
                    If Not isVirtualDoc AndAlso Not context.ExternalReferences Then
                        context.SearchOption.SearchFilters = context.SearchOption.SearchFilters Or 32
                    End If

                    Dim configMgr As ISwDMConfigurationMgr = document.ConfigurationManager
                    ' Components come from the active configuration only. The configuration and
                    ' its manager are released as soon as the component list has been read.
                    Dim cfg As ISwDMConfiguration14 = DirectCast(configMgr.GetConfigurationByName(configMgr.GetActiveConfigurationName()), ISwDMConfiguration14)

                    Dim components As Object() = DirectCast(cfg.GetComponents(), Object())

                    Marshal.ReleaseComObject(cfg)
                    Marshal.ReleaseComObject(configMgr)

                    If components IsNot Nothing Then
                        For Each compObj As Object In components
                            Dim component As ISwDMComponent9 = DirectCast(compObj, ISwDMComponent9)

                            Try
                                If Not component.IsVirtual Then
                                    Continue For
                                End If

                                ' The virtual component's file name is marked as checked before it
                                ' is opened. A component shared by several parents is therefore
                                ' opened once, and a reference cycle cannot recurse without end.
                                If Not context.CheckedFiles.Add(System.IO.Path.GetFileName(component.PathName)) Then
                                    Continue For
                                End If

                                Dim docError As SwDmDocumentOpenError
                                Dim toplevelDoc As ISwDMDocument18 = DirectCast(component.GetDocument2(True, context.SearchOption, docError), ISwDMDocument18)

                                ' A failed open sets HasVirtualDocumentOpenFailure so that
                                ' GetDependencies2 reads the XML data file afterwards. The loop
                                ' then continues with the next component.
                                If toplevelDoc Is Nothing Then
                                    ' Flag this open error so a fallback to the XML data file can be done.
                                    _log.InfoFormat("Failed to access document for virtual component '{0}'. Result was {1}.", component.PathName, docError.ToString())
                                    context.HasVirtualDocumentOpenFailure = True

                                    Continue For
                                End If

                                ' Recurses with the virtual flag set, so references found there
                                ' are registered under the component's name.
                                CollectDependencies(context, component.Name, toplevelDoc, True)

                                ' Each opened virtual document is closed and released before the
                                ' next component. The component itself is released in Finally,
                                ' which also runs when Continue For leaves early.
                                toplevelDoc.CloseDoc()
                                Marshal.ReleaseComObject(toplevelDoc)
                            Finally
                                Marshal.ReleaseComObject(component)
                            End Try
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds references from the parsed XML data file to the same context and passes along the map
    ''' of replaced references. When GetXmlDataFile returns Nothing, nothing is added, and its
    ''' exceptions propagate to the caller of GetDependencies2.
    ''' </summary>
    Private Sub CollectDependenciesFromDataFile(context As DependencyContext)
        ' Read from data file and update references. Also, compute changed references for correct results.
        Dim changedReferences As IDictionary(Of String, String) = Me.GetReplacedReferences()

        Dim xmlDataFile As DataFile = Me.GetXmlDataFile()

        If xmlDataFile IsNot Nothing Then
            xmlDataFile.GetReferences(True, False, context.References, changedReferences, context.ContainsTransitiveNonVirtualComponents)
        End If
    End Sub

    ''' <summary>
    '''     Gets the replaced references.
    ''' </summary>
    ''' <returns>The dictionary of replaced references, keyed by the old path. The new path is supplied as the dictionary value.</returns>
    Public Function GetReplacedReferences() As IDictionary(Of String, String)
        Dim originalRefObj As Object = Nothing
        Dim newRefObj As Object = Nothing

        ' GetChangedReferences fills two parallel arrays of old and new paths. A missing old array
        ' means there are no changes, and an empty dictionary is returned.
        Document.GetChangedReferences(originalRefObj, newRefObj)

        If originalRefObj Is Nothing Then
            Return New Dictionary(Of String, String)(0)
        End If

        Dim originalReferences As String() = DirectCast(originalRefObj, String())
        Dim newReferences As String() = DirectCast(newRefObj, String())

        ' Keys compare case-insensitively under the invariant culture, so paths differing only in
        ' case share one entry. If the same old path is listed twice, the later new path wins
        ' because the indexer overwrites.
        Dim result As New Dictionary(Of String, String)(originalReferences.Length, System.StringComparer.Create(CultureInfo.InvariantCulture, True))

        For i As Integer = 0 To originalReferences.Length - 1
            result(originalReferences(i)) = newReferences(i)
        Next

        Return result
    End Function

    ''' <summary>
    '''     Returns the type of the document.
    ''' </summary>
    ''' <returns>The type of the document. If the document type is not DRW, ASM or PRT the result is swDocNONE.</returns>
    Public Function GetDocumentType() As swDocumentTypes_e
        ' The type is inferred only from the upper-cased file extension, so "part.sldprt" and
        ' "PART.SLDPRT" both give a part. The file contents are not inspected.
        Select Case System.IO.Path.GetExtension(Me.Path).ToUpperInvariant()
            Case ".SLDPRT", ".PRT"
                Return swDocumentTypes_e.swDocPART
            Case ".SLDASM", ".ASM"
                Return swDocumentTypes_e.swDocASSEMBLY
            Case ".SLDDRW", ".DRW"
                Return swDocumentTypes_e.swDocDRAWING
            Case Else
                Return swDocumentTypes_e.swDocNONE
        End Select
    End Function

    ''' <summary>
    '''     Returns the XML data file of this document, reading it once on first access.
    ''' </summary>
    Public Function GetXmlDataFile() As DataFile
        Dim xmlError As SwDmXmlDataError

        ' Extraction happens once per instance. The flag is set in Finally whether extraction
        ' succeeded, found no data or threw, so later calls return the cached value, which stays
        ' Nothing after any failure.
        If Not Me._xmlDataFileAccessed Then
            If _log.IsDebugEnabled Then
                _log.DebugFormat("Reading XmlDataFile for '{0}'.", Me)
            End If

            ' The lock serialises extraction with any other code that locks this instance.
            SyncLock Me
                ' GetXmlStream writes the data into a fresh temporary file. That file is deleted
                ' in Finally after parsing or after a failure.
                Dim tempFile As String = System.IO.Path.GetTempFileName()

                Try
                    Me.Document.GetXmlStream(tempFile, xmlError)

                    ' Code 0 with a non-empty file is parsed. Code 0 with an empty file, or code
                    ' 1, only logs a warning and leaves the cache as Nothing. Any other code
                    ' throws.
                    Select Case xmlError
                        Case CType(0, SwDmXmlDataError)
                            If New FileInfo(tempFile).Length > 0L Then
                                Me._xmlDataFile = DataFile.Parse(tempFile)
                            Else
                                _log.WarnFormat("I have succesfully extracted the XML DataFile of '{0}' but the resulting file ({1}) is empty.", Me, tempFile)
                            End If

                        Case CType(1, SwDmXmlDataError)
                            _log.WarnFormat("The file '{0}' contains no XML data file.", Me)

                        Case Else
                            Throw New SolidWorkDocMgrException(String.Format("Failed to extract XML-Data from file. SolidWorks reported {0}.", xmlError.ToString()))
                    End Select
                Catch ex As Exception
                    ' Every exception, including the SolidWorkDocMgrException thrown just above,
                    ' is wrapped once more with the temporary file name.
                    Throw New SolidWorkDocMgrException(String.Format("Failed to write or parse XML DataFile of '{0}', using the temporary file '{1}'.", Me, tempFile), ex)
                Finally
                    File.Delete(tempFile)
                    Me._xmlDataFileAccessed = True
                End Try
            End SyncLock
        End If

        Return Me._xmlDataFile
    End Function

    ''' <summary>
    ''' Loaded on first access and reloaded after a setter has cleared the cache. It is never
    ''' Nothing: a document without properties yields the shared empty array.
    ''' </summary>
    Public ReadOnly Property CustomPropertyNames As String()
        Get
            If Me._customPropertyNames Is Nothing Then
                ReloadCustomPropertyNames()
            End If

            Return Me._customPropertyNames
        End Get
    End Property

    ''' <summary>
    ''' Uses the same lazy loading as CustomPropertyNames, but for invisible properties, and is also
    ''' never Nothing.
    ''' </summary>
    Public ReadOnly Property InvisibleCustomPropertyNames As String()
        Get
            If Me._invisibleCustomPropertyNames Is Nothing Then
                ReloadInvisiblePropertyNames()
            End If

            Return Me._invisibleCustomPropertyNames
        End Get
    End Property

    Private Sub ReloadCustomPropertyNames()
        Me._customPropertyNames = DirectCast(Me._document.GetCustomPropertyNames(), String())

        If Me._customPropertyNames Is Nothing Then
            Me._customPropertyNames = _emptyStringArray
        End If
    End Sub


    ''' <summary>
    ''' A cache miss loads the names for that configuration. The property name must match exactly,
    ''' because Array.IndexOf uses string equality even though configurations are keyed
    ''' case-insensitively.
    ''' </summary>
    Private Function ConfigHasCustomProperty(configName As String, name As String) As Boolean
        Dim customPropertyNames As String() = Nothing

        If Not Me._customPropertyNamesByConfig.TryGetValue(configName, customPropertyNames) Then
            customPropertyNames = ReloadCustomPropertyNames(configName)
        End If

        Return (Array.IndexOf(customPropertyNames, name) <> -1)
    End Function

    ''' <summary>
    ''' Refreshes and returns the cached names of one configuration. An unknown configuration drops
    ''' its cache entry and yields the empty array, so ConfigHasCustomProperty reports False for it.
    ''' </summary>
    Private Function ReloadCustomPropertyNames(configName As String) As String()
        Dim sldConfig As ISwDMConfiguration = Me._configMgr.GetConfigurationByName(configName)

        If sldConfig Is Nothing Then
            Me._customPropertyNamesByConfig.Remove(configName)

            Return _emptyStringArray
        Else
            Dim customPropertyNames As String() = DirectCast(sldConfig.GetCustomPropertyNames(), String())

            If customPropertyNames Is Nothing Then
                customPropertyNames = _emptyStringArray
            End If

            Me._customPropertyNamesByConfig(configName) = customPropertyNames

            Return customPropertyNames
        End If
    End Function

    Private Sub ReloadInvisiblePropertyNames()
        Me._invisibleCustomPropertyNames = DirectCast(Me._document.GetInvisibleCustomPropertyNames(), String())

        If Me._invisibleCustomPropertyNames Is Nothing Then
            Me._invisibleCustomPropertyNames = _emptyStringArray
        End If
    End Sub

    ''' <summary>
    ''' Routes to the visible or invisible lookup. propertyType is a ByVal parameter here, so the
    ''' type the SDK writes back stays local and does not reach callers of this overload.
    ''' </summary>
    Private Function GetCustomProperty(propertyName As String, propertyType As SwDmCustomInfoType, visible As Boolean) As String
        If visible Then
            Return GetVisibleCustomProperty(propertyName, propertyType)
        End If

        Return GetInvisibleCustomProperty(propertyName, propertyType)
    End Function

    ''' <summary>
    ''' Returns Nothing without calling the SDK unless the name is in the cached invisible names,
    ''' matched case-sensitively. A property added elsewhere after the cache was filled is not seen
    ''' until a setter resets the cache.
    ''' </summary>
    Private Function GetInvisibleCustomProperty(propertyName As String, ByRef propertyType As SwDmCustomInfoType) As String
        If [String].IsNullOrEmpty(propertyName) Then
            Throw New ArgumentNullException("propertyName")
        End If

        If Me._invisibleCustomPropertyNames Is Nothing Then
            ReloadInvisiblePropertyNames()
        End If

        If Array.IndexOf(Me._invisibleCustomPropertyNames, propertyName) >= 0 Then
            Return Me.Document.GetInvisibleCustomProperty(propertyName, propertyType)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' For example, with cached names {"Weight"}, asking for "weight" returns Nothing without any
    ''' SDK call. The SDK reports the stored type back through the ByRef propertyType.
    ''' </summary>
    Private Function GetVisibleCustomProperty(propertyName As String, ByRef propertyType As SwDmCustomInfoType) As String
        If [String].IsNullOrEmpty(propertyName) Then
            Throw New ArgumentNullException("propertyName")
        End If

        If Me._customPropertyNames Is Nothing Then
            ReloadCustomPropertyNames()
        End If

        If Array.IndexOf(Me._customPropertyNames, propertyName) >= 0 Then
            Return Me.Document.GetCustomProperty(propertyName, propertyType)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' No name cache is consulted: GetCustomProperty2 is called directly, and Nothing comes from
    ''' here only when the configuration does not exist. Callers passing a constant type hand over a
    ''' temporary, so the reported type is discarded.
    ''' </summary>
    Private Function GetVisibleCustomPropertyOnConfig(configName As String, propertyName As String, ByRef propertyType As SwDmCustomInfoType) As String
        If [String].IsNullOrEmpty(propertyName) Then
            Throw New ArgumentNullException("propertyName")
        End If

        Dim sldConfig As ISwDMConfiguration14 = DirectCast(Me._configMgr.GetConfigurationByName(configName), ISwDMConfiguration14)

        If sldConfig Is Nothing Then
            Return Nothing
        End If

        Dim value As String = sldConfig.GetCustomProperty2(propertyName, propertyType)

        Marshal.ReleaseComObject(sldConfig)

        Return value
    End Function

    Public Function GetCustomProperty(propertyName As String, visible As Boolean) As String
        Return GetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoText, visible)

    End Function


    ''' <summary>
    ''' Reads a visible property as text. The requested type only seeds the value that the SDK may
    ''' overwrite.
    ''' </summary>
    Public Function GetCustomProperty(propertyName As String) As String
        Return GetCustomProperty(propertyName, True)
    End Function

    <Obsolete("Function not guaranteed to work.")>
    Public Function GetCustomPropertyAsDate(propertyName As String, visible As Boolean) As DateTime
        ' Reads with the Number type and parses with the invariant culture. A missing or empty
        ' value returns Nothing, which for DateTime is DateTime.MinValue, and text that does not
        ' parse throws FormatException.
        Dim value As String = GetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoNumber, visible)

        If Not [String].IsNullOrEmpty(value) Then
            Return DateTime.Parse(value, CultureInfo.InvariantCulture)
        End If

        Return Nothing
    End Function

    <Obsolete("Function not guaranteed to work.")>
    Public Function GetCustomPropertyAsDate(propertyName As String) As DateTime
        Return GetCustomPropertyAsDate(propertyName, True)
    End Function

    Public Function GetCustomPropertyAsInt32(propertyName As String, visible As Boolean) As Int32
        ' A missing or empty value returns 0, because Nothing converts to 0 for Int32, so callers
        ' cannot tell it apart from a stored zero. For example, "42" gives 42, while "4.5" throws
        ' FormatException.
        Dim value As String = GetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoNumber, visible)

        If Not [String].IsNullOrEmpty(value) Then
            Return Int32.Parse(value, CultureInfo.InvariantCulture)
        End If

        Return Nothing
    End Function

    Public Function GetCustomPropertyAsInt32(propertyName As String) As Int32
        Return GetCustomPropertyAsInt32(propertyName, True)
    End Function

    Public Function GetCustomPropertyAsDouble(propertyName As String, visible As Boolean) As Double?
        ' Returns Nothing for a missing or empty value. Otherwise parsing uses the invariant
        ' culture, so "2.5" gives 2.5 regardless of the current culture.
        Dim value As String = GetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoNumber, visible)

        If Not [String].IsNullOrEmpty(value) Then
            Return Double.Parse(value, CultureInfo.InvariantCulture)
        End If

        Return Nothing
    End Function

    Public Function GetCustomPropertyAsDouble(propertyName As String) As Double?
        Return GetCustomPropertyAsDouble(propertyName, True)
    End Function

    Public Function GetCustomPropertyAsBoolean(propertyName As String, visible As Boolean) As Boolean?
        ' Returns Nothing when the value is missing or empty. Otherwise the result is True only
        ' for "Yes", ignoring case.
        Dim value As String = GetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoYesOrNo, visible)

        If Not [String].IsNullOrEmpty(value) Then
            Return value.Equals(_trueValue, StringComparison.OrdinalIgnoreCase)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' </summary>
    ''' <returns>
    '''     The value of the custom property having the given name, converted according to its type.
    '''     If the property is not known, <c>null</c> is returned.
    ''' </returns>
    Public Function GetCustomPropertyAsObject(propertyName As String) As Object
        ' The SDK reports the stored type, and the value is converted to match: number to Double,
        ' Yes/No to Boolean, date to DateTime, and text or any other type left as the raw string.
        ' When the name is not cached, no SDK call is made and propertyType keeps its initial
        ' value.
        Dim propertyType As SwDmCustomInfoType
        Dim value As String = GetVisibleCustomProperty(propertyName, propertyType)

        Select Case propertyType
            Case SwDmCustomInfoType.swDmCustomInfoText
                Return value

            Case SwDmCustomInfoType.swDmCustomInfoNumber
                Return Double.Parse(value, CultureInfo.InvariantCulture)

            Case SwDmCustomInfoType.swDmCustomInfoYesOrNo
                Return value.Equals(_trueValue, StringComparison.OrdinalIgnoreCase)

            Case SwDmCustomInfoType.swDmCustomInfoDate
                Return DateTime.Parse(value, CultureInfo.InvariantCulture)

            Case Else
                Return value
        End Select
    End Function

    Public Function GetCustomPropertyAsBoolean(propertyName As String) As Boolean?
        Return GetCustomPropertyAsBoolean(propertyName, True)
    End Function

    ''' <summary>
    ''' </summary>
    ''' <returns>
    '''     The value of the given configuration property for document
    '''     <paramref name="configName" />.
    '''     An empty value is returned for no custom property (instead of raising an error).
    ''' </returns>
    Public Function GetCustomPropertyOnConfig(configName As String, propertyName As String) As String
        ' Because the type is passed as a constant, the reported type is discarded and the text is
        ' returned as stored.
        Return GetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoText)
    End Function

    ''' <summary>
    ''' </summary>
    ''' <returns>
    '''     The value of the custom property having the given name as configuration-level property of the configuration named <paramref name="configName" />,
    '''     converted according to its type. If the property is not known, <c>null</c> is returned.
    ''' </returns>
    Public Function GetCustomPropertyOnConfigAsObject(configName As String, propertyName As String) As Object
        Dim propertyType As SwDmCustomInfoType
        ' Applies the same conversions as GetCustomPropertyAsObject, but at configuration level
        ' and without a name cache.
        Dim value As String = GetVisibleCustomPropertyOnConfig(configName, propertyName, propertyType)

        Select Case propertyType
            Case SwDmCustomInfoType.swDmCustomInfoText
                Return value

            Case SwDmCustomInfoType.swDmCustomInfoNumber
                Return Double.Parse(value, CultureInfo.InvariantCulture)

            Case SwDmCustomInfoType.swDmCustomInfoYesOrNo
                Return value.Equals(_trueValue, StringComparison.OrdinalIgnoreCase)

            Case SwDmCustomInfoType.swDmCustomInfoDate
                Return DateTime.Parse(value, CultureInfo.InvariantCulture)

            Case Else
                Return value
        End Select
    End Function

    ''' <summary>
    ''' </summary>
    ''' <returns>
    '''     The value of the given configuration property for document
    '''     <paramref name="configName" />.
    '''     An empty value is returned for no custom property (instead of raising an error).
    ''' </returns>
    <Obsolete("Function not guaranteed to work.")>
    Public Function GetCustomPropertyOnConfigAsDate(configName As String, propertyName As String) As DateTime
        ' Reads at configuration level with the Number type and parses with the invariant culture.
        ' A missing value gives DateTime.MinValue.
        Dim value As String = GetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoNumber)

        If Not [String].IsNullOrEmpty(value) Then
            Return DateTime.Parse(value, CultureInfo.InvariantCulture)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' </summary>
    ''' <returns>
    '''     The value of the given configuration property for document
    '''     <paramref name="configName" />.
    '''     An empty value is returned for no custom property (instead of raising an error).
    ''' </returns>
    Public Function GetCustomPropertyOnConfigAsInt32(configName As String, propertyName As String) As Int32
        ' A missing or empty value gives 0, the same as a stored zero.
        Dim value As String = GetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoNumber)

        If Not [String].IsNullOrEmpty(value) Then
            Return Int32.Parse(value, CultureInfo.InvariantCulture)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' </summary>
    ''' <returns>
    '''     The value of the given configuration property for document
    '''     <paramref name="configName" />.
    '''     An empty value is returned for no custom property (instead of raising an error).
    ''' </returns>
    Public Function GetCustomPropertyOnConfigAsDouble(configName As String, propertyName As String) As Double?
        ' Returns Nothing when the value is missing or empty. Otherwise the invariant parsing
        ' matches what SetCustomPropertyOnConfig writes for a Double.
        Dim value As String = GetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoNumber)

        If Not [String].IsNullOrEmpty(value) Then
            Return Double.Parse(value, CultureInfo.InvariantCulture)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' </summary>
    ''' <returns>
    '''     The value of the given configuration property for document
    '''     <paramref name="configName" />.
    '''     An empty value is returned for no custom property (instead of raising an error).
    ''' </returns>
    Public Function GetCustomPropertyOnConfigAsBoolean(configName As String, propertyName As String) As Boolean?
        ' Returns Nothing when the value is missing or empty. Otherwise the result is True only
        ' for "Yes", ignoring case.
        Dim value As String = GetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoYesOrNo)

        If Not [String].IsNullOrEmpty(value) Then
            Return value.Equals(_trueValue, StringComparison.OrdinalIgnoreCase)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' An existing name is updated, or deleted when the value is Nothing. A new name is added only
    ''' for a non-Nothing value, and the type is used only in that case. Any add or delete clears
    ''' the invisible-name cache, while a Nothing value for an unknown name does nothing.
    ''' </summary>
    Private Sub SetInvisibleCustomProperty(propertyName As String, propertyType As SwDmCustomInfoType, propertyValue As String)
        If [String].IsNullOrEmpty(propertyName) Then
            Throw New ArgumentNullException("propertyName")
        End If

        If Me._invisibleCustomPropertyNames Is Nothing Then
            ReloadInvisiblePropertyNames()
        End If

        If Array.IndexOf(Me._invisibleCustomPropertyNames, propertyName) >= 0 Then
            If propertyValue IsNot Nothing Then
                Me._document.SetInvisibleCustomProperty(propertyName, propertyValue)
            Else
                Me._document.DeleteCustomProperty(propertyName)

                Me._invisibleCustomPropertyNames = Nothing
            End If
        Else
            If propertyValue IsNot Nothing Then
                Me._document.AddInvisibleCustomProperty(propertyName, propertyType, propertyValue)
                Me._invisibleCustomPropertyNames = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same update, delete and add rules as the invisible setter. A failed add throws
    ''' before the cache is cleared, so the cached names stay as they were.
    ''' </summary>
    Private Sub SetVisibleCustomProperty(propertyName As String, propertyType As SwDmCustomInfoType, propertyValue As String)
        If [String].IsNullOrEmpty(propertyName) Then
            Throw New ArgumentNullException("propertyName")
        End If

        If Me._customPropertyNames Is Nothing Then
            ReloadCustomPropertyNames()
        End If

        If Array.IndexOf(Me._customPropertyNames, propertyName) >= 0 Then
            If propertyValue IsNot Nothing Then
                Me._document.SetCustomProperty(propertyName, propertyValue)
            Else
                Me._document.DeleteCustomProperty(propertyName)

                Me._customPropertyNames = Nothing
            End If
        Else
            If propertyValue IsNot Nothing Then
                If Not Me._document.AddCustomProperty(propertyName, propertyType, propertyValue) Then
                    Throw New SolidWorkDocMgrException(String.Format("Failed to add custom property '{0}' of type '{1}'.", propertyName, propertyType))
                End If

                Me._customPropertyNames = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' The configuration must exist, otherwise ArgumentException is thrown. Presence is checked
    ''' against the per-configuration name cache, and each add or delete reloads that cache
    ''' immediately rather than clearing it.
    ''' </summary>
    Private Sub SetVisibleCustomPropertyOnConfig(configName As String, propertyName As String, propertyType As SwDmCustomInfoType, propertyValue As String)
        Dim sldConfig As ISwDMConfiguration14 = DirectCast(Me._configMgr.GetConfigurationByName(configName), ISwDMConfiguration14)

        If sldConfig Is Nothing Then
            Throw New ArgumentException("Configuration not found.", "configName")
        End If

        Dim hasPropertyOnConfig As Boolean = Me.ConfigHasCustomProperty(configName, propertyName)

        If hasPropertyOnConfig Then
            If propertyValue IsNot Nothing Then
                sldConfig.SetCustomProperty(propertyName, propertyValue)
            Else
                sldConfig.DeleteCustomProperty(propertyName)
                Me.ReloadCustomPropertyNames(configName)
            End If
        Else
            If propertyValue IsNot Nothing Then
                sldConfig.AddCustomProperty(propertyName, propertyType, propertyValue)
                Me.ReloadCustomPropertyNames(configName)
            End If
        End If

        Marshal.ReleaseComObject(sldConfig)
    End Sub

    ''' <summary>
    ''' Selects the visible or invisible setter, which share the Nothing-means-delete rule.
    ''' </summary>
    Private Sub SetCustomProperty(propertyName As String, propertyType As SwDmCustomInfoType, propertyValue As String, visible As Boolean)
        If visible Then
            SetVisibleCustomProperty(propertyName, propertyType, propertyValue)
        Else
            SetInvisibleCustomProperty(propertyName, propertyType, propertyValue)
        End If
    End Sub

    ''' <summary>
    ''' Maps a .NET type to the SDK property type by exact type equality. Integer, Double and Single
    ''' give Number, so Long, Decimal or any other type falls to Unknown.
    ''' </summary>
    Public Function GetPropertyType(forType As Type) As SwDmCustomInfoType
        Select Case forType
            Case GetType(String)
                Return SwDmCustomInfoType.swDmCustomInfoText
            Case GetType(Integer), GetType(Double), GetType(Single)
                Return SwDmCustomInfoType.swDmCustomInfoNumber
            Case GetType(Boolean)
                Return SwDmCustomInfoType.swDmCustomInfoYesOrNo
            Case GetType(DateTime)
                Return SwDmCustomInfoType.swDmCustomInfoDate
            Case Else
                Return SwDmCustomInfoType.swDmCustomInfoUnknown
        End Select
    End Function

    ''' <summary>
    ''' An IConvertible value is written as its invariant-culture text, with a type from
    ''' GetPropertyType; for example, 2.5 becomes "2.5" typed as Number. Other objects use
    ''' ToString() and the Unknown type. Nothing deletes the property if it exists. The property is
    ''' written at visible document level.
    ''' </summary>
    Public Sub SetCustomProperty(propertyName As String, value As Object)
        Dim propertyValue As String
        Dim propertyType As SwDmCustomInfoType
        Dim convert As IConvertible

        If value Is Nothing Then
            propertyValue = Nothing
            propertyType = SwDmCustomInfoType.swDmCustomInfoUnknown
        Else
            convert = TryCast(value, IConvertible)

            If convert IsNot Nothing Then
                propertyValue = convert.ToString(CultureInfo.InvariantCulture)
                propertyType = GetPropertyType(value.GetType())
            Else
                propertyValue = value.ToString()
                propertyType = SwDmCustomInfoType.swDmCustomInfoUnknown
            End If
        End If

        SetCustomProperty(propertyName, propertyType, propertyValue, True)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As String, visible As Boolean)
        SetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoText, value, visible)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As String)
        SetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoText, value, True)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As Boolean, visible As Boolean)
        ' Written as "Yes" or "No" with the Yes/No type, matching the comparison the getters use.
        Dim propertyValue As String = If(value, _trueValue, _falseValue)

        SetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoYesOrNo, propertyValue, visible)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As Boolean)
        SetCustomProperty(propertyName, value, True)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As Double, visible As Boolean)
        ' The invariant culture keeps "." as the decimal separator whatever the current culture,
        ' so the getters parse the value back the same way.
        SetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoNumber, value.ToString(CultureInfo.InvariantCulture), visible)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As Double)
        SetCustomProperty(propertyName, value, True)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As Int32, visible As Boolean)
        SetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoNumber, value.ToString(CultureInfo.InvariantCulture), visible)
    End Sub

    Public Sub SetCustomProperty(propertyName As String, value As Int32)
        SetCustomProperty(propertyName, value, True)
    End Sub

    <Obsolete("Function is not guaranteed to work.")>
    Public Sub SetCustomProperty(propertyName As String, value As DateTime, visible As Boolean)
        ' The date is formatted with the current culture, so the stored text depends on the
        ' settings of the machine that writes it.
        SetCustomProperty(propertyName, SwDmCustomInfoType.swDmCustomInfoDate, value.ToString(CultureInfo.CurrentCulture), visible)
    End Sub

    <Obsolete("Function is not guaranteed to work.")>
    Public Sub SetCustomProperty(propertyName As String, value As DateTime)
        SetCustomProperty(propertyName, value, True)
    End Sub

    Public Sub SetCustomPropertyOnConfig(configName As String, propertyName As String, value As String)
        SetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoText, value)
    End Sub

    ''' <summary>
    ''' Applies the same conversion as the Object overload of SetCustomProperty, but writes to the
    ''' named configuration.
    ''' </summary>
    Public Sub SetCustomPropertyOnConfig(configName As String, propertyName As String, value As Object)
        Dim propertyValue As String
        Dim convert As IConvertible
        Dim propertyType As SwDmCustomInfoType

        If value Is Nothing Then
            propertyValue = Nothing
            propertyType = SwDmCustomInfoType.swDmCustomInfoUnknown
        Else
            convert = TryCast(value, IConvertible)

            If convert IsNot Nothing Then
                propertyValue = convert.ToString(CultureInfo.InvariantCulture)
                propertyType = GetPropertyType(value.GetType())
            Else
                propertyValue = value.ToString()
                propertyType = SwDmCustomInfoType.swDmCustomInfoUnknown
            End If
        End If

        SetVisibleCustomPropertyOnConfig(configName, propertyName, propertyType, propertyValue)
    End Sub

    Public Sub SetCustomPropertyOnConfig(configName As String, propertyName As String, value As Boolean)
        Dim propertyValue As String = If(value, _trueValue, _falseValue)

        SetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoYesOrNo, propertyValue)
    End Sub

    Public Sub SetCustomPropertyOnConfig(configName As String, propertyName As String, value As Double)
        SetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoNumber, value.ToString(CultureInfo.InvariantCulture))
    End Sub

    Public Sub SetCustomPropertyOnConfig(configName As String, propertyName As String, value As Int32)
        SetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoNumber, value.ToString(CultureInfo.InvariantCulture))
    End Sub

    <Obsolete("Function is not guaranteed to work.")>
    Public Sub SetCustomPropertyOnConfig(configName As String, propertyName As String, value As DateTime)
        SetVisibleCustomPropertyOnConfig(configName, propertyName, SwDmCustomInfoType.swDmCustomInfoDate, value.ToString(CultureInfo.CurrentCulture))
    End Sub

    ''' <summary>
    '''     Sets the given value for a custom property.
    ''' </summary>
    ''' <param name="name">The name of the property.</param>
    ''' <param name="value">The new value for the property.</param>
    ''' <returns><c>true</c> if the value has been modified in at least one configuration.</returns>
    Public Function SetCustomPropertyForAllConfigs(name As String, value As String) As Boolean
        ' Writes the value at document level and in every configuration, and returns True if any
        ' of them changed. Comparisons use String.Equals, which is ordinal and case-sensitive, so
        ' "a" and "A" count as different values.
        Dim modified As Boolean = False

        ' Begin with global property
        If Not [String].Equals(Me.GetCustomProperty(name), value) Then
            Me.SetCustomProperty(name, value)

            modified = True
        End If

        ' Now, handle all configurations
        Dim configurationNames As String() = Me.GetConfigurationNames()

        ' Each configuration is read directly through _configMgr, bypassing the per-configuration
        ' name cache, which is not updated here.
        For Each configurationName As String In configurationNames
            Dim configuration As ISwDMConfiguration = Me._configMgr.GetConfigurationByName(configurationName)
            Dim propertyNames As String() = DirectCast(configuration.GetCustomPropertyNames(), String())

            If propertyNames IsNot Nothing AndAlso Array.IndexOf(propertyNames, name) <> -1 Then
                Dim configPropertyType As SwDmCustomInfoType
                Dim configRawProperty As String = configuration.GetCustomProperty(name, configPropertyType)

                ' Nothing deletes an existing configuration property and counts as a change. A
                ' different value overwrites it, and an equal value is left untouched.
                If value Is Nothing Then
                    configuration.DeleteCustomProperty(name)
                    modified = True
                ElseIf Not [String].Equals(value, configRawProperty) Then
                    configuration.SetCustomProperty(name, value)
                    modified = True
                End If
            Else
                ' A missing property is added as text only when the value is not Nothing. A failed
                ' add throws after releasing this configuration.
                If value IsNot Nothing Then
                    Dim success As Boolean = configuration.AddCustomProperty(name, SwDmCustomInfoType.swDmCustomInfoText, value)

                    If success Then
                        modified = True
                    Else
                        ' Configurations handled before the failure keep their new values, and
                        ' this one is released before throwing.
                        Marshal.ReleaseComObject(configuration)
                        Throw New SolidWorkDocMgrException("Failed to add custom property for config.")
                    End If
                End If
            End If

            Marshal.ReleaseComObject(configuration)
        Next

        Return modified
    End Function


    ''' <summary>
    '''     Returns the path to the drawing.
    ''' </summary>
    ''' <returns>The path to the drawing.</returns>
    Public Overrides Function ToString() As String
        ' Used in log messages and exception texts, so it depends on _document not yet having been
        ' cleared by Dispose.
        Return Me._document.FullName

    End Function


#Region "IDisposable Support"

    Private _disposedValue As Boolean

    ''' <summary>
    ''' Does its work only once, guarded by the flag, and the disposing argument does not change
    ''' what is done. It closes the document, then releases both the document and the shared
    ''' configuration manager and clears _document.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If Me._document IsNot Nothing Then
                Me._document.CloseDoc()
                Marshal.ReleaseComObject(Me._document)
                Marshal.ReleaseComObject(Me._configMgr)
                Me._document = Nothing
            End If

            Me._disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
