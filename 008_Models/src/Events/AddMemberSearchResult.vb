' Plain data holder for one search hit with no logic of its own; callers fill and read every
' property directly.
Imports HumanResourcesEnums

Namespace Events

    ''' <summary>
    ''' Viewmodell für AddMember und AddEmployee-Popup
    ''' </summary>
    Public Class AddMemberSearchResult

        Public Property ID As Guid
        Public Property Name As String
        Public Property BusinessShort As String
        Public Property DepartmentShort As String


        Public Property ResultTyp As EventTeilnehmerTyp

        ''' <summary>
        ''' Stays Nothing until assigned, because no default image is created.
        ''' </summary>
        Public Property ResultImage As Byte()

        Public Property ResultTypName As String

    End Class

End Namespace
