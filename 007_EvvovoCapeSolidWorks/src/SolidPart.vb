' Wraps a SolidWorks PartDoc, exposing part-specific operations and relaying the part's COM events
' to the SolidSolidDocument base. TransformBodies gathers the part's bodies and selects them all
' with mark 1. It then calls InsertMoveCopyBody, which splits the inverse of the given transform
' into a translation and three rotation angles for a Move/Copy Body feature. The event handlers
' mirror the drawing wrapper's: each forwards to an On... method and returns 0, and the save-as
' handler can redirect the file name.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.Common.Util

Public Class SolidPart
    Inherits SolidSolidDocument

    Public Const Extension As String = ".sldprt"

    Public Sub New(part As PartDoc, allowDispose As Boolean)
        MyBase.New(part, allowDispose)
        _part = part
    End Sub


    Private WithEvents _part As PartDoc

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property Part As PartDoc
        Get
            Return _part
        End Get
    End Property

    Public Overrides ReadOnly Property ModelType As swDocumentTypes_e
        Get
            Return swDocumentTypes_e.swDocPART
        End Get
    End Property


    Public Overrides Function GetFeatureByName(name As String) As IFeature
        Return Part.FeatureByName(name)
    End Function


    ''' <summary>
    ''' Moves bodies in the part.
    ''' </summary>
    ''' <param name="bodyType">
    ''' Determines the type of body to include. Default is <c>-1</c>, which
    ''' means all bodies.
    ''' </param>
    ''' <param name="visibleOnly">
    ''' Determines whether only visible bodies are included.
    ''' </param>
    Public Function TransformBodies(transform As IMathTransform, Optional bodyType As swBodyType_e = swBodyType_e.swAllBodies, Optional visibleOnly As Boolean = False) As Feature
        ' GetBodies2 gives Nothing when no body matches; nothing is selected then and Nothing is
        ' returned instead of a feature.
        Dim arrBodies As Object() = CType(_part.GetBodies2(CInt(bodyType), visibleOnly), Object())
        If arrBodies Is Nothing Then Return Nothing

        ' Clearing first makes the bodies selected below the only selected items when the feature
        ' is created.
        Model.ClearSelection2(True)

        Dim selData As SelectData = CType(Model.SelectionManager, ISelectionMgr).CreateSelectData()
        ' Every body is selected with this one SelectData, so all of them carry mark 1.
        CType(selData, ISelectData).Mark = 1

        For Each bodyObject As Body2 In arrBodies
            ' Append is True so each body adds to the selection; a failed select throws
            ' SolidWorksException and leaves the bodies selected so far still selected.
            If Not bodyObject.Select2(True, selData) Then
                Throw New SolidWorksException($"Failed to select body '{bodyObject.Name}'.")
            End If
            Marshal.ReleaseComObject(bodyObject)
        Next

        Return InsertMoveCopyBody(transform)
    End Function


    ''' <summary>
    ''' Creates a 'Move/Copy Body' feature in the part.
    ''' </summary>
    Public Function InsertMoveCopyBody(transform As IMathTransform) As Feature
        If transform Is Nothing Then Throw New ArgumentNullException(NameOf(transform))

        ' The inverse is used. Its first nine array elements are read as a 3x3 rotation and
        ' elements 9 to 11 as the translation.
        Dim SW_trans As IMathTransform = transform.Inverse()
        Dim arrData As Double() = CType(SW_trans.ArrayData, Double())
        Marshal.ReleaseComObject(SW_trans)

        ' Extract transform definition
        Dim s As Double = Math.Sqrt(Math.Pow(arrData(0), 2) + Math.Pow(arrData(3), 2))
        ' Worked example: the identity gives s = 1, so beta = atan2(0, 1) = 0, alpha = atan2(0, 1)
        ' = 0 and gamma = atan2(0, 1) = 0, and the feature then only translates.
        Dim bodyBeta As Double = Math.Atan2(-arrData(6), s)
        Dim bodyAlpha As Double
        Dim bodyGamma As Double

        ' When s is within 1e-6 of zero, beta is about plus or minus 90 degrees and alpha and
        ' gamma cannot be told apart. Alpha is then fixed at 0 and gamma is taken from elements 4
        ' and 5.
        If Not Cape.Util.MathUtils.NumberEquals(s, 0, 0.000001) Then
            bodyAlpha = Math.Atan2(arrData(3), arrData(0))
            bodyGamma = Math.Atan2(arrData(7), arrData(8))
        Else
            bodyGamma = Math.Atan2(-arrData(5), arrData(4))
            bodyAlpha = 0
        End If

        ' create move / copy body ( = apply transformation)
        Dim manager As FeatureManager = Model.FeatureManager
        ' The angles are passed negated. The FeatureManager is released, but the new Feature is
        ' returned unreleased for the caller to use.
        Dim newFeature As Feature = manager.InsertMoveCopyBody2(arrData(9), arrData(10), arrData(11), 0, 0, 0, 0, -bodyAlpha, -bodyBeta, -bodyGamma, False, 1)
        Marshal.ReleaseComObject(manager)

        Return newFeature
    End Function


#Region "Events i.e. DocumentEvents_Event"

    Private Function _part_DestroyNotify2(DestroyType As Integer) As Integer Handles _part.DestroyNotify2
        If DestroyType = swDestroyNotifyType_e.swDestroyNotifyDestroy Then
            OnDestroyingModel(EventArgs.Empty)
        End If

        Return 0
    End Function

    Private Function _part_FileReloadNotify() As Integer Handles _part.FileReloadNotify
        OnFileReloaded(EventArgs.Empty)
        Return 0
    End Function

    Private Function _part_FileReloadPreNotify() As Integer Handles _part.FileReloadPreNotify
        OnFileReloading(EventArgs.Empty)
        Return 0
    End Function

    Private Function _part_FileSaveAsNotify2(FileName As String) As Integer Handles _part.FileSaveAsNotify2
        Dim args As New Managed.Events.DocumentSavingEventArgs(FileName, True)
        OnFileSaving(args)

        ' A changed args.Path is passed on with SetSaveAsFileName and reported by returning 1, as
        ' in the drawing wrapper.
        If FileName <> args.Path Then
            Model.SetSaveAsFileName(args.Path)
            Return 1
        Else
            Return 0
        End If
    End Function

    Private Function _part_FileSaveNotify(FileName As String) As Integer Handles _part.FileSaveNotify
        OnFileSaving(New Managed.Events.DocumentSavingEventArgs(FileName, False))
        Return 0
    End Function

    Private Function _part_FileSavePostCancelNotify() As Integer Handles _part.FileSavePostCancelNotify
        OnFileSaveCanceled(EventArgs.Empty)
        Return 0
    End Function

    Private Function _part_FileSavePostNotify(saveType As Integer, FileName As String) As Integer Handles _part.FileSavePostNotify
        OnFileSaved(New Managed.Events.DocumentSavedEventArgs(CType(saveType, swFileSaveTypes_e), FileName))
        Return 0
    End Function

    Private Function _part_LoadFromStorageNotify() As Integer Handles _part.LoadFromStorageNotify
        OnLoadingFromStorage(EventArgs.Empty)
        Return 0
    End Function

    Private Function _part_SaveToStorageNotify() As Integer Handles _part.SaveToStorageNotify
        OnSavingToStorage(EventArgs.Empty)
        Return 0
    End Function

#End Region

End Class
