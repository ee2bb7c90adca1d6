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
                    resourceMan = New Global.System.Resources.ResourceManager("Evvovo.Cape.SolidWorks.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property BlockPathNotFound() As String
            Get
                Return ResourceManager.GetString("BlockPathNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionActivateDocFailed() As String
            Get
                Return ResourceManager.GetString("ExceptionActivateDocFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionAddErrorWarn() As String
            Get
                Return ResourceManager.GetString("ExceptionAddErrorWarn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMirrorPartFailed() As String
            Get
                Return ResourceManager.GetString("ExceptionMirrorPartFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMirrorPartNoActiveDoc() As String
            Get
                Return ResourceManager.GetString("ExceptionMirrorPartNoActiveDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionOpenBasicError() As String
            Get
                Return ResourceManager.GetString("ExceptionOpenBasicError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionOpenTarget() As String
            Get
                Return ResourceManager.GetString("ExceptionOpenTarget", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionSaveBasicError() As String
            Get
                Return ResourceManager.GetString("ExceptionSaveBasicError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionSaveSourceTarget() As String
            Get
                Return ResourceManager.GetString("ExceptionSaveSourceTarget", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionSaveTargetOnly() As String
            Get
                Return ResourceManager.GetString("ExceptionSaveTargetOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GetPersistentReferenceFailed() As String
            Get
                Return ResourceManager.GetString("GetPersistentReferenceFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertSketchBlockFromInstanceFailed() As String
            Get
                Return ResourceManager.GetString("InsertSketchBlockFromInstanceFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidDocumentType() As String
            Get
                Return ResourceManager.GetString("InvalidDocumentType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MakeSketchBlockFailed() As String
            Get
                Return ResourceManager.GetString("MakeSketchBlockFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageBoxTitle() As String
            Get
                Return ResourceManager.GetString("MessageBoxTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ModelDocStringListPreferenceNotSupported() As String
            Get
                Return ResourceManager.GetString("ModelDocStringListPreferenceNotSupported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoActiveConfiguration() As String
            Get
                Return ResourceManager.GetString("NoActiveConfiguration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoStringEquivalentForEnumValue() As String
            Get
                Return ResourceManager.GetString("NoStringEquivalentForEnumValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SolidWorksExceptionText() As String
            Get
                Return ResourceManager.GetString("SolidWorksExceptionText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SolidWorksNewTemplateNotFound() As String
            Get
                Return ResourceManager.GetString("SolidWorksNewTemplateNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SolidWorksNoActiveDoc() As String
            Get
                Return ResourceManager.GetString("SolidWorksNoActiveDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SolidWorksOpenFileNotFound() As String
            Get
                Return ResourceManager.GetString("SolidWorksOpenFileNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SolidWorksSaveDocumentFailed() As String
            Get
                Return ResourceManager.GetString("SolidWorksSaveDocumentFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SolidWorksUnknownExtension() As String
            Get
                Return ResourceManager.GetString("SolidWorksUnknownExtension", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnknownDocumentType() As String
            Get
                Return ResourceManager.GetString("UnknownDocumentType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VertexSetDimensionNotSupported() As String
            Get
                Return ResourceManager.GetString("VertexSetDimensionNotSupported", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
