' Wraps a drawing document. It keeps the DrawingDoc view of the model beside the base document
' wrapper, supplies a drawing-specific dispose event wrapper, and reloads by closing and reopening
' the file through the application.
Imports SolidWorks.Interop.sldworks

Namespace Managed
    Public Class SWDrawing
        Inherits SWDocument
        Implements ISWDrawing

        Private _drawing As DrawingDoc

        Public ReadOnly Property Drawing As DrawingDoc Implements ISWDrawing.Drawing
            Get
                Return _drawing
            End Get
        End Property

        Friend Sub New(
           application As ISWApplication,
           model As ModelDoc2)
            MyBase.New(application, model)
            _drawing = model
        End Sub

        Friend Overrides Function CreateEventWrapper() As DisposeEventWrapper
            Return New DrawingDisposeEventWrapper(Model, Me)
        End Function

        Public Overrides Function Reload(
           asReadOnly As Boolean,
           discardChanges As Boolean) As Boolean
            ' Builds the CloseAndReopen option bits: read-only sets 1 and discarding changes sets
            ' 2, so both flags give 3 and neither gives 0.
            Dim options As Integer = If(asReadOnly, 1, 0) Or If(discardChanges, 2, 0)
            Return (Reload(options) = 0)
        End Function

        ''' <summary>
        ''' Special reload function for drawings, library feature changes and pattern updates.
        ''' </summary>
        Private Overloads Function Reload(options As Integer) As Integer
            Dim loadedModel As ModelDoc2 = Nothing
            ' On success the reopened document comes back through loadedModel and is handed to
            ' Reuse. On a nonzero code the wrapper is left unchanged and the code is returned,
            ' which the public Reload turns into False.
            Dim reloadError As Integer = Application.Swx.CloseAndReopen(Model, options, loadedModel)
            If reloadError = 0 Then
                Reuse(loadedModel)
            End If
            Return reloadError
        End Function
    End Class
End Namespace
