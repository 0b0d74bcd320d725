Imports HumanResourcesEnums

Namespace Assignment
''' <summary>
''' One business, linked by Guid to a company and a region, with its color, names, sort position and
''' day-change time and type.
''' </summary>
Public Class Business

    Public Property BusinessUID As Guid

    Public Property Color As Integer

    Public Property CompanyUID As Guid

    Public Property RegionUID As Guid

    Public Property DayChangeTime As TimeSpan

    Public Property DayChangeType As Tageswechseltypen

    Public Property Name As String

    Public Property ShortName As String

    Public Property SortId As Integer

End Class
End Namespace
