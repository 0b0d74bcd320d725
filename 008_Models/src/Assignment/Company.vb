' Holds a company's identifiers, display data and client and tax numbers as plain auto-implemented
' properties, with no logic or validation.
Namespace Assignment
Public Class Company

    Public Property CompanyUID As Guid

    Public Property OrganizationUID As Guid

    Public Property ClientNumber As String

    Public Property Color As Integer

    Public Property Name As String

    Public Property Shortname As String

    Public Property SortId As Integer

    Public Property TaxConsultantNumber As String
End Class
End Namespace
