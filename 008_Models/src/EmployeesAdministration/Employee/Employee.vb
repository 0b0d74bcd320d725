' Plain data holder for one employee record, with no behavior: every member is an auto-implemented
' property that other code reads and writes. Enum-typed fields take their types from the imported
' HumanResourcesEnums namespace. Guid fields hold keys of related records, not the records
' themselves.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employee

    Public Class Employee
        Public Property EmployeeUID As System.Guid
        Public Property SearchCodePrefix As String
        Public Property SearchCode As Integer
        Public Property FamilyName As String
        Public Property FirstName As String
        Public Property Nickname As String
        Public Property Acronym As String
        ''' <summary>
        ''' The Obsolete marks here and below carry no message and no error flag, so existing code
        ''' that reads or writes these properties keeps working, and they remain full get/set
        ''' properties.
        ''' </summary>
        <Obsolete()> Public Property Street As String
        <Obsolete()> Public Property Zip As String
        <Obsolete()> Public Property Town As String
        <Obsolete()> Public Property Telephone As String
        <Obsolete()> Public Property Telephone2 As String
        <Obsolete()> Public Property Telephone3 As String
        ''' <summary>
        ''' Nullable, so a missing birth date is held as Nothing instead of a default date.
        ''' </summary>
        Public Property DateOfBirth As Nullable(Of Date)
        Public Property Gender As Geschlecht

        Public Property NamePrefix As String
        Public Property NameAffix As String
        Public Property Title As String
        Public Property CountryIndicator As String
        Public Property AddressSupplement As String

        Public Property BirthName As String
        Public Property BirthNamePrefix As String
        Public Property BirthNameAffix As String
        Public Property Birthplace As String
        Public Property NativeCountryIndicator As String

        Public Property SocialSecurityNumber As String
        Public Property EuropeanSocialSecurityNumber As String
        Public Property TaxId As String
        Public Property IdentificationCardNumber As String

        ''' <summary>
        ''' Salutation and Gender are separate enum values, and nothing in this class keeps them
        ''' consistent.
        ''' </summary>
        Public Property Salutation As AnredeEnum

        Public Property LohnManagerExchange As Boolean

        <Obsolete()> Public Property SMS As String
        <Obsolete()> Public Property PlanSMS As Boolean
        <Obsolete()> Public Property Email As String
        <Obsolete()> Public Property PlanEmail As Boolean
        <Obsolete()> Public Property Email2 As String
        <Obsolete()> Public Property Facebook As String
        <Obsolete()> Public Property FacebookPosting As Boolean
        <Obsolete()> Public Property Google As String
        <Obsolete()> Public Property GooglePosting As Boolean
        <Obsolete()> Public Property OWAUser As String
        <Obsolete()> Public Property OWAPassword As String

        Public Property Note As String
        <Obsolete()> Public Property Hobbies As String
        <Obsolete()> Public Property Wishes As String
        <Obsolete()> Public Property CareerAims As String
        <Obsolete()> Public Property PrivateAims As String
        ''' <summary>
        ''' The three visibility keys are plain Guid and so always hold some value, unlike
        ''' DefaultAddress below, which can be Nothing.
        ''' </summary>
        Public Property VisibilityFirmUID As Guid
        Public Property VisibilityCompanyUID As Guid
        Public Property VisibilityDepartmentUID As Guid
        Public Property Storno As Boolean
        Public Property VoiceUID As Guid

        Public Property DefaultAddress As Guid?

    End Class


End Namespace
