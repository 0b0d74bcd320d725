' Holds one person's contact and address details as plain settable properties with no logic, keyed
' by ForeignMemberUID.
Option Strict On
Option Explicit On
Option Infer Off


Namespace Events
  Public Class ForeignMember

    Public Property ForeignMemberUID As Guid
    Public Property FirstName As String
    Public Property LastName As String
    Public Property CallName As String
    Public Property Salutation As String
    Public Property Street As String
    Public Property PLZ As String
    Public Property Place As String
    Public Property EMail As String
    Public Property Phone1 As String
    Public Property Phone2 As String
    ''' <summary>
    ''' Function is bracketed because it is a reserved word in Visual Basic; callers still reach it
    ''' as .Function.
    ''' </summary>
    Public Property [Function] As String
    Public Property SourceInfo As String
    Public Property Note As String
    Public Property Birthdate As Date?
    Public Property Gender As HumanResourcesEnums.Geschlecht

  End Class
End Namespace
