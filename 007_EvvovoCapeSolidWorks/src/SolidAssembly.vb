Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' Representation of a SolidWorks assembly document.
''' </summary>
Public Class SolidAssembly
    Inherits SolidSolidDocument

    Public Const Extension As String = ".sldasm"

    ''' <summary>
    ''' The transform that leaves a component where its own origin lies.
    ''' </summary>
    Private Shared ReadOnly _identityTransform As Double() = {1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0}

    Public Sub New(assembly As AssemblyDoc, allowDispose As Boolean)
        MyBase.New(DirectCast(assembly, ModelDoc2), allowDispose)
        _assembly = assembly
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses below subscribe to this AssemblyDoc, as SolidPart does.
    ''' </summary>
    Private WithEvents _assembly As AssemblyDoc

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property Assembly As AssemblyDoc
        Get
            Return _assembly
        End Get
    End Property

    Public Overrides ReadOnly Property ModelType As swDocumentTypes_e
        Get
            Return swDocumentTypes_e.swDocASSEMBLY
        End Get
    End Property

    Public Overrides Function GetFeatureByName(name As String) As IFeature
        Return Assembly.FeatureByName(name)
    End Function

    ''' <summary>
    ''' Inserts one component per entry, in one call, placed by the entry's transform (16 values as
    ''' in MathTransform.ArrayData; Nothing places it at the origin) and coordinate system.
    ''' </summary>
    ''' <returns>The inserted components, in the order of <paramref name="infos"/>.</returns>
    Public Function InsertComponents(infos As InsertComponentInfo()) As Component2()
        If infos Is Nothing Then Throw New ArgumentNullException(NameOf(infos))
        Dim names As New List(Of String)()
        Dim transforms As New List(Of Double)()
        Dim coordinateSystems As New List(Of String)()
        For Each info As InsertComponentInfo In infos
            names.Add(info.FileName)
            transforms.AddRange(If(info.Transform, _identityTransform))
            coordinateSystems.Add(If(info.CoordinateSystemName, String.Empty))
        Next
        Dim result As Object() = CType(Assembly.AddComponents3(names.ToArray(), transforms.ToArray(), coordinateSystems.ToArray()), Object())
        If result Is Nothing Then
            Throw New SolidWorksException(String.Format(Globalization.CultureInfo.CurrentCulture, "Failed to insert {0} components.", infos.Length))
        End If
        Return result.Cast(Of Component2)().ToArray()
    End Function
#Region "Events i.e. DocumentEvents_Event"

    Private Function _assembly_FileSaveAsNotify2(FileName As String) As Integer Handles _assembly.FileSaveAsNotify2
        Dim args As New Managed.Events.DocumentSavingEventArgs(FileName, True)
        OnFileSaving(args)

        ' As for parts, a path changed by a handler is handed to SolidWorks.
        If FileName <> args.Path Then
            Model.SetSaveAsFileName(args.Path)
            Return 1
        Else
            Return 0
        End If
    End Function

    Private Function _assembly_FileSaveNotify(FileName As String) As Integer Handles _assembly.FileSaveNotify
        OnFileSaving(New Managed.Events.DocumentSavingEventArgs(FileName, False))
        Return 0
    End Function

    Private Function _assembly_FileSavePostNotify(saveType As Integer, FileName As String) As Integer Handles _assembly.FileSavePostNotify
        OnFileSaved(New Managed.Events.DocumentSavedEventArgs(CType(saveType, swFileSaveTypes_e), FileName))
        Return 0
    End Function

#End Region

End Class
