' Carries one participant of an event as plain settable properties with no logic or checks: event
' and member keys, entry and exit data, personal details, type and link, business and department
' names, customer, state display values and creation and change fields. Unset Guid properties stay
' Guid.Empty and unset nullable ones stay Nothing.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Events
  Public Class EventMember

    Public Property EventUID As Guid
    Public Property EventMemberUID As Guid
    Public Property EmploymentCategory As HumanResourcesEnums.MitarbeiterKategorie
    Public Property EnterDate As Date?
    Public Property EnterCode As String
    Public Property EnterPräfix As String
    Public Property ExitDate As Date?
    Public Property FirstName As String
    Public Property Gender As HumanResourcesEnums.Geschlecht
    Public Property InvitedFrom As String
    Public Property LastName As String
    Public Property MemberFunction As String
    Public Property PlaceInfo As String
    Public Property TicketID As String
    Public Property VIPLevel As Integer

    Public Property Type As HumanResourcesEnums.EventTeilnehmerTyp
    Public Property LinkUID As Guid

    Public Property BusinessName As String
    Public Property DepartmentName As String

    Public Property CreatorUID As Guid
    Public Property CreatedAt As Date
    Public Property ChangedAt As Date?
    Public Property ChangedBy As Guid?

    Public Property CustomerId As Guid?
    Public Property CustomerName As String

    Public Property StateUID As Guid?
    ''' <summary>
    ''' StateColor, StateImage, StateName and StateSortId are stored separately from StateUID, and
    ''' nothing here keeps them in step with it.
    ''' </summary>
    Public Property StateColor As Integer
    Public Property StateImage As Byte()
    Public Property StateName As String
    Public Property StateSortId As Integer

  End Class
End Namespace
