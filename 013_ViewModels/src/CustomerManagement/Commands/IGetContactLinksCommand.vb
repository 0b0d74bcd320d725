' Counts what links to a contact and returns a ContactLinkCounts value with one Integer for each
' linked kind.
Imports System

Namespace CustomerManagement.Commands
    ''' <summary>
    ''' Because this is a Structure, it is copied when returned, and each count is zero until it is
    ''' set.
    ''' </summary>
    Public Structure ContactLinkCounts

        Public Events As Integer
        Public Meetings As Integer
        Public RoomReservations As Integer
        Public Projects As Integer
        Public Tasks As Integer

    End Structure

    Public Interface IGetContactLinksCommand

        Function GetContactLinkCounts(contactId As Guid) As ContactLinkCounts

    End Interface
End Namespace
