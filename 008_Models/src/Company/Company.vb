Imports HumanResourcesEnums

Namespace Company
    ''' <summary>
    ''' Plain data holder made only of auto-implemented properties with no validation, so any value
    ''' is stored as given, including Nothing for strings and Guid.Empty for the identifiers.
    ''' </summary>
    Public Class Company
        Public Property CompanyUID As Guid
        Public Property OrganisationUID As Guid
        Public Property Description As String
        Public Property Acronym As String
        Public Property CompanyName As String
        Public Property Supplement As String
        Public Property Street As String
        Public Property ZIP As String
        Public Property Town As String
        ''' <summary>
        ''' State is typed with BundeslandEnum from the imported HumanResourcesEnums namespace and
        ''' defaults to that enum's zero value until set.
        ''' </summary>
        Public Property State As BundeslandEnum
        Public Property SortId As Integer
        Public Property Color As Integer
        Public Property Web As String
        Public Property Email As String
        ''' <summary>
        ''' These numbers are kept as strings, so leading zeros and non-digit characters survive
        ''' unchanged.
        ''' </summary>
        Public Property CompanyNumber As String
        Public Property TaxNumber As String
        Public Property ConsultantNumber As String
        Public Property ClientNumber As String
        Public Property CostUnitNumber As String
        Public Property LohnManager As String
        ''' <summary>
        ''' Storno is False unless set.
        ''' </summary>
        Public Property Storno As Boolean

        ''' <summary>
        ''' Holiday entitlement settings. Thresholds for degree and ages are Integer, while the
        ''' added days are Double, so fractional days are possible.
        ''' </summary>
        Public Property HolidayBaseWeekdaysCount As Integer
        Public Property HolidayBaseAnualHolidays As Integer
        Public Property AdditionalHolidaysDegreeOfDisabilityDegree As Integer
        Public Property AdditionalHolidaysDegreeOfDisabilityDays As Double
        ''' <summary>
        ''' Each age threshold has its own days value, and nothing here orders Age1 relative to
        ''' Age2.
        ''' </summary>
        Public Property AdditionalHolidaysAge1 As Integer
        Public Property AdditionalHolidaysAge1Days As Double
        Public Property AdditionalHolidaysAge2 As Integer
        Public Property AdditionalHolidaysAge2Days As Double

    End Class
End Namespace
