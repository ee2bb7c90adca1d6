Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports BxfSchema = Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

Namespace Util
''' <summary>
''' The library items of the file being imported, by id: each importable item is imported once
''' however often it is linked, and machinings are looked up for their links. Dispose releases the
''' imported documents.
''' </summary>
Public NotInheritable Class InstanceLibrary
    Implements IDisposable

    Private ReadOnly _components As New Dictionary(Of String, ComponentInstance)(StringComparer.Ordinal)
    Private ReadOnly _machinings As New Dictionary(Of String, IMachiningComponent)(StringComparer.Ordinal)

    ''' <summary>
    ''' Registers the importable items, machinings and machining groups of <paramref name="library"/>.
    ''' </summary>
    Public Sub Populate(library As BxfSchema.Library)
        If library Is Nothing Then Throw New ArgumentNullException(NameOf(library))
        For Each item As IImportableAndReferenceable In library.GetAllImportableComponents()
            _components(item.Id) = New ComponentInstance(item)
        Next
        For Each machining As BxfSchema.Machining In library.Machinings
            _machinings(machining.Id) = machining
        Next
        For Each group As BxfSchema.MachiningGroup In library.MachiningGroups
            _machinings(group.Id) = group
        Next
    End Sub

    Public Function GetComponent(id As String) As IComponentInstance
        Dim result As ComponentInstance = Nothing
        If Not _components.TryGetValue(id, result) Then
            Throw New KeyNotFoundException(String.Format(Globalization.CultureInfo.CurrentCulture, My.Resources.FailedToFindArticle, id))
        End If
        Return result
    End Function

    Public Function GetMachining(id As String) As IMachiningComponent
        Dim result As IMachiningComponent = Nothing
        If Not _machinings.TryGetValue(id, result) Then
            Throw New KeyNotFoundException(String.Format(Globalization.CultureInfo.CurrentCulture, My.Resources.FailedToFindMachiningInLibrary, id))
        End If
        Return result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each instance As ComponentInstance In _components.Values
            instance.Dispose()
        Next
        _components.Clear()
    End Sub

    ''' <summary>
    ''' An importable library item: imported and saved on the first call of ImportOnce only.
    ''' </summary>
    Private NotInheritable Class ComponentInstance
        Implements IComponentInstance, IDisposable

        Private ReadOnly _item As IImportableAndReferenceable
        Private _document As IDocumentWrapper
        Private _imported As Boolean

        Public Sub New(item As IImportableAndReferenceable)
            _item = item
        End Sub

        Public ReadOnly Property IsImported As Boolean Implements IComponentInstance.IsImported
            Get
                Return _imported
            End Get
        End Property

        Public Sub EnsureType(expectedType As Type) Implements IComponentInstance.EnsureType
            If Not expectedType.IsInstanceOfType(_item) Then
                Throw New InvalidOperationException(String.Format(Globalization.CultureInfo.CurrentCulture,
                    "Item '{0}' is a {1}, not a {2}.", _item.Id, _item.GetType().Name, expectedType.Name))
            End If
        End Sub

        ''' <summary>
        ''' Imports the item and saves its document, with what the import did to it (e.g.
        ''' machinings), under its path; later calls hand back the same document.
        ''' </summary>
        Public Function ImportOnce(ctx As ImportContext) As IDocumentWrapper Implements IComponentInstance.ImportOnce
            If Not _imported Then
                _imported = True
                _document = ImportUtils.Import(ctx, _item)
                If _document IsNot Nothing AndAlso Not String.IsNullOrEmpty(_document.Value.Path) Then
                    _document.SaveTo(_document.Value.Path)
                End If
            End If
            Return _document
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If _document IsNot Nothing Then
                _document.Dispose()
                _document = Nothing
            End If
        End Sub
    End Class
End Class
End Namespace
