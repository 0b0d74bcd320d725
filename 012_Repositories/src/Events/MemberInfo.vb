' Sorts event members by participant type into per-type sets of linked IDs and matching member
' lists, and separately collects every member that carries a state ID.
Imports HumanResourcesEnums
Imports Models.Events

Namespace Events
Public Class MemberInfo

    ''' <summary>
    ''' Sets drop duplicate IDs while the lists below keep every member, so a list can be longer
    ''' than its set.
    ''' </summary>
    Public EmploymentIds As New HashSet(Of Guid)
    Public CustomerContactIds As New HashSet(Of Guid)
    Public FamilyMemberIds As New HashSet(Of Guid)
    Public OtherIds As New HashSet(Of Guid)
    Public StateIds As New HashSet(Of Guid)

    Public MembersWithEmployments As New List(Of EventMember)
    Public MembersWithCustomerContacts As New List(Of EventMember)
    Public MembersWithFamilyMembers As New List(Of EventMember)
    Public MembersWithOthers As New List(Of EventMember)
    Public MembersWithStates As New List(Of EventMember)

    ''' <summary>
    ''' Adds to the existing collections without clearing them, so repeated calls accumulate; null
    ''' or empty input changes nothing.
    ''' </summary>
    Sub FillInfo(members As IList(Of EventMember))
        If members Is Nothing OrElse members.Count = 0 Then Return
        For Each member In members
            ' State grouping ignores type, so a member with a StateUID also lands in its type's
            ' collections.
            If member.StateUID.HasValue Then
                StateIds.Add(member.StateUID.Value)
                MembersWithStates.Add(member)
            End If

            ' Members of any other type are recorded only through their state, if present.
            Select Case member.Type

                Case EventTeilnehmerTyp.Mitarbeiter
                    EmploymentIds.Add(member.LinkUID)
                    MembersWithEmployments.Add(member)

                Case EventTeilnehmerTyp.Fremdanteil
                    OtherIds.Add(member.LinkUID)
                    MembersWithOthers.Add(member)

                Case EventTeilnehmerTyp.BrancheKontakt
                    CustomerContactIds.Add(member.LinkUID)
                    MembersWithCustomerContacts.Add(member)

                Case EventTeilnehmerTyp.FamilyMember
                    FamilyMemberIds.Add(member.LinkUID)
                    MembersWithFamilyMembers.Add(member)

            End Select
        Next

    End Sub

End Class
End Namespace
