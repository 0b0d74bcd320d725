' Holds one employee's personal, address, identity and contact data as plain settable properties
' with no behavior of its own; other code fills and reads them directly.
Imports HumanResourcesEnums

Namespace Employments
''' <summary>
''' Class describes the employee entity.
''' </summary>
Public Class Employee

  ''' <summary>
  ''' Guid key of the employee, which Employment records point back to through their own
  ''' EmployeeUID.
  ''' </summary>
  Public Property EmployeeUID As Guid
  Public Property AddressAddition As String
  ''' <summary>
  ''' Nullable, so Nothing means no birthday is recorded rather than a default date.
  ''' </summary>
  Public Property Birthday As Date?
  Public Property Birthname As String
  Public Property BirthnamePrefix As String
  Public Property BirthnameSuffix As String
  Public Property City As String
  Public Property CountryCode As String
  Public Property CountryOfBirth As String
  Public Property Email As String
  Public Property Email2 As String
    Public Property ExchangeDataWithLohnManager As Boolean
  Public Property FirstName As String
  Public Property Gender As Geschlecht
  ''' <summary>
  ''' Integer number kept apart from the Guid key, with its own string prefix held in
  ''' EmployeeIdPrefix.
  ''' </summary>
  Public Property EmployeeId As Integer
  Public Property EmployeeIdPrefix As String
  Public Property InsuranceNumber As String
  Public Property InsuranceNumberEU As String
  Public Property LastName As String

  Public Property NamePrefix As String
  Public Property NameSuffix As String
  Public Property Nickname As String
  Public Property OWAName As String
  Public Property OWAPassword As String
  Public Property PlaceOfBirth As String
  Public Property PostCode As String
  Public Property SendPlanToEmail As Boolean
  Public Property SendPlanToSMS As Boolean
  Public Property Shortname As String
  Public Property SMS As String
  Public Property Street As String
  Public Property Telefone As String
  Public Property Telefone2 As String
  Public Property Telefone3 As String
  Public Property Title As String
End Class
End Namespace
