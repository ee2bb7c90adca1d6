Imports System.Runtime.InteropServices.ComTypes
Imports Evvovo.Cape.Interop
Imports SolidWorks.Interop.sldworks

Namespace Util

  <DebuggerDisplay("{StorageName} (x{Length,nq})")>
  Public Class ThirdPartyStorageStream : Inherits ComStream

    ''' <summary>
    ''' Gets the third-party storage name to which this stream object is associated.
    ''' </summary>
    Public ReadOnly Property StorageName As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private _model As ModelDoc2

    ''' <summary>
    ''' Creates a stream object linked to the reference object.
    ''' </summary>
    ''' <param name="model">The <see cref="ModelDoc2"/> object to which the ThirdPartyStorageStream object is retrieved.</param>
    ''' <param name="stream">The .NET stream data structure to which the SolidWorks stream object is mapped.</param>
    ''' <param name="storageName">The name of the stream.</param>
    Private Sub New(model As ModelDoc2, stream As IStream, storageName As String)
      MyBase.New(stream)
      ' The base constructor has to run first, so the stream is already wrapped before the
      ' arguments are checked.
      If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
      If String.IsNullOrEmpty(storageName) Then Throw New ArgumentNullException(NameOf(storageName))

      _model = model
      Me.StorageName = storageName
    End Sub

    Public Overrides Sub Close()
      If Stream Is Nothing Then Return

      ' Flushed before the storage is released, so pending writes go out while the storage is
      ' still held.
      Flush()

      ' Decrement ref
      _model.IRelease3rdPartyStorage(StorageName)

      Dispose(False)

    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
      MyBase.Dispose(disposing)
      If _model Is Nothing Then Return
      ' Only the model reference is dropped here; the storage itself is released in Close.
      _model = Nothing
    End Sub

    ''' <summary>
    ''' Retrieves the third-party storage stream of SolidWorks document to which the specified storage name is associated.
    ''' </summary>
    ''' <param name="model">The <see cref="ModelDoc2"/> object to which the ThirdPartyStorageStream object is retrieved.</param>
    ''' <param name="storageName">The name of the stream object to retrieve. This name can be longer than 32 characters.</param>
    ''' <param name="forWriting">Indicates if the stream will be retrieved for writing or just for reading.</param>
    Public Shared Function Create(model As ModelDoc2, storageName As String, forWriting As Boolean) As ThirdPartyStorageStream
      If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
      If String.IsNullOrEmpty(storageName) Then Throw New ArgumentNullException(NameOf(storageName))

      Dim stream = DirectCast(model.IGet3rdPartyStorage(storageName, forWriting), IStream)

      If stream IsNot Nothing Then
        Return New ThirdPartyStorageStream(model, stream, storageName)
      Else
        ' Release is called even when no stream came back, so every IGet3rdPartyStorage call is
        ' paired with a release.
        model.IRelease3rdPartyStorage(storageName)
        Return Nothing
      End If

    End Function

  End Class

End Namespace
