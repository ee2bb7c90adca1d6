' Groups machinings for one part and applies them to it. When merging is enabled in settings, Add
' offers each machining to the existing collectors in order. If none accepts it, Add creates a new
' collector from the type's MachiningCollectorAttribute, or else keeps the machining as a separate
' item. When merging is off, every machining is kept separate. ApplyTo runs all collectors before
' the separate items, and Dispose empties both lists, so the builder is filled, applied, then
' disposed.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinings
Imports log4net

Namespace Util
    Public Class MachiningGroupBuilder
        Implements IDisposable

        Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(MachiningGroupBuilder))

        ''' <summary>
        ''' Collectors in creation order; each may accept several machinings through its Add.
        ''' </summary>
        Private _collectors As New List(Of IMachiningCollector)
        ''' <summary>
        ''' Machinings applied one by one, each with its own edge and transform.
        ''' </summary>
        Private _otherMachinings As New List(Of MachiningItem(Of IMachiningComponent))

        Public Sub Add(ctx As ImportContext, machining As IMachiningComponent, edge As BxfEdge?, transform As IMathTransform)
            If ctx Is Nothing Then
                Throw New ArgumentNullException(NameOf(ctx))
            End If
            If machining Is Nothing Then
                Throw New ArgumentNullException(NameOf(machining))
            End If
            If Not My.Settings.MergeMachinings Then
                _otherMachinings.Add(New MachiningItem(Of IMachiningComponent)(machining, edge, transform))
                Return
            End If
            ' The first collector whose Add returns True takes the machining, so earlier
            ' collectors have priority.
            For Each ehm In _collectors
                If ehm.Add(ctx, machining, edge, transform) Then
                    Return
                End If
            Next
            Dim ehmNew = CreateCollector(machining.GetType())
            If ehmNew IsNot Nothing Then
                ' A fresh collector must accept the machining it was created for; a refusal is
                ' treated as a program error rather than falling back to a separate item.
                If Not ehmNew.Add(ctx, machining, edge, transform) Then
                    Throw New InvalidOperationException("Failed to add machining to newly created collector.")
                End If
                _collectors.Add(ehmNew)
            Else
                ' Types without the attribute cannot be merged, so they are applied individually.
                _otherMachinings.Add(New MachiningItem(Of IMachiningComponent)(machining, edge, transform))
            End If
        End Sub

        Public Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart)
            If ctx Is Nothing Then
                Throw New ArgumentNullException(NameOf(ctx))
            End If
            If part Is Nothing Then
                Throw New ArgumentNullException(NameOf(part))
            End If
            For Each ehm In _collectors
                ' Cancellation is checked before each collector and each separate item, so work
                ' already applied stays in the part.
                If ctx.IsCanceled Then
                    Return
                End If
                Try
                    ehm.ApplyTo(ctx, target, part)
                Catch ex As Exception
                    Dim msg = String.Format(Globalization.CultureInfo.CurrentUICulture, My.Resources.Resources.FailedToApplyMachiningsTo, ehm.ItemTypeDisplayName, ehm.Count, part)
                    ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Error, msg, ex)
                    _log.Error(msg, ex)
                    part.CloseActiveSketch()
                End Try
            Next
            For Each denormalized In _otherMachinings
                If ctx.IsCanceled Then
                    Return
                End If
                Try
                    denormalized.Item.ApplyTo(ctx, target, part, denormalized.Edge, denormalized.Transform)
                Catch ex As Exception
                    Dim msg As String = String.Format(
                        Globalization.CultureInfo.CurrentUICulture,
                        My.Resources.Resources.FailedToApplyMachiningTo,
                        denormalized.Item.DisplayTypeName,
                        denormalized.Item.Id,
                        part.Title)
                    ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Error, msg, ex)
                    _log.Error(msg, ex)
                    part.CloseActiveSketch()
                End Try
            Next
        End Sub

        Private Shared Function CreateCollector(forType As Type) As IMachiningCollector
            ' Returns Nothing when the type carries no MachiningCollectorAttribute;
            ' Activator.CreateInstance needs the collector type to have a public parameterless
            ' constructor.
            Dim mca = CType(System.Attribute.GetCustomAttribute(forType, GetType(MachiningCollectorAttribute)), MachiningCollectorAttribute)
            If mca IsNot Nothing Then
                Return CType(Activator.CreateInstance(mca.CollectorType), IMachiningCollector)
            End If
            Return Nothing
        End Function

#Region "IDisposable Support"
        Private _disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag makes repeated Dispose calls harmless; collectors are disposed, each
            ' separate item releases its transform, and both lists are cleared.
            If Not _disposedValue Then
                If disposing Then
                    For Each ehm In _collectors
                        ehm.Dispose()
                    Next
                    _collectors.Clear()
                    For Each item In _otherMachinings
                        item.Dispose()
                    Next
                    _otherMachinings.Clear()
                End If
                _disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
