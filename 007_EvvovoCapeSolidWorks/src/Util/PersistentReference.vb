' Wraps the byte array SolidWorks returns for an entity's persistent reference, so the reference
' can be stored, compared and later resolved back to the entity. A reference comes either from
' GetPersistReference3 on a model's extension or from a string produced earlier by ToString.
' ToString writes each byte as three decimal digits, and StringToBytes reads them back. Equality
' and hashing use the byte contents, and the = and <> operators go through Object.Equals, so two
' Nothing operands compare equal. Each use of the model's Extension releases that COM object in a
' Finally block, even when the call throws.
Imports System.Text
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Evvovo.Cape.Common.Util

Namespace Util
''' <summary>
''' Represents a Persistent Reference as stored using ModelDocExtension.GetPersistReference3().
''' </summary>
<Serializable>
Public Class PersistentReference : Implements IEquatable(Of PersistentReference)

    ''' <summary>
    ''' The raw reference bytes; equality, hashing and ToString all work on their contents.
    ''' </summary>
    Private ReadOnly _reference As Byte()

    Private Sub New(reference As Byte())
        Me._reference = reference
    End Sub

    ''' <summary>
    ''' Rebuilds a reference from the digit string written by ToString; the string is read in
    ''' three-character groups.
    ''' </summary>
    Public Shared Function Create(reference As String) As PersistentReference

        If String.IsNullOrEmpty(reference) Then
            Throw New ArgumentException("Reference is null or empty.", "reference")
        End If

        Dim bReference As Byte() = PersistentReference.StringToBytes(reference)
        Return New PersistentReference(bReference)
    End Function

    ''' <summary>Creates a persistent reference to the specified entity.</summary>
    ''' <param name="document">The document containing the entity to be referenced.</param>
    ''' <param name="entity">The entity whose persistent reference to create, e.g. Face2, Edge, etc.</param>
    Public Shared Function Create(document As SolidDocument, entity As Object) As PersistentReference

        If document Is Nothing Then
            Throw New ArgumentNullException("document")
        End If

        Return PersistentReference.Create(document.Model, entity)
    End Function

    ''' <summary>Creates a persistent reference to the specified entity.</summary>
    ''' <param name="model">The ModelDoc2 containing the entity to be referenced.</param>
    ''' <param name="entity">The entity whose persistent reference to create, e.g. Face2, Edge, etc.</param>
    Public Shared Function Create(model As ModelDoc2, entity As Object) As PersistentReference

        If model Is Nothing Then
            Throw New ArgumentNullException("model")
        ElseIf entity Is Nothing Then
            Throw New ArgumentNullException("entity")
        End If

        Dim modelExtension As ModelDocExtension = model.Extension

        Try
            Dim bReference As Byte() = modelExtension.GetPersistReference3(entity)

            If bReference Is Nothing Then
                ' A Nothing result becomes an exception, so this overload never wraps a missing
                ' byte array.
                Throw New SolidWorksException("Failed to create persistent reference for entity.")
            End If

            Return New PersistentReference(bReference)
        Finally
            Runtime.InteropServices.Marshal.ReleaseComObject(modelExtension)
        End Try
    End Function

    Public Function Resolve(document As SolidDocument) As Object
        ' The state reported by SolidWorks is discarded here; callers that need it use the ByRef
        ' overload.
        Dim state As swPersistReferencedObjectStates_e

        Return Me.Resolve(document, state)
    End Function

    ''' <summary>Resolves the referenced entity.</summary>
    ''' <param name="document">The SolidDocument which contains the reference.</param>
    ''' <param name="state">The state of the referenced entity. If failed, 0.</param>
    ''' <remarks></remarks>
    Public Function Resolve(document As SolidDocument, ByRef state As swPersistReferencedObjectStates_e) As Object

        If document Is Nothing Then
            Throw New ArgumentNullException("document")
        End If

        ' With no stored bytes, the result is Nothing with an Ok state, and SolidWorks is not
        ' queried.
        If Me._reference Is Nothing Then
            state = swPersistReferencedObjectStates_e.swPersistReferencedObject_Ok

            Return Nothing
        Else
            Dim modelExtension As ModelDocExtension = document.Model.Extension

            Try
                ' SolidWorks fills state with how the referenced object was found, and the object
                ' is returned as given, possibly Nothing.
                Dim result As Object = modelExtension.GetObjectByPersistReference3(Me._reference, state)

                Return result
            Finally
                Runtime.InteropServices.Marshal.ReleaseComObject(modelExtension)
            End Try
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return ObjectUtils.GetHashCode(Of Byte)(Me._reference)
    End Function

    Public Overrides Function ToString() As String
        Return PersistentReference.BytesToString(Me._reference)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' TryCast yields Nothing for any other type, which the typed overload treats as not equal.
        Return Me.Equals(TryCast(obj, PersistentReference))
    End Function

    Public Overloads Function Equals(other As PersistentReference) As Boolean Implements IEquatable(Of PersistentReference).Equals
        If other Is Nothing Then
            Return False
        End If

        Return ArrayUtils.ArrayEquals(Of Byte)(Me._reference, other._reference)
    End Function

    Public Overloads Shared Operator =(first As PersistentReference, second As PersistentReference) As Boolean
        Return Object.Equals(first, second)
    End Operator

    Public Overloads Shared Operator <>(first As PersistentReference, second As PersistentReference) As Boolean
        Return Not Object.Equals(first, second)
    End Operator

    Private Shared Function BytesToString(reference As Byte()) As String
        Dim sb As New StringBuilder(reference.Length)

        For Each b As Byte In reference
            ' The format pads each byte to exactly three digits, so 7 becomes 007 and 200 stays
            ' 200; this fixed width lets StringToBytes split the string without separators.
            sb.AppendFormat("{0:###000}", b)
        Next

        Return sb.ToString()
    End Function

    Private Shared Function StringToBytes(referenceValue As String) As Byte()
        ' One byte per three characters: the six-character string 007200 gives an array of two,
        ' filled with 7 and 200.
        Dim b(CInt((referenceValue.Length / 3) - 1)) As Byte

        For i As Integer = 0 To referenceValue.Length - 3 Step 3
            b(CInt(i / 3)) = CByte(referenceValue.Substring(i, 3))
        Next

        Return b
    End Function
End Class
End Namespace
