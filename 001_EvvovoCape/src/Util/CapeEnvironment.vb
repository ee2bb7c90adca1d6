Imports System.IO

Namespace Util
''' <summary>
''' Folders of the CAPE environment on this machine.
''' </summary>
Public NotInheritable Class CapeEnvironment

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The CAPE temp folder (CAPE below the user's temp folder); it may not exist yet.
    ''' </summary>
    Public Shared Function GetTempPath() As String
        Return Path.Combine(Path.GetTempPath(), "CAPE")
    End Function
End Class
End Namespace
