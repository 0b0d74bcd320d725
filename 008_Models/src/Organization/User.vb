' Holds a user account record as plain properties with no behavior: identity and employment link,
' contact and login fields, a validity window, default layout and view ids, and saved window
' position and size.
Namespace Organization
    Public Class User
        Public Property UserUID As Guid
        ''' <summary>
        ''' Nullable, so a user can exist without any employment.
        ''' </summary>
        Public Property EmploymentUID As Guid?
        Public Property Email As String
        Public Property FirstName As String
        Public Property IsActive As Boolean
        Public Property IsDeleted As Boolean
        Public Property IsSystemUser As Boolean
        Public Property LastName As String
        Public Property Nickname As String
        Public Property Password As String
        Public Property PasswordAlternative As String
        Public Property Shortname As String
        Public Property SMS As String
        Public Property TelefoneCompany As String
        Public Property TelefoneMobile As String
        Public Property Username As String
        Public Property Type As Integer
        Public Property ValidFrom As Date? 'nullable
        Public Property ValidTo As Date? 'nullable
        ''' <summary>
        ''' These ids are not nullable, so an unset default holds Guid.Empty, unlike
        ''' DefaultRibbonUIDOffice, which can be Nothing.
        ''' </summary>
        Public Property DefaultLayoutUIDCashbook As Guid
        Public Property DefaultLayoutUIDOffice As Guid
        Public Property DefaultLayoutUIDTerminal As Guid
        Public Property DefaultPlanningViewUID As Guid
        Public Property DefaultRibbonUIDOffice As Guid? 'nullable
        Public Property Height As Integer
        Public Property IsMaximized As Boolean
        Public Property Left As Integer
        Public Property Screen As Integer
        Public Property Top As Integer
        Public Property Width As Integer
    End Class
End Namespace
