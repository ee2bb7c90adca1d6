' Defines the exception types raised when opening or saving SolidWorks files. SolidWorksException
' is the common base. SolidWorksSaveException and SolidWorksOpenException build their messages
' from resource format strings, filling in the paths and, when given, appending the SolidWorks
' error and warning values after a single space. Each class keeps the protected serialization
' constructor so its instances can be rebuilt by the serialization infrastructure.
Imports System.Globalization
Imports System.Runtime.Serialization

Imports SolidWorks.Interop.swconst

''' <summary>
''' Exception opening or saving Solidworks files.
''' </summary>
<Serializable()>
Public Class SolidWorksException
    Inherits Exception

    Public Sub New()
        ' Without a message, the resource text is used in place of the framework's default
        ' exception message.
        Me.New(My.Resources.SolidWorksExceptionText)
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' Raised for failed saves; each overload taking an innerException builds the same message as the
''' matching overload without it.
''' </summary>
<Serializable()>
Public Class SolidWorksSaveException
    Inherits SolidWorksException

    Public Sub New()
        MyBase.New(My.Resources.ExceptionSaveBasicError)
    End Sub

    Public Sub New(savePath As String)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveTargetOnly, savePath))
    End Sub

    Public Sub New(savePath As String, innerException As Exception)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveTargetOnly, savePath), innerException)
    End Sub

    Public Sub New(savePath As String, saveError As swFileSaveError_e, saveWarning As swFileSaveWarning_e)
        ' The message is two formatted resource texts joined by one space: first the target path
        ' text, then the error text with the save error and warning enum values as its {0} and
        ' {1}.
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveTargetOnly, savePath) & " " & String.Format(
           CultureInfo.CurrentUICulture,
           My.Resources.ExceptionAddErrorWarn,
           saveError,
           saveWarning))
    End Sub

    Public Sub New(savePath As String, saveError As swFileSaveError_e, saveWarning As swFileSaveWarning_e, innerException As Exception)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveTargetOnly, savePath) & " " & String.Format(
           CultureInfo.CurrentUICulture,
           My.Resources.ExceptionAddErrorWarn,
           saveError,
           saveWarning),
          innerException)
    End Sub

    Public Sub New(originalPath As String, savePath As String)
        ' The format receives savePath as {0} and originalPath as {1}, the reverse of the
        ' parameter order, so in the resource text {0} is the target and {1} the source.
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveSourceTarget, savePath, originalPath))
    End Sub

    Public Sub New(originalPath As String, savePath As String, innerException As Exception)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveSourceTarget, savePath, originalPath), innerException)
    End Sub

    Public Sub New(originalPath As String, savePath As String, saveError As swFileSaveError_e, saveWarning As swFileSaveWarning_e)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveSourceTarget, savePath, originalPath) & " " & String.Format(
           CultureInfo.CurrentUICulture,
           My.Resources.ExceptionAddErrorWarn,
           saveError,
           saveWarning))
    End Sub

    Public Sub New(originalPath As String, savePath As String, saveError As swFileSaveError_e, saveWarning As swFileSaveWarning_e, innerException As Exception)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionSaveSourceTarget, savePath, originalPath) & " " & String.Format(
           CultureInfo.CurrentUICulture,
           My.Resources.ExceptionAddErrorWarn,
           saveError,
           saveWarning),
          innerException)
    End Sub

    ''' <summary>
    ''' Lets the serialization infrastructure rebuild the exception; it only passes through to the
    ''' base constructor.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' Raised for failed opens, using the same message scheme as the save exception but with a single
''' path and the load error and warning enums.
''' </summary>
<Serializable()>
Public Class SolidWorksOpenException
    Inherits SolidWorksException

    ''' <summary>
    ''' The parameterless form uses a fixed open-failure text that names no path.
    ''' </summary>
    Public Sub New()
        MyBase.New(My.Resources.ExceptionOpenBasicError)
    End Sub

    Public Sub New(openPath As String)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionOpenTarget, openPath))
    End Sub

    Public Sub New(openPath As String, innerException As Exception)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionOpenTarget, openPath), innerException)
    End Sub

    Public Sub New(openPath As String, openError As swFileLoadError_e, openWarning As swFileLoadWarning_e)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionOpenTarget, openPath) & " " & String.Format(
           CultureInfo.CurrentUICulture,
           My.Resources.ExceptionAddErrorWarn,
           openError,
           openWarning))
    End Sub

    Public Sub New(openPath As String, openError As swFileLoadError_e, openWarning As swFileLoadWarning_e, innerException As Exception)
        MyBase.New(String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionOpenTarget, openPath) & " " & String.Format(
           CultureInfo.CurrentUICulture,
           My.Resources.ExceptionAddErrorWarn,
           openError,
           openWarning),
          innerException)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
