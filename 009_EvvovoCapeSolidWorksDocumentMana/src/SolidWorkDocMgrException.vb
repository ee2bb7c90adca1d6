' Exception types for Document Manager failures: a common base and separate open and save
' variants. Each variant can build its message by formatting a resource text with the file path
' and the Document Manager error value. The open variant is thrown elsewhere in this document when
' GetDocument returns Nothing. Each type also keeps the runtime's serialization constructor.
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' The Serializable attribute works with the protected (info, context) constructor so the runtime
''' can serialize these exceptions and rebuild them; each subclass repeats both.
''' </summary>
<Serializable()>
Public Class SolidWorkDocMgrException
    Inherits Exception

    Public Sub New()
        ' Without a message, the text comes from resources.
        MyBase.New(My.Resources.SolidWorksDocMgrExceptionText)
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    ''' <summary>
    ''' Called only by the runtime when rebuilding a serialized exception.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

<Serializable()>
Public Class SolidWorkDocMgrOpenException
    Inherits SolidWorkDocMgrException

    Public Sub New()
        ' The same resource text serves as the plain message here and as the format string in the
        ' path/error constructors below.
        MyBase.New(My.Resources.DocMgrOpenErrorMessageDet)
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal path As String, ByVal openError As SwDmDocumentOpenError)
        ' String.Format receives the path as argument 0 and the open error as argument 1; the enum
        ' is rendered through its ToString, so a defined value appears by its member name and an
        ' undefined one as its number.
        MyBase.New(String.Format(My.Resources.DocMgrOpenErrorMessageDet, path, openError))
    End Sub

    Public Sub New(ByVal path As String, ByVal openError As SwDmDocumentOpenError, ByVal innerException As Exception)
        MyBase.New(String.Format(My.Resources.DocMgrOpenErrorMessageDet, path, openError), innerException)
    End Sub
End Class

<Serializable()>
Public Class SolidWorkDocMgrSaveException
    Inherits SolidWorkDocMgrException

    Public Sub New()
        MyBase.New(My.Resources.DocMgrSaveErrorMessage)
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal path As String, ByVal saveError As SwDmDocumentSaveError)
        ' Mirrors the open variant, with the save error enum as argument 1.
        MyBase.New(String.Format(My.Resources.DocMgrSaveErrorMessage, path, saveError))
    End Sub

    Public Sub New(ByVal path As String, ByVal saveError As SwDmDocumentSaveError, ByVal innerException As Exception)
        MyBase.New(String.Format(My.Resources.DocMgrSaveErrorMessage, path, saveError), innerException)
    End Sub
End Class
