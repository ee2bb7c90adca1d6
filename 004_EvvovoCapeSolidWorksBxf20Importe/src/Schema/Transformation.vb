' Transformation element whose center, rotation and translation are space-separated strings held
' in XML attributes, plus free text content in Value. The strings are parsed only on demand.
' CreateSwxTransform turns them into a SolidWorks math transform through a Transformer, converting
' them to SolidWorks units on the way. Equality compares the four raw strings, one transformation
' or an ordered list at a time. Invert produces the reverse transformation, and the shared
' overload reverses a whole chain.
Imports System.ComponentModel
Imports System.Linq
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Schema
  <Serializable()> _
  <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")> _
  <DesignerCategory("code")> _
  <XmlType([Namespace]:="http://www.evvovo.com/bxf2")> _
  <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)> _
  Public Class Transformation
    Implements IEquatable(Of Transformation)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private centerField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private rotationField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private translationField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private valueField As String

    ''' <summary>
    ''' Each constructor first runs the parameterless one, so any part it does not set keeps its
    ''' identity default.
    ''' </summary>
    Public Sub New(translation As Coordinates)
      MyClass.New()
      Me.Translation = translation.ToString()
    End Sub

    Public Sub New(rotate As Rotation)
      MyClass.New()
      Me.Rotation = rotate.ToString()
    End Sub

    Public Sub New(translation As Coordinates, rotate As Rotation)
      MyClass.New()
      Me.Translation = translation.ToString()
      Me.Rotation = rotate.ToString()
    End Sub

    ''' <summary>
    ''' Applies translation, then the center, then rotation, then the negated center, so the
    ''' rotation is bracketed by moving to Center and back. Each part that matches its identity
    ''' string exactly is skipped. The check is a plain string comparison, so "0.0 0 0" is parsed
    ''' and applied while "0 0 0" is not.
    ''' </summary>
    Public Function CreateSwxTransform(ctx As ImportContext) As Global.SolidWorks.Interop.sldworks.IMathTransform
      If ctx Is Nothing Then Throw New System.ArgumentNullException(NameOf(ctx))

      Dim transformer = New Transformer(ctx.BxfContext)

      Dim swxTranslation As Coordinates
      Dim swxCenter As Coordinates
      Dim rotate As Rotation

      If Not String.IsNullOrEmpty(Me.Translation) AndAlso Me.Translation <> "0 0 0" Then
        swxTranslation = ctx.UnitTranslator.TranslateToSwx(Coordinates.Parse(Me.Translation))
        transformer.Translate(swxTranslation)
      End If
      ' swxCenter is set only under this condition, and the same condition guards its later use,
      ' so it is always assigned before being negated.
      If Not String.IsNullOrEmpty(Me.Center) AndAlso Not Me.Center = "0 0 0" Then
        swxCenter = ctx.UnitTranslator.TranslateToSwx(Coordinates.Parse(Me.Center))
        transformer.Translate(swxCenter)
      End If
      If Not String.IsNullOrEmpty(Me.Rotation) AndAlso Not Me.Rotation = "0 0 1 0" Then
        rotate = Util.Rotation.Parse(Me.Rotation, ctx.UnitTranslator)
        transformer.Rotate(rotate)
      End If
      If Not String.IsNullOrEmpty(Me.Center) AndAlso Not Me.Center = "0 0 0" Then
        transformer.NegateTranslate(swxCenter)
      End If
      Return transformer.Transform
    End Function

    ''' <summary>
    ''' Nothing or any non-Transformation object compares unequal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      Dim other = TryCast(obj, Transformation)
      If other IsNot Nothing Then Return Me.Equals(other)

      Return False
    End Function

    ''' <summary>
    ''' Compares the raw strings, so numerically equal but differently written values such as "0 0
    ''' 0" and "0.0 0 0" are unequal. other must not be Nothing; the shared overload handles nulls.
    ''' </summary>
    Public Overloads Function Equals(other As Transformation) As Boolean Implements IEquatable(Of Transformation).Equals
      Return Me.Center = other.Center AndAlso Me.Rotation = other.Rotation AndAlso Me.Translation = other.Translation AndAlso Me.Value = other.Value
    End Function

    ''' <summary>
    ''' Two Nothing values are equal; Nothing and an instance are not.
    ''' </summary>
    Public Overloads Shared Function Equals(transformA As Transformation, transformB As Transformation) As Boolean
      If transformA Is Nothing Then Return transformB Is Nothing
      If transformB Is Nothing Then Return False
      Return transformA.Equals(transformB)
    End Function

    ''' <summary>
    ''' Lists of different length fail fast. Otherwise SequenceEqual compares pairs in order through
    ''' IEquatable, so the same transforms in another order are unequal.
    ''' </summary>
    Public Overloads Shared Function Equals(transformsA As IList(Of Transformation), transformsB As IList(Of Transformation)) As Boolean
      If transformsA Is Nothing Then Return transformsB Is Nothing
      If transformsB Is Nothing Then Return False
      If transformsA.Count <> transformsB.Count Then Return False
      Return transformsA.SequenceEqual(transformsB)
    End Function

    ''' <summary>
    ''' Center and Value are copied unchanged, and translation and rotation are each inverted. The
    ''' rotation is parsed with the identity translator, so no unit conversion happens here.
    ''' </summary>
    Public Overloads Function Invert() As Transformation
      Return New Transformation With {
        .Center = Me.Center,
        .Translation = Coordinates.Parse(Me.Translation).Invert().ToString(),
        .Rotation = Util.Rotation.Parse(Me.Rotation, IdentityTranslator.Instance).Invert().ToString(),
        .Value = Me.Value
      }
    End Function

    ''' <summary>
    ''' Element i lands at index Count-1-i, so [A, B, C] becomes [C', B', A'], with each element
    ''' inverted. An empty list gives an empty array.
    ''' </summary>
    Public Overloads Shared Function Invert(transforms As IList(Of Transformation)) As Transformation()
      Dim result(transforms.Count - 1) As Transformation
      For i As Integer = 0 To transforms.Count - 1
        result(transforms.Count - 1 - i) = transforms(i).Invert()
      Next i
      Return result
    End Function

    ''' <summary>
    ''' These defaults match the DefaultValue attributes, so XmlSerializer leaves out attributes
    ''' that still hold them.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me.centerField = "0 0 0"
      Me.rotationField = "0 1 0 0"
      Me.translationField = "0 0 0"
    End Sub

    <XmlAttribute("center"), DefaultValue("0 0 0")> _
    Public Property Center() As String
      Get
        Return Me.centerField
      End Get
      Set(ByVal value As String)
        Me.centerField = value
      End Set
    End Property

    <XmlAttribute("rotation"), DefaultValue("0 1 0 0")> _
    Public Property Rotation() As String
      Get
        Return Me.rotationField
      End Get
      Set(ByVal value As String)
        Me.rotationField = value
      End Set
    End Property

    <XmlAttribute("translation"), DefaultValue("0 0 0")> _
    Public Property Translation() As String
      Get
        Return Me.translationField
      End Get
      Set(ByVal value As String)
        Me.translationField = value
      End Set
    End Property

    ''' <summary>
    ''' Holds the element's text content; Equals compares it and Invert copies it, but
    ''' CreateSwxTransform ignores it.
    ''' </summary>
    <XmlText()> _
    Public Property Value() As String
      Get
        Return Me.valueField
      End Get
      Set(ByVal value As String)
        Me.valueField = value
      End Set
    End Property
  End Class
End Namespace
