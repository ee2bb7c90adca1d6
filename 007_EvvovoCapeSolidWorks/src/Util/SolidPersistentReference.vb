Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Util

  ''' <summary>
  ''' Represents a SolidWorks persistent reference that can be used to save references across the saving and
  ''' reopening of a model.
  ''' </summary>
  <Serializable()>
  <XmlType("Reference")>
  <XmlRoot("Reference")>
  <[Obsolete]("Use PersistentReference instead.")>
  Public Class SolidPersistentReference(Of T)
    Implements IXmlSerializable
    Implements IEquatable(Of SolidPersistentReference(Of T))

    ''' <summary>
    ''' Returns the persistent reference.
    ''' </summary>
    <[Obsolete]("Verstößt gegen .NET Richlinien. Stattdessen GetReference() verwenden.")>
    Public ReadOnly Property Reference() As Byte()

    ''' <summary>
    ''' Creates a new instance for deserialization.
    ''' </summary>
    <[Obsolete]("Dieser Konstruktor ist nur für die Serialisierung gedacht und sollte nicht verwendet werden!")>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new instance with the specified reference name.
    ''' </summary>
    ''' <param name="reference">The reference.</param>
    Public Sub New(reference As Byte())
      ' The array is kept as given, not copied, so later changes by the caller also change this
      ' reference.
      If reference Is Nothing Then Throw New ArgumentNullException(NameOf(reference))
      Me.Reference = reference
    End Sub

    ''' <summary>
    ''' Creates a new instance with the specified reference value.
    ''' </summary>
    ''' <param name="reference">The reference value.</param>
    Public Sub New(reference As String)
      ' Nothing and empty strings are rejected here. The text must be in the three-digit form
      ' produced by ReferenceToString.
      If String.IsNullOrEmpty(reference) Then Throw New ArgumentNullException(NameOf(reference))
      Me.Reference = StringToReference(reference)
    End Sub

    ''' <summary>
    ''' Creates a new instance with the persistent reference of the specified reference object.
    ''' </summary>
    ''' <param name="model">The <see cref="ModelDoc2" /> of the reference object.</param>
    ''' <param name="referenceObject">
    ''' A face, edge, vertex, or any other selectable geometric entity to set or resolve a
    ''' persistent reference.
    ''' </param>
    <[Obsolete]("Use Create() instead.")>
    Public Sub New(model As ModelDoc2, referenceObject As T)
      If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
      If referenceObject Is Nothing Then Throw New ArgumentNullException(NameOf(referenceObject))

      Reference = GetPersistentReference(model, referenceObject)
    End Sub

    ''' <summary>
    ''' Creates a new instance with the persistent reference of the specified reference object.
    ''' </summary>
    ''' <param name="document">The <see cref="SolidDocument" /> of the reference object.</param>
    ''' <param name="referenceObject">
    ''' A face, edge, vertex, or any other selectable geometric entity to set or resolve a
    ''' persistent reference.
    ''' </param>
    <[Obsolete]("Use Create() instead.")>
    Public Sub New(document As SolidDocument, referenceObject As T)
      If document Is Nothing Then Throw New ArgumentNullException(NameOf(document))
      If referenceObject Is Nothing Then Throw New ArgumentNullException(NameOf(referenceObject))

      Reference = GetPersistentReference(document.Model, referenceObject)
    End Sub

    ''' <summary>
    ''' Returns the raw reference data.
    ''' </summary>
    Public Function GetReference() As Byte()
      ' Returns the stored array itself, so a caller that modifies it modifies this instance.
      Return Me.Reference
    End Function

    ''' <summary>
    ''' Gets the object for this reference.
    ''' </summary>
    ''' <param name="model">The <see cref="ModelDoc2" /> of this reference.</param>
    <[Obsolete]("Use overload with errors instead.")>
    Public Function GetReferenceObject(model As ModelDoc2) As T
      ' The overload below fills in the state. Only a Nothing result raises here, so any object
      ' that comes back is returned whatever the state.
      Dim state As swPersistReferencedObjectStates_e
      Dim ref = GetReferenceObject(model, state)
      If ref IsNot Nothing Then
        Return ref
      Else
        ' The message carries the state as text, and a value that is not defined in the enum shows
        ' as its number.
        Throw New SolidWorksException(
          String.Format(Globalization.CultureInfo.CurrentUICulture, My.Resources.GetPersistentReferenceFailed,
                        If([Enum].IsDefined(GetType(swPersistReferencedObjectStates_e), state),
                           state.ToString(),
                           state.ToString(Globalization.CultureInfo.InvariantCulture))))
      End If
    End Function

    ''' <summary>
    ''' Gets the object for this reference.
    ''' </summary>
    ''' <param name="model">The <see cref="ModelDoc2" /> of this reference.</param>
    ''' <param name="outErrors">The error(s) that occured while getting the instance.</param>
    Public Function GetReferenceObject(model As ModelDoc2,
                                       ByRef outErrors As swPersistReferencedObjectStates_e) As T
      If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))

      Dim errors As Integer
      Dim modelEx = model.Extension
      Try
        ' When the reference cannot be resolved, the reason is reported through errors. A resolved
        ' object that is not a T throws InvalidCastException before outErrors is set.
        Dim obj = DirectCast(modelEx.GetObjectByPersistReference3(_reference, errors), T)
        outErrors = CType(errors, swPersistReferencedObjectStates_e)
        Return obj
      Finally
        ' Extension returns a COM wrapper. It is released in Finally so that a throwing call does
        ' not leave it held.
        Marshal.ReleaseComObject(modelEx)
      End Try
    End Function

    ''' <summary>
    ''' Gets the object for this reference.
    ''' </summary>
    ''' <param name="document">The <see cref="SolidDocument" /> of this reference.</param>
    <[Obsolete]("Use overload with errors instead.")>
    Public Function GetReferenceObject(document As SolidDocument) As T
      If document Is Nothing Then Throw New ArgumentNullException(NameOf(document))
      Return GetReferenceObject(document.Model)
    End Function

    ''' <summary>
    ''' Gets the object for this reference.
    ''' </summary>
    ''' <param name="document">The <see cref="SolidDocument" /> of this reference.</param>
    ''' <param name="outErrors">The error(s) that occured while getting the instance.</param>
    Public Function GetReferenceObject(document As SolidDocument,
                                       ByRef outErrors As swPersistReferencedObjectStates_e) As T
      If document Is Nothing Then Throw New ArgumentNullException(NameOf(document))
      Return GetReferenceObject(document.Model, outErrors)
    End Function

    ''' <summary>
    ''' Creates a new instance with the persistent reference of the specified reference object.
    ''' </summary>
    ''' <param name="document">The <see cref="SolidDocument" /> of the referenceObject.</param>
    ''' <param name="referenceObject">
    ''' A face, edge, vertex, or any other selectable geometric entity to set or resolve a
    ''' persistent reference.
    ''' </param>
    Public Shared Function Create(document As SolidDocument,
                                  referenceObject As T) _
                                  As SolidPersistentReference(Of T)
      If document Is Nothing Then Throw New ArgumentNullException(NameOf(document))
      If referenceObject Is Nothing Then Throw New ArgumentNullException(NameOf(referenceObject))

      Return New SolidPersistentReference(Of T)(GetPersistentReference(document.Model, referenceObject))
    End Function

    ''' <summary>
    ''' Creates a new instance with the persistent reference of the specified reference object.
    ''' </summary>
    ''' <param name="model">The <see cref="ModelDoc2" /> of the referenceObject.</param>
    ''' <param name="referenceObject">
    ''' A face, edge, vertex, or any other selectable geometric entity to set or resolve a
    ''' persistent reference.
    ''' </param>
    Public Shared Function Create(model As ModelDoc2,
                                  referenceObject As T) _
                                  As SolidPersistentReference(Of T)
      If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
      If referenceObject Is Nothing Then Throw New ArgumentNullException(NameOf(referenceObject))

      Return New SolidPersistentReference(Of T)(GetPersistentReference(model, referenceObject))
    End Function

    ''' <summary>
    ''' Gets the persistent reference for the specified reference entity.
    ''' </summary>
    ''' <param name="model">A reference to the includingModel of the referenceEntity.</param>
    ''' <param name="referenceEntity">The entity to get a persistent reference for.</param>
    Public Shared Function GetPersistentReference(model As ModelDoc2,
                                                  referenceEntity As Object) As Byte()
      ' Callers check model and entity before calling this. The extension wrapper is released even
      ' if the call throws.
      Dim modelEx = model.Extension
      Try
        Return CType(modelEx.GetPersistReference3(referenceEntity), Byte())
      Finally
        Marshal.ReleaseComObject(modelEx)
      End Try
    End Function

    ''' <summary>
    ''' Converts the reference data to the string representation of this PersistentReference instance.
    ''' </summary>
    ''' <param name="reference">The reference data to convert.</param>
    Public Shared Function ReferenceToString(reference As Byte()) As String
      ' Each byte becomes exactly three zero-padded decimal digits, since no byte exceeds 255. For
      ' example, bytes {7, 42, 255} give "007042255", so the text is three times the array length.
      Dim s As New StringBuilder(reference.Length)
      For Each b As Byte In reference
        s.AppendFormat("{0:###000}", b)
      Next
      Return s.ToString()
    End Function

    ''' <summary>
    ''' Converts the string to the binary reference data.
    ''' </summary>
    ''' <param name="referenceValue">The string to convert.</param>
    Public Shared Function StringToReference(referenceValue As String) As Byte()
      ' The upper bound is length / 3 - 1, so text of 3n digits gives n bytes; for example, 9
      ' characters give 3 bytes. Characters past the last full group of three are not read.
      Dim s(CInt(referenceValue.Length / 3 - 1)) As Byte
      For i = 0 To referenceValue.Length - 3 Step 3
        ' CByte throws InvalidCastException on a group that is not a number, and OverflowException
        ' on a group above 255 such as "256".
        s(CInt(i / 3)) = CByte(referenceValue.Substring(i, 3))
      Next
      Return s
    End Function

    ''' <summary>
    ''' Nothing converts to Nothing; anything else converts to its three-digit text.
    ''' </summary>
    Public Shared Widening Operator CType(reference As SolidPersistentReference(Of T)) As String
      Return If(reference Is Nothing, Nothing, ReferenceToString(reference.GetReference()))
    End Operator

    ''' <summary>
    ''' Unlike the String constructor, this accepts an empty string and gives an empty reference.
    ''' Nothing gives Nothing.
    ''' </summary>
    Public Shared Widening Operator CType(referenceValue As String) As SolidPersistentReference(Of T)
      Return If(referenceValue Is Nothing, Nothing, New SolidPersistentReference(Of T)(StringToReference(referenceValue)))
    End Operator

    ''' <summary>
    ''' Returns a string that represents this instance.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      ' Returns an empty string while no data is held, for example on an instance from the
      ' parameterless constructor before ReadXml.
      If _reference IsNot Nothing Then
        Return ReferenceToString(_reference)
      Else
        Return String.Empty
      End If
    End Function

    ''' <summary>
    ''' Any other type falls back to Object.Equals, which compares by reference.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      If TypeOf obj Is SolidPersistentReference(Of T) Then
        Return Equals(DirectCast(obj, SolidPersistentReference(Of T)))
      Else
        Return MyBase.Equals(obj)
      End If
    End Function

    ''' <summary>
    ''' Equal means the same length and the same bytes in the same order. A Nothing argument, or one
    ''' that holds no data, is unequal.
    ''' </summary>
    Public Overloads Function Equals(reference As SolidPersistentReference(Of T)) As Boolean _
      Implements IEquatable(Of SolidPersistentReference(Of T)).Equals

      If reference Is Nothing OrElse reference.GetReference() Is Nothing OrElse
         _reference.Length <> reference.GetReference().Length Then
        Return False
      End If

      For i = 0 To _reference.Length - 1
        If _reference(i) <> reference.GetReference()(i) Then
          Return False
        End If
      Next

      Return True
    End Function

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
      ' No schema is provided, as IXmlSerializable allows.
      Return Nothing
    End Function

    Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
      ' Reads the element text as three-digit groups and writes the backing field directly, since
      ' Reference has no setter.
      _reference = StringToReference(reader.ReadElementContentAsString())
    End Sub

    Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
      ' Writes text only, with no child elements, so ReadXml can read it back as element content.
      writer.WriteString(ReferenceToString(_reference))
    End Sub

  End Class

  ''' <summary>
  ''' Represents a SolidWorks persistent reference that can be used to save references across the saving and
  ''' reopening of a model.
  ''' </summary>
  <[Obsolete]("Use the generic implementation instead.")>
  Public Class SolidPersistentReference
    Inherits SolidPersistentReference(Of Object)

    ''' <summary>
    ''' Creates a new instance with the persistent reference
    ''' </summary>
    ''' <param name="model">The <see cref="ModelDoc2" /> of the reference entity.</param>
    ''' <param name="reference">The reference</param>
    Public Sub New(model As ModelDoc2, reference As Object)
      ' Goes through the obsolete model-based constructor of the generic base.
      MyBase.New(model, reference)
    End Sub

  End Class

End Namespace
