' Base for classes that subscribe to an application's events. The constructor stores the
' application and calls AttachEvents right away, and DettachEvents runs when the application
' raises Disposing.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Namespace Managed.Events
    Public MustInherit Class SWEventListener

        Private WithEvents _swApp As ISWApplication

        Protected ReadOnly Property Application() As ISWApplication
            Get
                Return _swApp
            End Get
        End Property

        Protected Sub New(app As ISWApplication)
            _swApp = app
            ' This runs inside the base constructor, before a subclass's field initializers and
            ' constructor body, so AttachEvents must not rely on them.
            AttachEvents()
        End Sub

        Protected MustOverride Sub AttachEvents()
        Protected MustOverride Sub DettachEvents()

        Private Sub AppDisposingHandler(sender As Object, e As EventArgs) Handles _swApp.Disposing
            DettachEvents()
        End Sub
    End Class
End Namespace
