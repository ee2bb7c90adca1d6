' Pairs a machining component with an optional edge and an optional transform, so the machining
' can be applied later or used as a key. Equality and hashing cover all three parts. The transform
' is compared and hashed by its values through BxfMathUtils rather than by COM reference, and
' Dispose releases the transform.
Imports System.Runtime.InteropServices
Imports System.Text
Imports SolidWorks.Interop.sldworks
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Interop

Namespace Util.Machinings
    Friend Structure MachiningItem(Of U As IMachiningComponent)
        Implements IDisposable, IEquatable(Of MachiningItem(Of U))

        ''' <summary>
        ''' Wraps the transform so that ObjectUtils.GetHashCode receives a value whose hash comes
        ''' from BxfMathUtils rather than from the COM object's reference.
        ''' </summary>
        Private Structure TransformWrapper
            Public ReadOnly Transform As IMathTransform
            Public Sub New(transform As IMathTransform)
                Me.Transform = transform
            End Sub

            Public Overrides Function GetHashCode() As Integer
                Return BxfMathUtils.GetHashCode(Me.Transform)
            End Function
        End Structure


        Public ReadOnly Item As U
        Public ReadOnly Edge As BxfEdge?
        Public ReadOnly Transform As IMathTransform

        ''' <summary>
        ''' Only the item is required; edge and transform may be Nothing.
        ''' </summary>
        Public Sub New(item As U, edge As BxfEdge?, transform As IMathTransform)
            If item Is Nothing Then
                Throw New ArgumentNullException(NameOf(item))
            End If
            Me.Item = item
            Me.Transform = transform
            Me.Edge = edge
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Me.Transform IsNot Nothing Then
                Marshal.ReleaseComObject(Me.Transform)
            End If
        End Sub

        Public Overrides Function GetHashCode() As Integer
            Return ObjectUtils.GetHashCode(
                Me.Item,
                Me.Edge,
                New TransformWrapper(Me.Transform))
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj IsNot MachiningItem(Of U) Then
                Return False
            End If
            Return Equals(DirectCast(obj, MachiningItem(Of U)))
        End Function

        ''' <summary>
        ''' Edges match only if both are absent or both are present and equal, so an item with an
        ''' edge never equals the same item without one; transforms are then compared with
        ''' BxfMathUtils.TransformEquals.
        ''' </summary>
        Public Overloads Function Equals(other As MachiningItem(Of U)) As Boolean _
            Implements IEquatable(Of MachiningItem(Of U)).Equals
            If Not Me.Item.Equals(other.Item) Then
                Return False
            End If
            If Me.Edge IsNot Nothing Then
                If other.Edge IsNot Nothing Then
                    If Not Me.Edge.Value.Equals(other.Edge.Value) Then
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                If other.Edge IsNot Nothing Then
                    Return False
                End If
            End If
            If Not BxfMathUtils.TransformEquals(Me.Transform, other.Transform) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Produces text such as item@edge (a,b,c), leaving out the edge part and the bracketed
        ''' transform values when they are absent.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb = New StringBuilder(Me.Item.ToString())
            If Me.Edge IsNot Nothing Then
                sb.Append("@").Append(Me.Edge.Value)
            End If
            If Me.Transform IsNot Nothing Then
                sb.Append(" (")
                sb.Append(String.Join(",", CType(Me.Transform.ArrayData, IEnumerable(Of Double))))
                sb.Append(")")
            End If
            Return sb.ToString()
        End Function

    End Structure
End Namespace
