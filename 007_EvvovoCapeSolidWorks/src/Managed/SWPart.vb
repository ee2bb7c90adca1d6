' Wraps a part document, keeping the PartDoc view of the same model beside the
' configurable-document base and supplying a part-specific dispose event wrapper.
Imports SolidWorks.Interop.sldworks

Namespace Managed
    Public Class SWPart
        Inherits SWConfigurableDocument
        Implements ISWPart

        Private _part As PartDoc
        Public ReadOnly Property Part As PartDoc Implements ISWPart.Part
            Get
                Return _part
            End Get
        End Property

        Friend Sub New(
           application As ISWApplication,
           model As ModelDoc2)
            MyBase.New(application, model)
            ' The ModelDoc2 is assigned straight to a PartDoc field, so the model passed in must
            ' be a part.
            _part = model
        End Sub

        Friend Overrides Function CreateEventWrapper() As DisposeEventWrapper
            Return New PartDisposeEventWrapper(Model, Me)
        End Function
    End Class
End Namespace
