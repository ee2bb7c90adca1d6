' Enumerates the features of a document like FeatureEnumerator, but yields only those whose
' GetTypeName2 equals the given type name.
Imports SolidWorks.Interop.sldworks

Namespace Util
    Public Class FilteredFeatureEnumerator
        Inherits FeatureEnumerator

        Private _featureTypeName As String

        Public Sub New(
           document As SolidDocument,
           featureTypeName As String)
            MyBase.New(document)
            If String.IsNullOrEmpty(featureTypeName) Then Throw New ArgumentException("Invalid feature type name.", NameOf(featureTypeName))
            _featureTypeName = featureTypeName
        End Sub

        Public Overrides Function MoveNext() As Boolean
            If MyBase.MoveNext Then
                ' A feature that does not match is skipped by calling MoveNext again, so False
                ' comes back only when the base enumerator is exhausted.
                If CType(Me.Current, IFeature).GetTypeName2 <> _featureTypeName Then
                    Return Me.MoveNext
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function
    End Class
End Namespace
