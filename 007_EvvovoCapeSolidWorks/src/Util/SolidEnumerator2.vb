Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks

Namespace Util
''' <summary>
''' Enumerates through the specified type of object of the specified document.
''' Start the enumeration with currently active object. End the enumeration with the currently active object.
''' </summary>
''' <typeparam name="T">Solid Document of the objects to be enumerated.</typeparam>
''' <typeparam name="U">Type of the objects. E.g. Configuration.</typeparam>
Public MustInherit Class SolidEnumerator2(Of T As SolidDocument, U) : Implements IEnumerator(Of U)

    Private _document As T
    Private _originalActiveObjectName As String

    Private _objectNames As IEnumerator(Of String)
    Private _firstObjectPassed As Boolean

    Private _currentObject As U
    Private _activateNextObject As Boolean
    Private _reactivateFirstObject As Boolean

    Protected MustOverride Function GetObjectNames() As IEnumerable(Of String)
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

    Protected ReadOnly Property OriginalActiveObjectName() As String
        Get
            Return Me._originalActiveObjectName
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
        Me._objectNames = Me.GetObjectNames().GetEnumerator()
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
        Me._originalActiveObjectName = Me.GetObjectName(Me._currentObject)
    End Sub

    Protected Overridable Function ReactivateOriginalObject() As Boolean
        Return Me.ActivateObject(Me._originalActiveObjectName)
    End Function

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If Not Me._firstObjectPassed Then
            Me._currentObject = Me.GetActiveObject()
            Me.LoadOriginalObjectState()
            Me._firstObjectPassed = True

            Return True
        ElseIf Not Me._objectNames.MoveNext() Then ' No more objects.
            If Me._activateNextObject AndAlso Me._reactivateFirstObject Then ' Done, so reactivate configuration.
                If Not Me.ReactivateOriginalObject() Then
                    Throw New SolidWorksException("Failed to reactivate original configuration " & Me._originalActiveObjectName & ".")
                End If
            End If

            Return False
        ElseIf Me._objectNames.Current = Me._originalActiveObjectName Then ' Do not reactivate current.
            If Not Me._objectNames.MoveNext Then ' Done, so reactivate configuration.
                If Me._activateNextObject AndAlso Me._reactivateFirstObject Then
                    If Not Me.ActivateObject(Me._originalActiveObjectName) Then
                        Throw New SolidWorksException("Failed to reactivate original object " & Me._originalActiveObjectName & ".")
                    End If
                End If

                Return False
            End If
        End If

        If Me._currentObject IsNot Nothing Then
            Marshal.ReleaseComObject(Me._currentObject)
        End If

        If Me._activateNextObject Then
            If Not Me.ActivateObject(Me._objectNames.Current) Then
                Throw New SolidWorksException("Failed to switch to " & Me._objectNames.Current)
            End If

            Me._currentObject = Me.GetActiveObject()
        Else
            Me._currentObject = DirectCast(CType(Me._document.Model, IModelDoc2).GetConfigurationByName(Me._objectNames.Current), U)
        End If

        Return Me._currentObject IsNot Nothing
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Me._objectNames.Reset()
        Me._firstObjectPassed = False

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
            If disposing Then
                Me._objectNames.Dispose()
            End If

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
