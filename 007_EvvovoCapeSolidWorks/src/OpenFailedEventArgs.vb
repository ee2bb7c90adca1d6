Imports System.ComponentModel
Imports SolidWorks.Interop.swconst

''' <summary>
''' Data of <see cref="SolidApplication.OpenFailed"/>: which file could not be opened and why. A
''' handler that sets Handled suppresses the exception.
''' </summary>
Public Class OpenFailedEventArgs
    Inherits HandledEventArgs

    Public Sub New(path As String, options As swOpenDocOptions_e, [error] As swFileLoadError_e, warning As swFileLoadWarning_e)
        Me.Path = path
        Me.Options = options
        Me.Error = [error]
        Me.Warning = warning
    End Sub

    Public ReadOnly Property Path As String

    Public ReadOnly Property Options As swOpenDocOptions_e

    Public ReadOnly Property [Error] As swFileLoadError_e

    Public ReadOnly Property Warning As swFileLoadWarning_e
End Class
