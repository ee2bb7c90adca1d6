' Common base for parts and assemblies, giving configuration, display-state, reference-plane and
' view helpers over the wrapped ModelDoc2. Most methods fetch a COM object such as the active
' configuration, read or change it, and release it before returning, so only plain values leave
' them. Features from GetPlane and configurations from AddConfiguration are left for the caller to
' release. Names ending in "_flexible" plus digits are hidden by EnumerateConfigNames and
' GetConfigurationNames, while HasConfiguration and GetAllDisplayStates still see them.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Public MustInherit Class SolidSolidDocument
    Inherits SolidDocument

    ''' <summary>
    ''' Matches names such as "Default_flexible2", but not "flexible2" (no underscore) or
    ''' "Default_flexible" (no digits).
    ''' </summary>
    Private Shared ReadOnly _flexibleConfigPattern As New Regex("_flexible\d+$")

    Protected Sub New(model As ModelDoc2, allowDispose As Boolean)
        MyBase.New(model, allowDispose)
    End Sub


    Public Function HasConfiguration(configurationName As String) As Boolean
        ' An empty string is rejected with the same ArgumentNullException as Nothing; the lookup
        ' also counts flexible configurations.
        If String.IsNullOrEmpty(configurationName) Then Throw New ArgumentNullException("configurationName")
        Return Array.IndexOf(CType(Model.GetConfigurationNames(), String()), configurationName) >= 0
    End Function

    ''' <summary>
    ''' Returns the names of all configurations in the document.
    ''' </summary>
    Public Function GetConfigurationNames() As String()
        Return EnumerateConfigNames().ToArray()
    End Function

    Public Function AddDisplayState(name As String) As Boolean
        Dim config As IConfiguration = Model.GetActiveConfiguration()
        Dim result As Boolean = config.CreateDisplayState(name)
        Marshal.ReleaseComObject(config)
        Return result
    End Function


    Public Function GetAllDisplayStates() As ICollection(Of String)
        ' The set merges duplicates, so a display state shared by several configurations appears
        ' once; flexible configurations are included too.
        Dim dispStates As New HashSet(Of String)

        For Each cfgname As String In CType(Model.GetConfigurationNames(), String())
            Dim config As IConfiguration = Model.IGetConfigurationByName(cfgname)
            Dim states As String() = CType(config.GetDisplayStates(), String())
            If states IsNot Nothing Then
                For Each state As String In states
                    dispStates.Add(state)
                Next
            End If
            Marshal.ReleaseComObject(config)
        Next

        Return dispStates
    End Function


    Public Function GetDisplayStates() As String()
        Dim config As IConfiguration = Model.GetActiveConfiguration()
        Dim states As String() = CType(config.GetDisplayStates(), String())
        Marshal.ReleaseComObject(config)
        Return states
    End Function


    Public Function GetDisplayStates(configuration As String) As String()
        Dim config As IConfiguration = Model.GetConfigurationByName(configuration)
        Dim states As String() = CType(config.GetDisplayStates(), String())
        Marshal.ReleaseComObject(config)
        Return states
    End Function


    ''' <summary>
    ''' Gets the name of the active configuration.
    ''' </summary>
    Public Function GetConfigurationName() As String
        Dim config As IConfiguration = Model.GetActiveConfiguration()
        Dim name As String = config.Name
        Marshal.ReleaseComObject(config)
        Return name
    End Function


    ''' <summary>
    ''' Creates a new configuration in the part.
    ''' </summary>
    Public Function AddConfiguration(configurationName As String) As IConfiguration
        ' Passes an empty comment and dontActivate = True, so the current configuration stays
        ' active.
        Return AddConfiguration(configurationName, String.Empty, True)
    End Function

    ''' <summary>
    ''' Creates a new configuration in the part.
    ''' </summary>
    Public Function AddConfiguration(configurationName As String, comment As String, dontActivate As Boolean) As IConfiguration
        ' An existing configuration with this name is returned as it is, so comment and
        ' dontActivate only matter when a new one is created.
        Dim cfg As IConfiguration = Model.GetConfigurationByName(configurationName)
        If cfg Is Nothing Then
            ' The name is also passed as the third argument. The options always include
            ' SuppressByDefault, plus DontActivate when requested.
            cfg = Model.AddConfiguration3(configurationName, comment, configurationName, CInt(swConfigurationOptions2_e.swConfigOption_SuppressByDefault) Or If(dontActivate, CInt(swConfigurationOptions2_e.swConfigOption_DontActivate), 0))
        End If

        Return cfg
    End Function


    ''' <summary>
    ''' Applies the display state with the given name to the active
    ''' <see cref="IConfiguration">configuration</see>.
    ''' </summary>
    ''' <param name="name">
    ''' The name of the display state to activate.
    ''' </param>
    Public Function ActivateDisplayState(name As String) As Boolean
        Dim config As IConfiguration = Model.GetActiveConfiguration()
        Dim result As Boolean = config.ApplyDisplayState(name)
        Marshal.ReleaseComObject(config)
        Return result
    End Function


    ''' <summary>
    ''' Activates a <see cref="IConfiguration">
    ''' configuration</see> with the given name.
    ''' </summary>
    ''' <param name="configurationName">
    ''' The name of the configuration to activate.
    ''' </param>
    Public Function ActivateConfiguration(configurationName As String) As Boolean
        Dim configMgr As ConfigurationManager = Model.ConfigurationManager
        Dim activeConfig As IConfiguration = configMgr.ActiveConfiguration
        Try
            ' A missing active configuration is treated as an error, not as a reason to try
            ' activation.
            If activeConfig Is Nothing Then
                Throw New InvalidOperationException(My.Resources.NoActiveConfiguration)
            ElseIf activeConfig.Name <> configurationName Then
                Return Model.ShowConfiguration2(configurationName)
            Else
                Return True
            End If

        Finally
            ' Runs on the return paths and the throw path alike, so both COM objects are always
            ' released.
            If activeConfig IsNot Nothing Then
                Marshal.ReleaseComObject(activeConfig)
            End If

            Marshal.ReleaseComObject(configMgr)
        End Try
    End Function

    Public Function GetPlane(whichPlane As StandardPlane) As Feature
        Dim firstFeature As Feature = Model.FirstFeature()
        Return GetPlane(firstFeature, whichPlane)
    End Function

    Public Function GetPlane(contextComponent As Component2, whichPlane As StandardPlane) As Feature
        Dim firstFeature As Feature = contextComponent.FirstFeature()
        Return GetPlane(firstFeature, whichPlane)
    End Function

    ''' <summary>
    ''' Counts RefPlane features in feature-tree order and returns the one whose count equals the
    ''' enum value; for example, a value of 2 returns the second plane found. The match is returned
    ''' unreleased, every skipped feature is released, and Nothing comes back if the tree ends
    ''' first.
    ''' </summary>
    Private Function GetPlane(firstFeature As Feature, whichPlane As StandardPlane) As Feature
        Dim planeCount As Integer = 0
        Dim featureIterator As Feature = firstFeature
        Dim nextFeature As Feature
        Do While featureIterator IsNot Nothing
            If featureIterator.GetTypeName2() = "RefPlane" Then
                planeCount += 1
                If planeCount = CInt(whichPlane) Then
                    Return featureIterator
                End If
            End If

            nextFeature = featureIterator.GetNextFeature()
            Marshal.ReleaseComObject(featureIterator)
            featureIterator = nextFeature
        Loop

        Return featureIterator
    End Function

    Public Sub ActivateView(viewType As swStandardViews_e)
        Model.ShowNamedView2(String.Empty, CInt(viewType))
    End Sub


    Public Sub ActivateView(viewName As String)
        ' This overload passes -1 as the view id with a name, while the other passes an empty name
        ' with a standard view id.
        Model.ShowNamedView2(viewName, -1)
    End Sub

    ''' <summary>
    ''' A lazy iterator: Model.GetConfigurationNames is called when enumeration starts, not when the
    ''' function is called. Each name is tested against _flexibleConfigPattern.
    ''' </summary>
    Public Iterator Function EnumerateConfigNames() As IEnumerable(Of String)
        Dim configNames As String() = CType(Model.GetConfigurationNames(), String())
        For Each configName As String In configNames
            If Not _flexibleConfigPattern.IsMatch(configName) Then
                Yield configName
            End If
        Next
    End Function

End Class
