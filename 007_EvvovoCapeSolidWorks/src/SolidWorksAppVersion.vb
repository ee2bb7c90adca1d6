''' <summary>
''' Describes one SolidWorks application release by display title, SolidWorksVersion value and class
''' version number, with shared values for an unknown release and for 2014 and 2018. Equality,
''' hashing and the = and &lt;&gt; operators look only at Version, so two values with different
''' titles or class versions but the same Version compare equal and hash alike. Equals(Object)
''' returns False for anything that is not this structure, and ToString returns the title.
''' </summary>
Public Structure SolidWorksAppVersion
    Implements IEquatable(Of SolidWorksAppVersion)

    Public ReadOnly Title As String
    Public ReadOnly Version As SolidWorksVersion
    Public ReadOnly ClassVersion As Integer
    Public Shared ReadOnly None As New SolidWorksAppVersion("Unknown", SolidWorksVersion.Unknown, 0)
    Public Shared ReadOnly SolidWorks2014 As New SolidWorksAppVersion("SolidWorks 2014", SolidWorksVersion.SolidWorks2014, 21)
    Public Shared ReadOnly SolidWorks2018 As New SolidWorksAppVersion("SolidWorks 2018", SolidWorksVersion.SolidWorks2018, 26)

    Public Sub New(title As String, version As SolidWorksVersion, classVersion As Integer)
        Me.Title = title
        Me.Version = version
        Me.ClassVersion = classVersion
    End Sub


    Public Overrides Function ToString() As String
        Return Title
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If Not TypeOf obj Is SolidWorksAppVersion Then Return False
        Return Equals(CType(obj, SolidWorksAppVersion))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Version.GetHashCode()
    End Function


    Public Overloads Function Equals(other As SolidWorksAppVersion) As Boolean Implements IEquatable(Of SolidWorksAppVersion).Equals
        Return Version = other.Version
    End Function

    Public Shared Operator =(versionA As SolidWorksAppVersion, versionB As SolidWorksAppVersion) As Boolean
        Return versionA.Equals(versionB)
    End Operator

    Public Shared Operator <>(versionA As SolidWorksAppVersion, versionB As SolidWorksAppVersion) As Boolean
        Return Not versionA.Equals(versionB)
    End Operator

End Structure
