''' <summary>
''' Installs the COM runtime stand-in before the tests of this assembly run, as the SolidWorks
''' stand-in does when it loads.
''' </summary>
Public Class RuntimeFixture
    Public Sub New()
        Global.ComRuntime.ComRuntime.Install()
    End Sub
End Class

<CollectionDefinition("Runtime")>
Public Class RuntimeCollection
    Implements ICollectionFixture(Of RuntimeFixture)
End Class
