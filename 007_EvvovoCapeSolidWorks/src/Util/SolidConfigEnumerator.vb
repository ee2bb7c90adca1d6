' Supplies the configuration-specific steps that the array-based SolidEnumerator needs:
' configuration names from the document, the active configuration, activation by name, and each
' configuration's Name. On top of the base's restore of the original active configuration, it
' records whether the model was exploded when enumeration began. For assemblies, it shows the
' exploded state again after the original configuration has been reactivated.
Imports SolidWorks.Interop.sldworks

Namespace Util
''' <summary>
''' Enumerator which enumerates through the document's Configurations.
''' </summary>
<Obsolete("Use SolidConfigEnumerator2 instead.")>
Public Class SolidConfigEnumerator : Inherits SolidEnumerator(Of SolidSolidDocument, IConfiguration)

    ''' <summary>
    ''' Captured during the base's first MoveNext, right after the original configuration is
    ''' recorded.
    ''' </summary>
    Private _originalConfigExploded As Boolean

    Public Sub New(document As SolidSolidDocument, activateConfig As Boolean, reactivateFirstConfig As Boolean)
        MyBase.New(document, activateConfig, reactivateFirstConfig)
    End Sub

    <Obsolete("Use ActivateNextObject() instead.")>
    Public Property ActivateNextConfig() As Boolean
        Get
            ' Forwards to the base property, so the old and new names share one flag.
            Return Me.ActivateNextObject
        End Get
        Set(value As Boolean)
            Me.ActivateNextObject = value
        End Set
    End Property

    <Obsolete("Use ReactivateFirstObject() instead.")>
    Public Property ReactivateFirstConfig() As Boolean
        Get
            Return Me.ReactivateFirstObject
        End Get
        Set(value As Boolean)
            Me.ReactivateFirstObject = value
        End Set
    End Property

    Protected Overrides Sub LoadOriginalObjectState()
        MyBase.LoadOriginalObjectState()

        Me._originalConfigExploded = Me.Document.Model.IsExploded()
    End Sub

    ''' <summary>
    ''' The base calls this only when the names run out; if the last name is the original
    ''' configuration, the base activates it by name directly and this override does not run.
    ''' </summary>
    Protected Overrides Function ReactivateOriginalObject() As Boolean
        If MyBase.ReactivateOriginalObject() Then
            If Me._originalConfigExploded AndAlso TypeOf Me.Document Is SolidAssembly Then
                If Not DirectCast(DirectCast(Me.Document, SolidAssembly).Assembly, IAssemblyDoc).ShowExploded(True) Then ' Activate assembly.
                    ' Current here is the configuration last enumerated.
                    Throw New SolidWorksException(String.Format("Failed to explode reactivated Configuration '{0}'.", Me.Current.Name))
                End If
            End If

            Return True
        Else
            Return False
        End If
    End Function

    Protected Overrides Function ActivateObject(objectName As String) As Boolean
        Return Me.Document.ActivateConfiguration(objectName)
    End Function

    Protected Overrides Function GetActiveObject() As IConfiguration
        Return Me.Document.Model.GetActiveConfiguration()
    End Function

    Protected Overrides Function GetObjectName(item As IConfiguration) As String
        Return item.Name
    End Function

    Protected Overrides Function GetObjectNames() As String()
        Return Me.Document.GetConfigurationNames()
    End Function


End Class
End Namespace
