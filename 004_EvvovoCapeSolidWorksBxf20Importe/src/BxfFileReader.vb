' Reads a BXF file from disk, validating it against the bundled XML schemas while deserializing it
' into a Schema.Bxf. The schemas are loaded once, lazily, and shared by every reader. Each reader
' builds its own settings, so validation problems go to its own BxfContext. Because a validation
' handler is attached, the reader logs schema errors and warnings and reports them to the context
' as messages rather than throwing them.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports log4net
Imports log4net.Core

Public Class BxfFileReader
    Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(BxfFileReader))
    ''' <summary>
    ''' Lazy defers loading the embedded schema resources until the first reader is constructed and
    ''' then reuses the same list.
    ''' </summary>
    Private Shared ReadOnly _schemas As New Lazy(Of IEnumerable(Of XmlSchema))(AddressOf LoadSchemas)
    Private ReadOnly _context As BxfContext
    Private ReadOnly _readerSettings As New XmlReaderSettings()

    Public Sub New(ByVal context As BxfContext)
        _context = context
        _readerSettings.ValidationType = ValidationType.Schema
        _readerSettings.ValidationFlags = (XmlSchemaValidationFlags.ReportValidationWarnings Or XmlSchemaValidationFlags.ProcessIdentityConstraints)
        For Each xmlSchema In _schemas.Value
            _readerSettings.Schemas.Add(xmlSchema)
        Next
        AddHandler _readerSettings.ValidationEventHandler, AddressOf HandleValidationError
    End Sub

    Public Function Read(ByVal fileName As String) As Bxf
        ' FileShare.Read lets other processes keep reading the file while it is parsed.
        Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Using reader As XmlReader = XmlReader.Create(stream, _readerSettings)
                Dim result As Bxf = CType(BxfApplication.BxfSerializer.Deserialize(reader), Bxf)
                Return result
            End Using
        End Using
    End Function

    Private Sub HandleValidationError(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Dim reader = CType(sender, XmlReader)
        ' The reader's current node type and name give the location of the problem in the message.
        Dim formattedMessage As String = String.Format(My.Resources.XmlProblemEncountered, reader.NodeType, reader.Name, e.Message)
        CapeLog.LogByLevel(_log, formattedMessage, If(e.Severity = XmlSeverityType.Error, Level.Error, Level.Warn), e.Exception)
        ImportUtils.AddMessage(_context, If(e.Severity = XmlSeverityType.Error, MessageLevel.[Error], MessageLevel.Warning), formattedMessage)
    End Sub

    Private Shared Function LoadSchemas() As IEnumerable(Of XmlSchema)
        Dim xsds As New List(Of XmlSchema)()
        For Each schemaStream As Stream In SchemaConstants.GetSchemaResources()
            ' Problems in a schema itself are only logged, and any schema that XmlSchema.Read
            ' returns is added to the list.
            Dim assemblyVer As XmlSchema = XmlSchema.Read(schemaStream, AddressOf HandleSchemaValidationError)
            xsds.Add(assemblyVer)
            schemaStream.Dispose()
        Next
        Return xsds

    End Function

    Private Shared Sub HandleSchemaValidationError(ByVal sender As Object, ByVal e As ValidationEventArgs)
        CapeLog.LogByLevel(_log, String.Format("Problem encountered while reading XML schema: '{0}'", e.Message), If(e.Severity = XmlSeverityType.Error, Level.Error, Level.Warn), e.Exception)
    End Sub

End Class
