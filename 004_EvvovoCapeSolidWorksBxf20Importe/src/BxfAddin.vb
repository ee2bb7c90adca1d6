Imports System.Reflection
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Integration.Published
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

''' <summary>
''' The add-in's start: SolidWorks creates it and calls ConnectToSW when it loads the add-in. The
''' CallbackMethod methods of BxfApplication that take only the application become menu items,
''' the one that also takes a file name handles File>Open for *.bxf.
''' </summary>
Public Class BxfAddin
    Implements ISwAddin

    Private Const MenuPosition As Integer = -1
    Private Const FileExtension As String = "bxf"

    Private _swApp As SolidApplication
    Private _cookie As Integer
    Private ReadOnly _commands As New Dictionary(Of String, MethodInfo)
    Private ReadOnly _menuItems As New List(Of Tuple(Of Integer, String, String))
    Private _fileOpen As MethodInfo

    Public Function ConnectToSW(thisSW As Object, cookie As Integer) As Boolean Implements ISwAddin.ConnectToSW
        _swApp = New SolidApplication(DirectCast(thisSW, SldWorks), False)
        _cookie = cookie
        Dim swApp = _swApp.SldWorks
        swApp.SetAddinCallbackInfo2(0, Me, cookie)
        For Each method In GetType(BxfApplication).GetMethods(BindingFlags.Public Or BindingFlags.Static)
            Dim callback = method.GetCustomAttribute(Of CallbackMethodAttribute)()
            If callback Is Nothing Then Continue For
            If method.GetParameters().Length = 1 Then
                _commands(method.Name) = method
                Dim item = My.Resources.ResourceManager.GetString("Menu" & method.Name) & "@&Tools"
                Dim callbackName = "OnCommand(" & method.Name & ")"
                For Each docType In GetDocumentTypes(callback.AllowedDocumentTypes)
                    swApp.AddMenuItem4(docType, cookie, item, MenuPosition, callbackName, "", "", "")
                    _menuItems.Add(Tuple.Create(docType, item, callbackName))
                Next
            Else
                _fileOpen = method
                swApp.AddFileOpenItem3(cookie, "OnFileOpen", FileOpenDescription, FileExtension, "", "")
            End If
        Next
        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements ISwAddin.DisconnectFromSW
        For Each item In _menuItems
            _swApp.SldWorks.RemoveMenu(item.Item1, item.Item2, item.Item3)
        Next
        _menuItems.Clear()
        If _fileOpen IsNot Nothing Then _swApp.SldWorks.RemoveFileOpenItem2(_cookie, "OnFileOpen", FileOpenDescription, FileExtension)
        _swApp.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' SolidWorks calls this for the menu item of the given method.
    ''' </summary>
    Public Sub OnCommand(methodName As String)
        Run(_commands(methodName), _swApp)
    End Sub

    ''' <summary>
    ''' SolidWorks calls this when the user opens a *.bxf file through File>Open.
    ''' </summary>
    Public Sub OnFileOpen(fileName As String)
        Run(_fileOpen, _swApp, fileName)
    End Sub

    Private Shared Sub Run(method As MethodInfo, ParamArray arguments As Object())
        Dim name = method.GetCustomAttribute(Of CallbackMethodAttribute)().LoggingApplicationName
        If name IsNot Nothing Then CapeLog.LogApplicationStarted(name)
        method.Invoke(Nothing, arguments)
    End Sub

    ''' <summary>
    ''' The first entry of the file dialog's filter, e.g. "BXF files (*.bxf)".
    ''' </summary>
    Private Shared ReadOnly Property FileOpenDescription As String
        Get
            Return My.Resources.BxfSelectFileDialogFilter.Split("|"c)(0)
        End Get
    End Property

    Private Shared Iterator Function GetDocumentTypes(allowed As EnabledDocumentTypes) As IEnumerable(Of Integer)
        If allowed.HasFlag(EnabledDocumentTypes.NoDocument) Then Yield swDocumentTypes_e.swDocNONE
        If allowed.HasFlag(EnabledDocumentTypes.Part) Then Yield swDocumentTypes_e.swDocPART
        If allowed.HasFlag(EnabledDocumentTypes.Assembly) Then Yield swDocumentTypes_e.swDocASSEMBLY
        If allowed.HasFlag(EnabledDocumentTypes.Drawing) Then Yield swDocumentTypes_e.swDocDRAWING
    End Function
End Class
