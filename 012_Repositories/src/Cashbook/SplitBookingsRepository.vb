' Keeps split bookings in memory as pending new, changed and deleted sets, and writes them to the
' database through contexts made by the injected factory. Reads merge stored rows, each joined to
' its account for name and number, with the pending sets, so callers see unsaved edits.
' SaveChanges applies updates, then deletions, then insertions to one context, saves it and then
' clears the pending sets. The overload taking a context lets a caller put these writes into its
' own unit of work.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Cashbook
Imports Models.Repositories
Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace Cashbook
Public Class SplitBookingsRepository
    Implements Models.Repositories.IGenericRepository(Of SplitBooking)
#Region "Declarations"
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Bookings edited since the last save or clear; on read their stored rows are hidden in favour
    ''' of these copies.
    ''' </summary>
    Private _changedBookings As HashSet(Of SplitBooking) = New HashSet(Of SplitBooking)
    ''' <summary>
    ''' Only IDs are kept, so a stored booking can be deleted without loading it; a listed ID hides
    ''' that booking from every read.
    ''' </summary>
    Private _deletedBookings As HashSet(Of Guid) = New HashSet(Of Guid)
    Private _newBookings As HashSet(Of SplitBooking) = New HashSet(Of SplitBooking)
#End Region

#Region "Methods"
    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If
        _contextFactory = contextFactory

    End Sub

    Public Sub Add(item As SplitBooking) Implements IGenericRepository(Of SplitBooking).Add
        ' Adding the same item twice is ignored; nothing checks whether its ID already exists in
        ' the database.
        If item Is Nothing OrElse _newBookings.Contains(item) Then Exit Sub

        _newBookings.Add(item)
    End Sub

    Public Sub Delete(item As SplitBooking) Implements IGenericRepository(Of SplitBooking).Delete
        If item Is Nothing Then Exit Sub

        ' A booking that was only added is just dropped, so no delete is issued for a row that was
        ' never inserted.
        If _newBookings.Contains(item) Then
            _newBookings.Remove(item)
        Else
            _deletedBookings.Add(item.SplitBookingUID)
        End If

        ' Also dropped from the changed set, so no update runs against a row that is being
        ' removed.
        _changedBookings.Remove(item)
    End Sub

    Public Sub MarkAsChanged(item As SplitBooking) Implements IGenericRepository(Of SplitBooking).MarkAsChanged
        If item Is Nothing OrElse _changedBookings.Contains(item) Then Exit Sub

        _changedBookings.Add(item)
    End Sub

    Public Function GetItem(id As Guid) As SplitBooking Implements IGenericRepository(Of SplitBooking).GetItem
        ' Lookup order is deleted, then pending edit, then pending new, then database; a context
        ' is opened only when no pending copy is found.
        If _deletedBookings.Contains(id) Then Return Nothing
        Dim result As SplitBooking = _changedBookings.FirstOrDefault(Function(x) x.SplitBookingUID = id)
        If result Is Nothing Then result = _newBookings.FirstOrDefault(Function(x) x.SplitBookingUID = id)
        If result Is Nothing Then
            Using context = _contextFactory.Invoke
                result = GetSplitBookings(context) _
                            .FirstOrDefault(Function(x) x.SplitBookingUID = id)
            End Using
        End If

        Return result
    End Function

    Public Function GetItems(query As IQuery(Of SplitBooking)) As IEnumerable(Of SplitBooking) Implements IGenericRepository(Of SplitBooking).GetItems
        ' A missing query yields an empty result rather than all bookings.
        If query Is Nothing Then Return {}

        Using context = _contextFactory.Invoke
            context.SetAsReadOnly()

            ' Changed and deleted IDs are cut from the database results, so an edited booking
            ' shows up once, as its in-memory copy, and only if that copy matches the query.
            Dim deletedIDs = _changedBookings.Select(Function(x) x.SplitBookingUID).Union(_deletedBookings)
            Dim expression = query.AsExpression

            Dim result As New List(Of SplitBooking) _
                (GetSplitBookings(context) _
                    .Where(Function(x) Not deletedIDs.Contains(x.SplitBookingUID)) _
                    .Where(expression))

            ' Pending items pass through the same expression via AsQueryable, so they are filtered
            ' like stored rows; the result lists database rows first, then pending ones.
            result.AddRange(
                _changedBookings.Union(_newBookings) _
                    .Where(Function(x) Not _deletedBookings.Contains(x.SplitBookingUID)) _
                    .AsQueryable _
                    .Where(expression))

            Return result
        End Using
    End Function

    Private Function GetSplitBookings(context As Entities) As IQueryable(Of SplitBooking)
        ' The inner join means a split booking whose KontoUID matches no BuchungskontoUID is never
        ' returned by GetItem or GetItems.
        Return (From x In context.SplittbuchungenSet
                Join y In context.KontenSet On x.KontoUID Equals y.BuchungskontoUID
                Select New SplitBooking With {.AccountName = y.Bezeichnung,
                                              .AccountNumber = y.KontoNr,
                                              .AccountUID = x.KontoUID,
                                              .BookingUID = x.BuchungUID,
                                              .CostcenterUID = x.KostenstelleUID,
                                              .EmploymentUID = x.BeschäftigungUID,
                                              .Evalutationtype = CType(x.AuswertungTyp, Auswertungsberücksichtigungen),
                                              .Expenses = x.Abgang,
                                              .Income = x.Zugang,
                                              .Note = x.Notiz,
                                              .SplitBookingUID = x.SplittbuchungUID,
                                              .Type = CType(x.Typ, BuchungsTypen)
                                              })
    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of SplitBooking).ClearChanges
        _changedBookings.Clear()
        _deletedBookings.Clear()
        _newBookings.Clear()
    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of SplitBooking).SaveChanges
        ' With nothing pending no context is created.
        If _changedBookings.Count = 0 AndAlso _deletedBookings.Count = 0 AndAlso _newBookings.Count = 0 Then Exit Sub
        Using transactionContext = _contextFactory.Invoke
            transactionContext.Database.Connection.Open()
            SaveChanges(transactionContext)
            transactionContext.SaveChanges()
            ' Pending sets are cleared only after the save returns; if it throws they remain for
            ' another attempt.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Neither saves nor clears; the caller must save the context and then call ClearChanges, or a
    ''' later save repeats the same inserts and updates.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedBookings.Count > 0 Then SaveChangedBookings(context)
        If _deletedBookings.Count > 0 Then SaveDeletedBookings(context)
        If _newBookings.Count > 0 Then SaveNewBookings(context)
    End Sub

    Private Sub SaveChangedBookings(context As Entities)
        Dim updateIDs = _changedBookings.Select(Function(x) x.SplitBookingUID)
        Dim updateEntities As Dictionary(Of Guid, Splittbuchungen) _
        = context.SplittbuchungenSet _
            .Where(Function(x) updateIDs.Contains(x.SplittbuchungUID)) _
            .ToDictionary(Function(x) x.SplittbuchungUID, Function(x) x)

        Dim updateEntity As Splittbuchungen = Nothing
        For Each item In _changedBookings
            ' Changed bookings whose row no longer exists are skipped silently.
            If Not updateEntities.TryGetValue(item.SplitBookingUID, updateEntity) Then Continue For

            updateEntity.Abgang = item.Expenses
            updateEntity.AuswertungTyp = item.Evalutationtype
            updateEntity.BeschäftigungUID = item.EmploymentUID
            updateEntity.BuchungUID = item.BookingUID
            updateEntity.KontoUID = item.AccountUID
            updateEntity.KostenstelleUID = item.CostcenterUID
            updateEntity.Notiz = item.Note
            updateEntity.Typ = item.Type
            updateEntity.Zugang = item.Income

        Next
    End Sub

    Private Sub SaveDeletedBookings(context As Entities)
        ' Rows are loaded first because RemoveRange works on entities, not IDs; IDs without a
        ' stored row are simply ignored.
        context.SplittbuchungenSet.RemoveRange(
            context.SplittbuchungenSet _
                .Where(Function(x) _deletedBookings.Contains(x.SplittbuchungUID)) _
                .ToList)
    End Sub

    Private Sub SaveNewBookings(context As Entities)
        ' The model's SplitBookingUID is copied, so the ID assigned before Add becomes the stored
        ' key.
        Dim addEntities = _newBookings _
            .Select(Function(x) New Splittbuchungen With {.Abgang = x.Expenses,
                                                            .AuswertungTyp = x.Evalutationtype,
                                                            .BeschäftigungUID = x.EmploymentUID,
                                                            .BuchungUID = x.BookingUID,
                                                            .KontoUID = x.AccountUID,
                                                            .KostenstelleUID = x.CostcenterUID,
                                                            .Notiz = x.Note,
                                                            .SplittbuchungUID = x.SplitBookingUID,
                                                            .Typ = x.Type,
                                                            .Zugang = x.Income})

        context.SplittbuchungenSet.AddRange(addEntities)
    End Sub
#End Region


End Class
End Namespace
