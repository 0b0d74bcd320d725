' Plain data containers for a user: identity and login data, default layout, ribbon and planning
' choices, window placement, options, a role, and the business and department pairs the user is
' entitled to. None of the types holds logic. UserRights groups the visible companies, businesses
' and departments, and each of these carries the same id, name, short name, sort and color fields.
Namespace Users

    Public Class UserRights

        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so callers can enumerate it without a null
        ''' check until a real sequence is assigned. The two lists below behave the same way.
        ''' </summary>
        Property Companies As IEnumerable(Of Company) = {}
        Property Businesses As IEnumerable(Of Business) = {}
        Property Departments As IEnumerable(Of Department) = {}

        Class Business
            Property BusinessId As Guid
            Property Name As String
            Property Shortname As String
            Property SortId As Integer
            Property Color As Integer
        End Class

        Class Department
            Property DepartmentId As Guid
            Property Name As String
            Property Shortname As String
            Property SortId As Integer
            Property Color As Integer
        End Class

        Class Company
            Property CompanyId As Guid
            Property Name As String
            Property Shortname As String
            Property SortId As Integer
            Property Color As Integer
        End Class

    End Class

    Public Class ListUser
        Property UserId As Guid
        Property IsSystemUser As Boolean
        Property LoginName As String
        Property Password As String

    End Class

    ''' <summary>
    ''' Window placement of a user, given by size, offsets, screen index and maximized state. Every
    ''' field defaults to zero or False.
    ''' </summary>
    Public Class ScreenOptions

        Property Height As Integer
        Property IsMaximized As Boolean
        Property MarginLeft As Integer
        Property MarginTop As Integer
        Property Screen As Integer
        Property Width As Integer

    End Class

    ''' <summary>
    ''' A value type, so an element read from User.Rights is a copy, and an unset id is Guid.Empty
    ''' rather than Nothing.
    ''' </summary>
    Public Structure UserRightAssignment

        Public Property BusinessId As Guid
        Public Property DepartmentId As Guid

    End Structure

    Public Class User

        Property UserUID As Guid
        Property DefaultOfficeLayoutUID As Guid
        Property DefaultPlanningViewUID As Guid
        ''' <summary>
        ''' Nullable, unlike the other default ids, so a missing ribbon is Nothing while a missing
        ''' layout or view id is Guid.Empty.
        ''' </summary>
        Property DefaultRibbonUID As Guid?

        Property EmploymentUID As Guid?
        Property FirstName As String
        Property LastName As String
        Property LoginName As String
        Property Nickname As String
        Property Password As String
        Property PasswordAlternative As String

        Property ScreenOptions As ScreenOptions

        Property VisibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel

        ''' <summary>
        ''' Not initialized, so it is Nothing until assigned. The same applies to Options, Rights,
        ''' Role and the other reference properties here.
        ''' </summary>
        Property CustomizationObjects As Dictionary(Of Integer, Boolean)

        Property DefaultLayout As String
        Property RibbonSettings As Common.RibbonSet

        ''' <summary>
        ''' Aufgeteilte Userrechte
        ''' </summary>
        Property Options As UserOptions

        ''' <summary>
        ''' Summary aller Rechte in der Berechtigungsauswertung
        ''' </summary>
        Property Rights As IList(Of UserRightAssignment)

        ''' <summary>
        ''' Summary aller Rollen, dieser Benutzer in dieser berechtigungsauswertung hat
        ''' </summary>
        Property Role As UserRole

    End Class

    Public Class UserOptions

        Property OptionUID As Guid
        Property UserUID As Guid

        ''' <summary>
        ''' Vorgabe eines Benutzers, welches aktuelle Bestellprojekt für Bestellungen genutzt werden soll
        ''' </summary>
        Property DefaultMemoProject As Guid?
        Property DefaultPlanState As HumanResourcesEnums.PlanStatus

    End Class


    Public Class UserRole

        Property UserRoleUID As Guid
        Property RoleUID As Guid
        Property RoleName As String
        Property Type As HumanResourcesEnums.Benutzerrollen

    End Class

End Namespace
