' Two flat data classes made only of auto-implemented properties. FamilyMember describes one
' relative and carries an EmployeeUID of the same Guid type as the Employee key.
' FamilyMemberProperty holds one value tied to a family member through its FamilyMemberUID.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employee

    Public Class FamilyMember
        Public Property FamilyMemberUID As Guid
        Public Property EmployeeUID As Guid
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Nickname As String
        Public Property Profession As String
        Public Property Note As String
        Public Property Telefone1 As String
        Public Property Telefone2 As String
        Public Property Email As String
        Public Property NotificationLevel As FamilienBenachrichtigungslevel
        Public Property Birthday As Nullable(Of Date)
        ''' <summary>
        ''' Age is stored beside Birthday and is not computed from it here, so either can be set
        ''' without the other.
        ''' </summary>
        Public Property Age As Nullable(Of Integer)

        ''' <summary>
        ''' Type and state each carry an optional key together with a name and raw icon bytes in the
        ''' same object.
        ''' </summary>
        Public Property TypeUID As Guid?
        Public Property TypeName As String
        Public Property TypeIcon As Byte()

        Public Property StateUID As Guid?
        Public Property StateName As String
        Public Property StateIcon As Byte()

    End Class

    Public Class FamilyMemberProperty
        Public Property FamilyMemberPropertyUID As Guid
        Public Property FamilyMemberUID As Guid
        Public Property Note As String
        Public Property Value As String
        ''' <summary>
        ''' The property's definition, category and group sit as flat fields next to the value
        ''' rather than as nested objects.
        ''' </summary>
        Public Property PropertyUID As Guid
        Public Property PropertyName As String
        Public Property PropertyShortName As String
        Public Property PropertySortId As Integer
        Public Property PropertyColor As Integer
        Public Property PropertyIcon As Byte()
        Public Property PropertyCategoryUID As Guid
        Public Property PropertyCategoryName As String

        Public Property PropertyGroupUID As Guid
        Public Property PropertyGroupName As String
    End Class

End Namespace
