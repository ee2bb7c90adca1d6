' Entry points for importing BXF files into SolidWorks and for saving the schema objects back to
' disk. ImportFileSelect asks the user for a file and hands it to ImportFile. ImportFile checks
' the path, builds a BxfContext from the stored import options, reads and schema-validates the XML
' through BxfFileReader, wraps the result in an ImportContext named after the file and lets the
' Bxf object import itself. A failure anywhere in that chain is logged and shown to the user in a
' message box instead of propagating. The two shared serializers are also used by BxfFileReader,
' so reading and SaveFile writing go through the same XML mapping.
Imports System
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Serialization
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Integration.Published
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Forms
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Listener
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports log4net

Public NotInheritable Class BxfApplication
    Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(BxfApplication))
    ''' <summary>
    ''' Shared, so the XmlSerializer type mapping is built once per process; BxfFileReader
    ''' deserializes with this same instance.
    ''' </summary>
    Friend Shared ReadOnly BxfSerializer As New XmlSerializer(GetType(Schema.Bxf))
    Friend Shared ReadOnly SnippetSerializer As New XmlSerializer(GetType(Schema.Snippet))
    Private Shared ReadOnly _writerSettings As New XmlWriterSettings() With {.Indent = True}

    Private Sub New()
    End Sub

    <CallbackMethod(LoggingApplicationName:="SWX_ALL_BXFOeffnen", _
        AllowedDocumentTypes:=EnabledDocumentTypes.All, Requirements:=ModifyRequirements.SolidWorks)> _
    Public Shared Sub ImportFile(ByVal swApp As SolidApplication, ByVal fileName As String)
        ' Checked before the Try because the Catch block reports errors through swApp.MessageBox
        ' and would itself fail on Nothing.
        If swApp Is Nothing Then Throw New System.ArgumentNullException("swApp")
        Try

            If String.IsNullOrEmpty(fileName) Then
                Throw New ArgumentException("File name is null or empty.", "fileName")
            End If

            If Not File.Exists(fileName) Then
                Throw New FileNotFoundException("BXF file not found.", fileName)
            End If

            ' The options come from stored settings; the status window listener is added on top of
            ' the timer and log file listeners that CreateContext has already registered.
            Using context As BxfContext = CreateContext(swApp, New SettingsBackedImportOptions())
                context.AddListener(New StatusWindowListener())

                Dim reader As New BxfFileReader(context)
                Dim bxf As Schema.Bxf = reader.Read(fileName)
                ' The file name without its extension, e.g. Frame for a file Frame.bxf, becomes
                ' the title that CreateImportContext turns into the import subdirectory. The inner
                ' Using ends before the outer one, so the import context is disposed while its
                ' BxfContext is still alive.
                Using importContext As ImportContext = context.CreateImportContext(bxf, Path.GetFileNameWithoutExtension(fileName))
                    bxf.Import(importContext)
                End Using
            End Using

        Catch ex As Exception
            _log.Error(String.Format(CultureInfo.CurrentUICulture, "Error ocurred while importing bxf file '{0}'.", fileName), ex)
            ' The user sees only the file name and the exception message, while the full exception
            ' goes to the log above.
            swApp.MessageBox(String.Format(CultureInfo.CurrentUICulture, My.Resources.ImportFailed, Path.GetFileName(fileName), ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    <CallbackMethod(LoggingApplicationName:="SWX_ALL_BXFOeffnen", _
        AllowedDocumentTypes:=EnabledDocumentTypes.All, Requirements:=ModifyRequirements.SolidWorks)> _
    Public Shared Sub ImportFileSelect(ByVal swApp As SolidApplication)
        Using OpenFileDialog As New OpenFileDialog()
            OpenFileDialog.Filter = My.Resources.BxfSelectFileDialogFilter
            OpenFileDialog.Title = My.Resources.BxfSelectFileDialogTitle
            OpenFileDialog.RestoreDirectory = True
            ' swApp serves as the dialog owner; cancelling the dialog leaves the method without
            ' importing anything.
            If OpenFileDialog.ShowDialog(swApp) = DialogResult.OK Then
                ImportFile(swApp, OpenFileDialog.FileName)
            End If
        End Using
    End Sub

    <CallbackMethod(AllowedDocumentTypes:=EnabledDocumentTypes.All)> _
    Public Shared Sub ShowOptions(ByVal swApp As SolidApplication)
        If swApp Is Nothing Then Throw New ArgumentNullException("swApp")
        Try
            Dim options = New SettingsBackedImportOptions()
            Using form = New OptionsForm(options)
                form.ShowDialog(swApp)
            End Using
        Catch ex As Exception
            _log.Error("Error while changing BXF options.", ex)
            swApp.MessageBox(My.Resources.FailedToShowOptionsDialog, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Sub SaveFile(ByVal bxf As Schema.Bxf, ByVal fileName As String)
        If bxf Is Nothing Then Throw New ArgumentNullException("bxf")
        If fileName Is Nothing Then Throw New ArgumentNullException("fileName")
        ' XmlWriter.Create creates or overwrites the file, and disposing the writer at the end of
        ' the Using flushes the indented XML to disk.
        Using writer As XmlWriter = XmlWriter.Create(fileName, _writerSettings)
            BxfSerializer.Serialize(writer, bxf)
        End Using
    End Sub

    Public Shared Sub SaveFile(ByVal snippet As Schema.Snippet, ByVal fileName As String)
        If snippet Is Nothing Then Throw New ArgumentNullException("snippet")
        If fileName Is Nothing Then Throw New ArgumentNullException("fileName")
        Using writer As XmlWriter = XmlWriter.Create(fileName, _writerSettings)
            SnippetSerializer.Serialize(writer, snippet)
        End Using
    End Sub

    Public Shared Function CreateContext(ByVal swApp As SolidApplication, ByVal options As IImportOptions) As BxfContext
        ' Environment variables in the configured import directory are expanded here, so a setting
        ' containing %TEMP% resolves to the current user's temp path.
        Return CreateContext(swApp, Environment.ExpandEnvironmentVariables(options.ImportDirectory), ImportUtils.GetArticleDirectory(options), options.ImportVisible)
    End Function

    Public Shared Function CreateContext(ByVal swApp As SolidApplication, ByVal rootImportDirectory As String, ByVal articleDir As String, ByVal importVisible As Boolean) As BxfContext
        ' Every context built through this overload gets a timer listener and a log file listener,
        ' and callers add further listeners afterwards.
        Dim ctx As New BxfContext(swApp, rootImportDirectory, articleDir, importVisible)
        ctx.AddListener(New TimerListener())
        ctx.AddListener(New LogFileListener())
        Return ctx
    End Function

End Class
