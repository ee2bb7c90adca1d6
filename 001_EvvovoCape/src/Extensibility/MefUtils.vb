Imports System.ComponentModel.Composition
Imports System.ComponentModel.Composition.Hosting
Imports System.IO
Imports System.Reflection

Namespace Extensibility
''' <summary>
''' Composes MEF parts from the plug-in assemblies that lie beside this library.
''' </summary>
Public NotInheritable Class MefUtils

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Fills the imports of <paramref name="part"/> from the exports of the assemblies in this
    ''' library's folder.
    ''' </summary>
    Public Shared Sub ComposeParts(ByVal part As Object)
        If part Is Nothing Then Throw New ArgumentNullException("part")
        ' The container is kept alive with the parts it made, so they are not disposed under their user.
        Dim catalog As New DirectoryCatalog(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "*.dll")
        Dim container As New CompositionContainer(catalog)
        container.ComposeParts(part)
    End Sub
End Class
End Namespace
