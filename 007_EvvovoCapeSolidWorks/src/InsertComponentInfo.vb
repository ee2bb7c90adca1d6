''' <summary>
''' What <see cref="SolidAssembly.InsertComponents"/> inserts: a document file, its placement and
''' the coordinate system it is placed by.
''' </summary>
Public Class InsertComponentInfo

    ''' <param name="fileName">The part or assembly file.</param>
    ''' <param name="transform">16 values as in MathTransform.ArrayData, or Nothing for the origin.</param>
    ''' <param name="coordinateSystemName">A coordinate system of the assembly, or Nothing.</param>
    Public Sub New(fileName As String, transform As Double(), coordinateSystemName As String)
        If String.IsNullOrEmpty(fileName) Then Throw New ArgumentNullException(NameOf(fileName))
        Me.FileName = fileName
        Me.Transform = transform
        Me.CoordinateSystemName = coordinateSystemName
    End Sub

    Public ReadOnly Property FileName As String

    Public ReadOnly Property Transform As Double()

    Public ReadOnly Property CoordinateSystemName As String
End Class
