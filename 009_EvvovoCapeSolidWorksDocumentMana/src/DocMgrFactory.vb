Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' Creates the Document Manager application with the licence key of this library's settings.
''' </summary>
Friend NotInheritable Class DocMgrFactory

    Private Sub New()
    End Sub

    Public Shared Function Create() As ISwDMApplication
        Return New SwDMClassFactory().GetApplication(My.Settings.DocumentManagerLicenseKey)
    End Function
End Class
