''' <summary>
''' Installs the COM runtime stand-in before the tests of this assembly run, as the SolidWorks
''' stand-in does when it loads, and lets the tests pass the Document Manager's licence check.
''' </summary>
Public Class RuntimeFixture
    Public Sub New()
        Global.ComRuntime.ComRuntime.Install()
        Global.SolidWorks.Interop.swdocumentmgr.SwDMClassFactory.LicenseAccepted = True
    End Sub
End Class

<CollectionDefinition("Runtime")>
Public Class RuntimeCollection
    Implements ICollectionFixture(Of RuntimeFixture)
End Class
