' Declares read-only contracts for people and divisions, and for a provider that fetches them by
' id or name or enumerates them. Each of the three interfaces carries the Obsolete attribute, so
' any code using them gets a compiler warning.
Namespace Data
<Obsolete("Use Evvovo.Cape.Organization instead.")>
Public Interface IPerson
    Inherits IFormattable

    ReadOnly Property Id As Integer
    ReadOnly Property UserName As String
    ReadOnly Property LastName As String
    ReadOnly Property FirstName As String
    ReadOnly Property CallSign As String
    ReadOnly Property Division As String
    ReadOnly Property Email As String
    ReadOnly Property PhoneNumberInternal As String
    ReadOnly Property Active As Boolean

    ''' <summary>
    ''' These two forms sit beside the two-argument ToString inherited from IFormattable, so an
    ''' implementer supplies all three.
    ''' </summary>
    Overloads Function ToString() As String
    Overloads Function ToString(format As String) As String

End Interface

<Obsolete("Use Evvovo.Cape.Organization instead.")>
Public Interface IDivision

    ReadOnly Property Id As Integer
    ReadOnly Property Name As String
    ReadOnly Property Company As String
    ReadOnly Property Description As String
    ReadOnly Property Active As Boolean

End Interface

''' <summary>
''' A common interface for personnel and organizational structure data such as people, companies and divisions providers.
''' </summary>
<Obsolete("Use Evvovo.Cape.Organization instead.")>
Public Interface IOrganizationProvider

    Overloads Function GetPerson() As IPerson
    Overloads Function GetPerson(id As Integer) As IPerson
    Overloads Function GetPerson(userName As String) As IPerson
    ''' <summary>
    ''' Unlike EnumerateDivisions, this takes a company filter.
    ''' </summary>
    Overloads Function EnumeratePersons(company As String) As IEnumerable(Of IPerson)

    Overloads Function GetDivision(id As Integer) As IDivision
    Overloads Function GetDivision(name As String) As IDivision
    Overloads Function EnumerateDivisions() As IEnumerable(Of IDivision)

End Interface
End Namespace
