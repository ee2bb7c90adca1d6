' Enumerates a drawing's sheets through SolidEnumerator, always activating each one so that the
' current sheet can be read with GetCurrentSheet. Sheet names are fetched once, when the base is
' constructed. SheetNumber maps a name to its 1-based position in that list.
Imports SolidWorks.Interop.sldworks

Namespace Util
Public Class SolidSheetEnumerator : Inherits SolidEnumerator(Of SolidDrawing, Sheet)

    ''' <summary>
    ''' Gets the number of the current sheet, or -1 if there is no current sheet.
    ''' </summary>
    Public ReadOnly Property SheetNumber() As Integer
        Get
            If Me.Current IsNot Nothing Then
                Return Me.SheetNumber(DirectCast(Me.Current, ISheet).GetName())
            End If

            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of the sheet with the specified name, or 0 if the sheet cannot be found.
    ''' </summary>
    Public ReadOnly Property SheetNumber(sheetName As String) As Integer
        Get
            ' Array.IndexOf gives -1 for an unknown name, so the result is 0; for names A and B,
            ' looking up B gives 1 + 1 = 2.
            Return Array.IndexOf(Me.ObjectNames, sheetName) + 1
        End Get
    End Property

    Public Sub New(document As SolidDrawing, reactivateFirstSheet As Boolean)
        ' Activation is forced on here, and the ActivateNextObject override below keeps it that
        ' way.
        MyBase.New(document, True, reactivateFirstSheet)
    End Sub

    Public Overrides Property ActivateNextObject() As Boolean
        Get
            Return MyBase.ActivateNextObject
        End Get
        Set(value As Boolean)
            ' With False, the base's MoveNext would look sheets up by configuration name, so that
            ' value is refused.
            If Not value Then
                Throw New NotSupportedException("Cannot traverse Sheets without activating them.")
            End If

            MyBase.ActivateNextObject = value
        End Set
    End Property

    Protected Overrides Function ActivateObject(objectName As String) As Boolean
        Return DirectCast(Me.Document.Drawing, IDrawingDoc).ActivateSheet(objectName)
    End Function

    Protected Overrides Function GetActiveObject() As Sheet
        Return DirectCast(Me.Document.Drawing, IDrawingDoc).GetCurrentSheet()
    End Function

    Protected Overrides Function GetObjectNames() As String()
        Return Me.Document.GetSheetNames()
    End Function

    Protected Overrides Function GetObjectName(item As Sheet) As String
        Return DirectCast(item, ISheet).GetName()
    End Function

End Class
End Namespace
