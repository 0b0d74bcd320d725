' Plain data holder for a property definition with no behavior of its own. It carries the
' definition's classification, its category and group as both Guid and name, display details, its
' company and department, and status flags.
Imports HumanResourcesEnums

Namespace Common
Public Class [Property]

    Property PropertyUID As Guid

    Property Type As PropertyTyp

    Property Scope As PropertyScope

    Property Name As String

    Property Acronym As String

    Property PropertyCategoryUID As Guid

    Property PropertyCategory As String

    Property PropertyGroupUID As Guid

    Property PropertyGroup As String

    Property SortId As Integer

    Property Color As Integer

    Property Icon As Byte()

    Property Remark As String

    Property CompanyUID As Guid

    Property DepartmentUID As Guid

    Property Active As Boolean

    Property ValueType As PropertyWertTyp

    Property Storno As Boolean

    Property SpeechUID As Guid?

End Class
End Namespace
