Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly-typed access to the strings of Resources.resx.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Evvovo.Cape.SolidWorks.Bxf20.Importer.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Aborting() As String
            Get
                Return ResourceManager.GetString("Aborting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfSelectFileDialogFilter() As String
            Get
                Return ResourceManager.GetString("BxfSelectFileDialogFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfSelectFileDialogTitle() As String
            Get
                Return ResourceManager.GetString("BxfSelectFileDialogTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeArticle() As String
            Get
                Return ResourceManager.GetString("BxfTypeArticle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeBox() As String
            Get
                Return ResourceManager.GetString("BxfTypeBox", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeCabinet() As String
            Get
                Return ResourceManager.GetString("BxfTypeCabinet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeCabinetGroup() As String
            Get
                Return ResourceManager.GetString("BxfTypeCabinetGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeChamfer() As String
            Get
                Return ResourceManager.GetString("BxfTypeChamfer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeComponent() As String
            Get
                Return ResourceManager.GetString("BxfTypeComponent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeContainer() As String
            Get
                Return ResourceManager.GetString("BxfTypeContainer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeCut() As String
            Get
                Return ResourceManager.GetString("BxfTypeCut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeCylinder() As String
            Get
                Return ResourceManager.GetString("BxfTypeCylinder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeDrilling() As String
            Get
                Return ResourceManager.GetString("BxfTypeDrilling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeFunctionUnit() As String
            Get
                Return ResourceManager.GetString("BxfTypeFunctionUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeGeometry() As String
            Get
                Return ResourceManager.GetString("BxfTypeGeometry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeGroove() As String
            Get
                Return ResourceManager.GetString("BxfTypeGroove", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeMachiningGroup() As String
            Get
                Return ResourceManager.GetString("BxfTypeMachiningGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeNode() As String
            Get
                Return ResourceManager.GetString("BxfTypeNode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeRabbet() As String
            Get
                Return ResourceManager.GetString("BxfTypeRabbet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BxfTypeRounding() As String
            Get
                Return ResourceManager.GetString("BxfTypeRounding", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotApplyMachiningsToAssemblies() As String
            Get
                Return ResourceManager.GetString("CannotApplyMachiningsToAssemblies", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ComponentImportFailed() As String
            Get
                Return ResourceManager.GetString("ComponentImportFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ComponentImported() As String
            Get
                Return ResourceManager.GetString("ComponentImported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DrillingZCoordinateNotZero() As String
            Get
                Return ResourceManager.GetString("DrillingZCoordinateNotZero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToApplyMachining() As String
            Get
                Return ResourceManager.GetString("FailedToApplyMachining", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToApplyMachiningTo() As String
            Get
                Return ResourceManager.GetString("FailedToApplyMachiningTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToApplyMachiningsTo() As String
            Get
                Return ResourceManager.GetString("FailedToApplyMachiningsTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToCreateChamferFeature() As String
            Get
                Return ResourceManager.GetString("FailedToCreateChamferFeature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToCreateCornerRectangle() As String
            Get
                Return ResourceManager.GetString("FailedToCreateCornerRectangle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToCreateCutFeature() As String
            Get
                Return ResourceManager.GetString("FailedToCreateCutFeature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToCreateCutSurfaceFeature() As String
            Get
                Return ResourceManager.GetString("FailedToCreateCutSurfaceFeature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToCreateExtrusionFeature() As String
            Get
                Return ResourceManager.GetString("FailedToCreateExtrusionFeature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToCreateFilletFeature() As String
            Get
                Return ResourceManager.GetString("FailedToCreateFilletFeature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToCreateRectangleByLine() As String
            Get
                Return ResourceManager.GetString("FailedToCreateRectangleByLine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToDrawCircle() As String
            Get
                Return ResourceManager.GetString("FailedToDrawCircle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToFindArticle() As String
            Get
                Return ResourceManager.GetString("FailedToFindArticle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToFindEdgeForChamfer() As String
            Get
                Return ResourceManager.GetString("FailedToFindEdgeForChamfer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToFindEdgeForFillet() As String
            Get
                Return ResourceManager.GetString("FailedToFindEdgeForFillet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToFindMachiningGroupInLibrary() As String
            Get
                Return ResourceManager.GetString("FailedToFindMachiningGroupInLibrary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToFindMachiningInLibrary() As String
            Get
                Return ResourceManager.GetString("FailedToFindMachiningInLibrary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToSelectStandardPlane() As String
            Get
                Return ResourceManager.GetString("FailedToSelectStandardPlane", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedToShowOptionsDialog() As String
            Get
                Return ResourceManager.GetString("FailedToShowOptionsDialog", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportCompletedWithErrors() As String
            Get
                Return ResourceManager.GetString("ImportCompletedWithErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportCompletedWithWarnings() As String
            Get
                Return ResourceManager.GetString("ImportCompletedWithWarnings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFailed() As String
            Get
                Return ResourceManager.GetString("ImportFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportTook() As String
            Get
                Return ResourceManager.GetString("ImportTook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportWasCancelled() As String
            Get
                Return ResourceManager.GetString("ImportWasCancelled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportingComponent() As String
            Get
                Return ResourceManager.GetString("ImportingComponent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertSketchIntoFailed() As String
            Get
                Return ResourceManager.GetString("InsertSketchIntoFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InstanceHasNoRefId() As String
            Get
                Return ResourceManager.GetString("InstanceHasNoRefId", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidArticleDirectory() As String
            Get
                Return ResourceManager.GetString("InvalidArticleDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidEdgeDefinition() As String
            Get
                Return ResourceManager.GetString("InvalidEdgeDefinition", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidExtrusionDepth() As String
            Get
                Return ResourceManager.GetString("InvalidExtrusionDepth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidImportDirectory() As String
            Get
                Return ResourceManager.GetString("InvalidImportDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidVectorValue() As String
            Get
                Return ResourceManager.GetString("InvalidVectorValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadingArticles() As String
            Get
                Return ResourceManager.GetString("LoadingArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MachiningHasNoId() As String
            Get
                Return ResourceManager.GetString("MachiningHasNoId", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuImportFileSelect() As String
            Get
                Return ResourceManager.GetString("MenuImportFileSelect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MenuShowOptions() As String
            Get
                Return ResourceManager.GetString("MenuShowOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OrientationVectorHasLength0() As String
            Get
                Return ResourceManager.GetString("OrientationVectorHasLength0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferenceIsEmpty() As String
            Get
                Return ResourceManager.GetString("ReferenceIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectPlaneForCutFailed() As String
            Get
                Return ResourceManager.GetString("SelectPlaneForCutFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueMustBeGreaterZero() As String
            Get
                Return ResourceManager.GetString("ValueMustBeGreaterZero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XmlProblemEncountered() As String
            Get
                Return ResourceManager.GetString("XmlProblemEncountered", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
