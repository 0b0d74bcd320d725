' Cashbook booking storage with the same Add, Delete, MarkAsChanged, ClearChanges and SaveChanges
' set as the other cashbook repositories. Its lookups work by id, settlement batch, day with money
' accounts, employment interval, event, project and team. Only the employment lookup is
' asynchronous.
Namespace Cashbook
    Public Interface IBookingsRepository
        Sub Add(ByVal booking As Booking)
        Sub Delete(ByVal booking As Booking)
        Sub MarkAsChanged(ByVal booking As Booking)
        ''' <summary>
        ''' Löscht alle Änderungen des Repositories
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen des Repositories, indem diese in die Datenbank Übertragen werden.
        ''' </summary>
        Sub SaveChanges()

        Function GetSettlementBookings(ByVal batchId As Guid) As IList(Of Booking)
        Function GetBooking(ByVal id As Guid) As Booking
        Function GetDayBookings(ByVal day As Date, ByVal moneyAccounts As IEnumerable(Of Guid)) As IList(Of Booking)
        ''' <summary>
        ''' Returns a Task that callers must await; the interval is given as two Date values, start
        ''' first and end second.
        ''' </summary>
        Function GetEmploymentBookingsAsync(ByVal employmentId As Guid, ByVal intervalStart As Date, ByVal intervalEnd As Date) As Task(Of IList(Of Booking))
        Function GetEventBookings(ByVal eventId As Guid) As IList(Of Booking)
        Function GetProjectBookings(ByVal projectId As Guid) As IList(Of Booking)
        Function GetTeamBookings(ByVal teamId As Guid) As IList(Of Booking)


    End Interface
End Namespace
