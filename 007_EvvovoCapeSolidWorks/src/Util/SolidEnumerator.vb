Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks

Namespace Util
''' <summary>
''' Enumerates through the specified type of object of the specified document.
''' Start the enumeration with currently active object. End the enumeration with the currently active object.
''' </summary>
''' <typeparam name="T">Solid Document of the objects to be enumerated.</typeparam>
''' <typeparam name="U">Type of the objects. E.g. Configuration.</typeparam>
Public MustInherit Class SolidEnumerator(Of T As SolidDocument, U) : Implements IEnumerator(Of U)

    ''' <summary>
    ''' Set before GetObjectNames runs in the constructor, because overrides read it through
    ''' Document.
    ''' </summary>
    Private _document As T
    Private _originalActiveObjectName As String
    ''' <summary>
    ''' Filled once in the constructor, so objects added or removed later are not seen.
    ''' </summary>
    Private _objectNames() As String
    ''' <summary>
    ''' -1 together with no current object marks the state before the first MoveNext. Reset restores
    ''' this state.
    ''' </summary>
    Private _currentIndex As Integer = -1
    Private _currentObject As U
    Private _activateNextObject As Boolean
    Private _reactivateFirstObject As Boolean

    Protected MustOverride Function GetObjectNames() As String()
    Protected MustOverride Function GetObjectName(item As U) As String
    Protected MustOverride Function GetActiveObject() As U
    Protected MustOverride Function ActivateObject(objectName As String) As Boolean

    ''' <summary>
    ''' Gets the document whose objects are enumerated.
    ''' </summary>
    Public ReadOnly Property Document() As T
        Get
            Return Me._document
        End Get
    End Property

    ''' <summary>
    ''' Gets the names of the objects to enumerate.
    ''' </summary>
    Protected ReadOnly Property ObjectNames() As String()
        Get
            Return Me._objectNames
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the enumerator should activate each object when traversing between objects.
    ''' </summary>
    Public Overridable Property ActivateNextObject() As Boolean
        Get
            Return Me._activateNextObject
        End Get
        Set(value As Boolean)
            Me._activateNextObject = value
        End Set
    End Property

    ''' <summary>
    ''' Gets whether the enumerator should reactivate the first object when the enumeration is complete.
    ''' </summary>
    Public Overridable Property ReactivateFirstObject() As Boolean
        Get
            Return Me._reactivateFirstObject
        End Get
        Set(value As Boolean)
            Me._reactivateFirstObject = value
        End Set
    End Property

    Protected Sub New(document As T, activateObject As Boolean, reactivateFirstObject As Boolean)
        Me._document = document

        ' This overridden call runs before the derived constructor body. Overrides may therefore
        ' rely only on Document, which is set just above.
        Me._objectNames = Me.GetObjectNames()
        Me._activateNextObject = activateObject
        Me._reactivateFirstObject = reactivateFirstObject
    End Sub

    ''' <summary>
    ''' Gets the current object.
    ''' </summary>
    Public ReadOnly Property Current() As U Implements IEnumerator(Of U).Current
        Get
            Return Me._currentObject
        End Get
    End Property

    Private ReadOnly Property Current2() As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    Protected Overridable Sub LoadOriginalObjectState()
        ' Must run while the original object is still active, that is on the first MoveNext before
        ' anything else is activated.
        Me._originalActiveObjectName = Me.GetObjectName(Me._currentObject)
    End Sub

    Protected Overridable Function ReactivateOriginalObject() As Boolean
        Return Me.ActivateObject(Me._originalActiveObjectName)
    End Function

    ''' <summary>
    ''' Example: with names {"A", "B", "C"} and "B" active, this yields B, then A, then C, and then
    ''' reactivates B if both flags are set.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        ' On the first call this yields the object that is already active, without activating
        ' anything. It also records that object's name for the skip and restore below.
        If Me._currentIndex = -1 And Me._currentObject Is Nothing Then
            Me._currentObject = Me.GetActiveObject()
            Me.LoadOriginalObjectState()

            Return True
        ElseIf Me._currentIndex >= Me._objectNames.Length - 1 Then
            ' Reactivation happens only when objects were activated; otherwise the active object
            ' never changed.
            If Me._activateNextObject AndAlso Me._reactivateFirstObject Then ' Done, so reactivate configuration.
                If Not Me.ReactivateOriginalObject() Then
                    Throw New SolidWorksException("Failed to reactivate original configuration " & Me._originalActiveObjectName & ".")
                End If
            End If

            Return False
        Else
            Me._currentIndex += 1

            ' If the current configuration is already activated, than skip it.
            If Me._objectNames(Me._currentIndex) = Me._originalActiveObjectName Then ' Do not reactivate current.
                If Me._currentIndex >= Me._objectNames.Length - 1 Then ' Done, so reactivate configuration.
                    If Me._activateNextObject AndAlso Me._reactivateFirstObject Then
                        If Not Me.ActivateObject(Me._originalActiveObjectName) Then
                            Throw New SolidWorksException("Failed to reactivate original object " & Me._originalActiveObjectName & ".")
                        End If
                    End If

                    Return False
                Else
                    Me._currentIndex += 1
                End If
            End If

            If Me._currentObject IsNot Nothing Then
                ' The previous object is released before the next one is fetched. A caller must
                ' not use an earlier Current value after the following MoveNext.
                Marshal.ReleaseComObject(Me._currentObject)
            End If

            If Me._activateNextObject Then
                If Not Me.ActivateObject(Me._objectNames(Me._currentIndex)) Then
                    Throw New SolidWorksException("Failed to switch to " & Me._objectNames(Me._currentIndex))
                End If

                Me._currentObject = Me.GetActiveObject()
            Else
                ' Without activation, the object is fetched as a configuration by name and cast to
                ' U. This suits only configuration enumerators.
                Me._currentObject = DirectCast(CType(Me._document.Model, IModelDoc2).GetConfigurationByName(Me._objectNames(Me._currentIndex)), U)
            End If

            Return Me._currentObject IsNot Nothing
        End If
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Me._currentIndex = -1

        If Me._currentObject IsNot Nothing Then
            Marshal.ReleaseComObject(Me._currentObject)
            Me._currentObject = Nothing
        End If
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            ' Released whether or not disposing is set. _disposedValue keeps a second Dispose from
            ' releasing it again.
            If Me._currentObject IsNot Nothing Then
                Marshal.ReleaseComObject(Me._currentObject)
            End If

            Me._disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
