' Wraps a SolidWorks DrawingDoc, adding sheet queries and turning the drawing's COM events into
' the base class's On... notifications. The DrawingDoc sits in a WithEvents field so that the
' Handles clauses below receive its events. Each handler raises the matching SolidDocument event
' and returns 0. The save-as handler is the exception: it can redirect the file name and then
' returns 1.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices

''' <summary>
''' Extends SolidWorks' ModelDoc2 interface. Provides several handy
''' methods.
''' </summary>
Public Class SolidDrawing
    Inherits SolidDocument

    Public Const Extension As String = ".slddrw"

    Public Sub New(drawing As DrawingDoc, allowDispose As Boolean)
        MyBase.New(drawing, allowDispose)
        ' Kept in addition to the base-class model so the WithEvents field wires up the
        ' drawing-specific event handlers.
        _drawing = drawing
    End Sub


    Private WithEvents _drawing As DrawingDoc

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property Drawing As DrawingDoc
        Get
            Return _drawing
        End Get
    End Property

    Public Overrides ReadOnly Property ModelType As swDocumentTypes_e
        Get
            Return swDocumentTypes_e.swDocDRAWING
        End Get
    End Property


    Public Overrides Function GetFeatureByName(name As String) As IFeature
        Return Drawing.FeatureByName(name)
    End Function


    ''' <summary>
    ''' Returns the number of the active sheet.
    ''' </summary>
    ''' <returns>Starts with 1.</returns>
    Public Function GetActiveSheetNumber() As Integer
        ' The active sheet's position in GetSheetNames order plus one. With sheets
        ' {"Sheet1","Sheet2"} and "Sheet2" active the result is 2. An active name missing from the
        ' list gives 0, because IndexOf returns -1.
        Dim arrSheets As String() = GetSheetNames()
        Dim activeSheet As String = GetActiveSheetName()
        Return Array.IndexOf(arrSheets, activeSheet) + 1
    End Function

    Public Function GetSheetNames() As String()
        Return CType(Drawing.GetSheetNames(), String())
    End Function

    Public Function GetActiveSheetName() As String
        ' The Sheet COM object is released once its name has been read, so only the string leaves
        ' the method.
        Dim sheet As Sheet = Drawing.GetCurrentSheet()
        Dim name As String = sheet.GetName()
        Marshal.ReleaseComObject(sheet)
        Return name
    End Function


#Region "Events i.e. DocumentEvents_Event"

    Private Function _drawing_DestroyNotify2(DestroyType As Integer) As Integer Handles _drawing.DestroyNotify2
        ' Only an actual destroy raises OnDestroyingModel; a hidden window does not.
        If DestroyType = swDestroyNotifyType_e.swDestroyNotifyDestroy Then
            OnDestroyingModel(EventArgs.Empty)
        End If
        Return 0
    End Function

    Private Function _drawing_FileReloadNotify() As Integer Handles _drawing.FileReloadNotify
        OnFileReloaded(EventArgs.Empty)
        Return 0
    End Function

    Private Function _drawing_FileReloadPreNotify() As Integer Handles _drawing.FileReloadPreNotify
        OnFileReloading(EventArgs.Empty)
        Return 0
    End Function

    Private Function _drawing_FileSaveAsNotify2(FileName As String) As Integer Handles _drawing.FileSaveAsNotify2
        ' True marks this as a save-as; handlers of OnFileSaving may replace args.Path.
        Dim args As New Managed.Events.DocumentSavingEventArgs(FileName, True)
        OnFileSaving(args)

        ' If a handler changed the path, the new name goes to SolidWorks through SetSaveAsFileName
        ' and 1 is returned instead of 0.
        If FileName <> args.Path Then
            Model.SetSaveAsFileName(args.Path)
            Return 1
        Else
            Return 0
        End If
    End Function

    Private Function _drawing_FileSaveNotify(FileName As String) As Integer Handles _drawing.FileSaveNotify
        OnFileSaving(New Managed.Events.DocumentSavingEventArgs(FileName, False))
        Return 0
    End Function

    Private Function _drawing_FileSavePostCancelNotify() As Integer Handles _drawing.FileSavePostCancelNotify
        OnFileSaveCanceled(EventArgs.Empty)
        Return 0
    End Function

    Private Function _drawing_FileSavePostNotify(saveType As Integer, FileName As String) As Integer Handles _drawing.FileSavePostNotify
        ' The raw integer from SolidWorks is cast to swFileSaveTypes_e for the event args.
        OnFileSaved(New Managed.Events.DocumentSavedEventArgs(CType(saveType, swFileSaveTypes_e), FileName))
        Return 0
    End Function

    Private Function _drawing_LoadFromStorageNotify() As Integer Handles _drawing.LoadFromStorageNotify
        OnLoadingFromStorage(EventArgs.Empty)
        Return 0
    End Function

    Private Function _drawing_SaveToStorageNotify() As Integer Handles _drawing.SaveToStorageNotify
        OnSavingToStorage(EventArgs.Empty)
        Return 0
    End Function

#End Region

End Class
