Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Util

  ''' <summary>
  ''' Provides generic solid util methods.
  ''' </summary>
  Public NotInheritable Class SolidUtils

    Private Sub New()
    End Sub

    Public Shared Sub SetKeepLightInRenderScene(model As ModelDoc2,
                                                lightId As Integer,
                                                value As Boolean)
      ' The extension wrapper is released in Finally, including when the call by name throws.
      Dim modelEx = model.Extension
      Try
        SetKeepLightInRenderScene(modelEx, lightId, value)
      Finally
        Marshal.ReleaseComObject(modelEx)
      End Try
    End Sub

    Public Shared Sub SetKeepLightInRenderScene(modelEx As ModelDocExtension,
                                                lightId As Integer,
                                                value As Boolean)
      ' Called by name at run time, so the member is resolved only when this runs. The flag is
      ' passed as 1 or 0.
      GetType(ModelDocExtension).InvokeMember("SetKeepLightInRenderScene",
                                              Reflection.BindingFlags.Public Or Reflection.BindingFlags.InvokeMethod, Nothing,
                                              modelEx, New Object() {lightId, If(value, 1, 0)})
    End Sub

    ''' <summary>
    ''' Enumerates the items of the specified collection as the specified type.
    ''' </summary>
    ''' <param name="items">The collection of items to enumerate.</param>
    ''' <param name="releaseItems">Indicates whether each item is released after it has been processed.</param>
    Public Shared Iterator Function Enumerate(Of T)(items As Object,
                                             Optional releaseItems As Boolean = False) As IEnumerable(Of T)
      ' Nothing yields an empty sequence.
      If items Is Nothing Then Return

      ' items must cast to IEnumerable(Of Object), as an Object() array does; other collections
      ' throw InvalidCastException.
      For Each item As Object In DirectCast(items, IEnumerable(Of Object))
        Dim typedItem = CType(item, T)
        Yield typedItem

        ' Release the item reference
        If releaseItems Then
          ' This runs only when the caller asks for the next item, so an item must not be used
          ' after its own loop pass. If the caller stops early, the item it stopped on is not
          ' released.
          Marshal.ReleaseComObject(typedItem)
        End If
      Next
    End Function

  End Class

  ''' <summary>
  ''' Encapsulates table annotation anchor points, used to store and apply multiple 
  ''' anchor points on a <see cref="Sheet"/> simultaniously.
  ''' </summary>
  Public Structure TableAnchors

    ''' <summary>
    ''' Holds a reference to the dictionary, so copies of this structure share and change the same
    ''' anchor points.
    ''' </summary>
    Private ReadOnly _anchorPoints As IDictionary(Of Integer, Double())

    Public Sub New(anchorPoints As IDictionary(Of Integer, Double()))
      _anchorPoints = anchorPoints
    End Sub

    ''' <summary>
    ''' Gets or sets the anchor position for the specified table type.
    ''' </summary>
    ''' <param name="type">The table type to get the position for.</param>
    Default Public Property Position(type As swTableAnnotationType_e) As Double()
      Get
        Dim anchorPosition As Double() = Nothing
        ' A type with no stored anchor gives Nothing.
        _anchorPoints.TryGetValue(type, anchorPosition)
        Return anchorPosition
      End Get
      Set(value As Double())
        ' Adds the type or replaces its position.
        _anchorPoints(type) = value
      End Set
    End Property

    ''' <summary>
    ''' Removes the anchor position for the specified table type.
    ''' </summary>
    ''' <param name="type">The table type to get the position for.</param>
    Public Function Remove(type As swTableAnnotationType_e) As Boolean
      Return _anchorPoints.Remove(type)
    End Function

    ''' <summary>
    ''' Indicates whether this <see cref="TableAnchors" /> object is empty (does not contain any anchor points).
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
      Get
        ' Also true for a default value of the structure, whose dictionary is Nothing.
        Return _anchorPoints Is Nothing OrElse _anchorPoints.Count = 0
      End Get
    End Property

    ''' <summary>
    ''' Creates a new <see cref="TableAnchors" /> object with the anchor points of the specified sheet.
    ''' </summary>
    ''' <param name="sheet">The sheet to get the anchor points from.</param>
    ''' <returns>The <see cref="TableAnchors" /> object populated with the anchor points of the sheet.</returns>
    Public Shared Function Create(sheet As Sheet) As TableAnchors

      Dim anchorPoints As New Dictionary(Of Integer, Double())
      ' Every table type is tried, and types for which the sheet returns no anchor are left out of
      ' the result.
      For Each type As Integer In [Enum].GetValues(GetType(swTableAnnotationType_e))
        Dim anchor = sheet.TableAnchor(type)
        If anchor Is Nothing Then Continue For

        ' This array containing the x, y, and z coordinates of the table anchor point relative to the sheet origin
        Dim anchorPosition = CType(anchor.Position, Double())
        anchorPoints(type) = anchorPosition

        ' Release the anchor position reference
        Marshal.ReleaseComObject(anchor)

      Next

      Return New TableAnchors(anchorPoints)

    End Function

    ''' <summary>
    ''' Applies the anchor points of this <see cref="TableAnchors" /> object to the sheet.
    ''' </summary>
    ''' <param name="sheet">The sheet to apply the anchor points to.</param>
    Public Sub Apply(sheet As Sheet)

      ' Types not held here keep their current anchor on the sheet. Types the sheet has no anchor
      ' for are skipped.
      For Each type In _anchorPoints
        Dim anchor = sheet.TableAnchor(type.Key)
        If anchor Is Nothing Then Continue For

        ' Set the position x, y, and z coordinates to the anchor entry
        anchor.Position = type.Value

        ' Release the anchor position reference
        Marshal.ReleaseComObject(anchor)
      Next

    End Sub

  End Structure

End Namespace
