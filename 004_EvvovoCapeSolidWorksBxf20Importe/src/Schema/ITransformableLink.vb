Imports SwxComponents = Evvovo.Cape.SolidWorks.Bxf20.Importer.Components

Namespace Schema
Public Interface ITransformableLink
    ''' <summary>
    ''' The transformations of the link, applied in order.
    ''' </summary>
    ReadOnly Property Transformations As IEnumerable(Of Transformation)

    ''' <summary>
    ''' parentTransform is optional and stays Nothing when there is no enclosing transform.
    ''' </summary>
    Function CreateTransform(ctx As ImportContext, Optional parentTransform As Global.SolidWorks.Interop.sldworks.IMathTransform = Nothing) As Global.SolidWorks.Interop.sldworks.IMathTransform
End Interface
End Namespace
