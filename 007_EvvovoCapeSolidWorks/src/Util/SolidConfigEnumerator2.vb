' Gives SolidEnumerator2 the configuration steps it needs, drawing names lazily from
' EnumerateConfigNames instead of a prepared array. Like the older configuration enumerator, it
' records at the start whether the model was exploded. When the document is an assembly, it
' re-explodes the model after the original configuration has been reactivated at the end, and a
' failure there throws with the original configuration's name.
Namespace Util
Public Class SolidConfigEnumerator2 : Inherits SolidEnumerator2(Of SolidSolidDocument, Global.SolidWorks.Interop.sldworks.IConfiguration)

    Private _originalConfigExploded As Boolean

    Public Sub New(document As SolidSolidDocument, activateConfig As Boolean, reactivateFirstConfig As Boolean)
        MyBase.New(document, activateConfig, reactivateFirstConfig)
    End Sub

    ''' <summary>
    ''' Runs during the first MoveNext, after the base has stored the original configuration name.
    ''' </summary>
    Protected Overrides Sub LoadOriginalObjectState()
        MyBase.LoadOriginalObjectState()

        Me._originalConfigExploded = Me.Document.Model.IsExploded()
    End Sub

    Protected Overrides Function ReactivateOriginalObject() As Boolean
        If MyBase.ReactivateOriginalObject() Then
            If Me._originalConfigExploded AndAlso TypeOf Me.Document Is SolidAssembly Then
                If Not CType(CType(Me.Document, SolidAssembly).Assembly, Global.SolidWorks.Interop.sldworks.IAssemblyDoc).ShowExploded(True) Then ' Activate assembly.
                    Throw New SolidWorksException(String.Format("Failed to explode reactivated Configuration '{0}'.", Me.OriginalActiveObjectName))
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

    Protected Overrides Function GetActiveObject() As Global.SolidWorks.Interop.sldworks.IConfiguration
        Return Me.Document.Model.GetActiveConfiguration()
    End Function

    Protected Overrides Function GetObjectName(item As Global.SolidWorks.Interop.sldworks.IConfiguration) As String
        Return item.Name
    End Function

    Protected Overrides Function GetObjectNames() As IEnumerable(Of String)
        ' Called once from the base constructor, before any code in this class's constructor runs,
        ' so it may depend only on Document.
        Return Me.Document.EnumerateConfigNames()
    End Function

End Class
End Namespace
