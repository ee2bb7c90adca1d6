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
                    resourceMan = New Global.System.Resources.ResourceManager("Evvovo.Cape.SolidWorks.DocumentManager.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property CouldntFindDocMgrModel() As String
            Get
                Return ResourceManager.GetString("CouldntFindDocMgrModel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DocMgrOpenErrorMessageDet() As String
            Get
                Return ResourceManager.GetString("DocMgrOpenErrorMessageDet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DocMgrSaveErrorMessage() As String
            Get
                Return ResourceManager.GetString("DocMgrSaveErrorMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SolidWorksDocMgrExceptionText() As String
            Get
                Return ResourceManager.GetString("SolidWorksDocMgrExceptionText", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
