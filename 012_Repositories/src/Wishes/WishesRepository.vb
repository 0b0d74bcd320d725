' Reads stored wishes for employments over an inclusive date range, projects them into Wish
' objects, and then fills in each wish's monthly contract hours and any absence starting on the
' same day, using two more queries. Edits are held in memory in two sets, changed and deleted,
' until SaveChanges runs. The read methods lay these pending edits over the database results:
' stored rows with the same employment and day are dropped, and changed wishes that pass the same
' filter are appended. SaveChanges writes the pending edits into a context the caller supplies,
' and ClearChanges empties both sets.
Imports System.Data.Entity
Imports Lorvator.HumanResources
Imports System.Linq.Expressions
Imports ExtensionMethods
Imports Models.Wishes
Imports Lorvator.DataModels.HumanResources

Namespace Wishes
Partial Public Class WishesRepository
    Implements IWishesRepository

    ''' <summary>
    ''' Invoked once per read; each read disposes its context before returning, so no loaded entity
    ''' outlives the call.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Pending edits overlaid on every read. Matching against stored rows goes by EmploymentId and
    ''' Day, not by membership in this set.
    ''' </summary>
    Private ReadOnly _changed As HashSet(Of Wish) = New HashSet(Of Wish)
    ''' <summary>
    ''' Delete takes a wish out of _changed, and MarkAsChanged ignores wishes already in this set,
    ''' so through these methods a wish sits in only one of the two sets.
    ''' </summary>
    Private ReadOnly _deleted As HashSet(Of Wish) = New HashSet(Of Wish)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Function GetWishes(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of Wish) Implements IWishesRepository.GetWishes
        ' A null or empty filter returns an empty array without touching the database.
        If businesses Is Nothing OrElse businesses.Count = 0 OrElse departments Is Nothing OrElse departments.Count = 0 Then Return {}
        ' Built as an expression tree so Entity Framework turns the Contains calls into SQL IN
        ' lists. Employments are filtered by their home business and home department, and both
        ' interval ends are inclusive.
        Dim query As Expression(Of Func(Of ADR_Wünsche, Boolean)) =
                Function(x) businesses.Contains(x.ADR_Beschäftigungen.StammbetriebUID) AndAlso
                                                departments.Contains(x.ADR_Beschäftigungen.StammabteilungUID) AndAlso
                                                x.Datum >= intervalStart AndAlso x.Datum <= intervalEnd

        Dim wishes As List(Of Wish) = GetWishes(query)

        'Remove Wishes that are also in Context and for which Delete was requested (adding will be done after that)
        wishes.RemoveAll(Function(x) _deleted.Any(Function(y) y.EmploymentId = x.EmploymentId AndAlso y.Day = x.Day))
        'Remove Wishes that were Added/Changed (they are added again from the changes below)
        wishes.RemoveAll(Function(x) _changed.Any(Function(y) y.EmploymentId = x.EmploymentId AndAlso y.Day = x.Day))

        ' Changed wishes are filtered in memory on their own stored business, department and day.
        ' For example, a changed wish dated exactly intervalEnd is included, while a deleted wish
        ' is never re-added because Delete removed it from _changed.
        wishes.AddRange(_changed.Where(Function(x) businesses.Contains(x.EmploymentBusinessId) AndAlso departments.Contains(x.EmploymentDepartmentId) AndAlso x.Day >= intervalStart AndAlso x.Day <= intervalEnd))

        Return wishes
    End Function

    Public Function GetEmploymentWishes(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of Wish) Implements IWishesRepository.GetEmploymentWishes
        ' Same rule as GetWishes: with no employment ids there is nothing to query.
        If employmentIds Is Nothing OrElse employmentIds.Count = 0 Then Return {}
        Dim query As Expression(Of Func(Of ADR_Wünsche, Boolean)) =
                Function(x) employmentIds.Contains(x.BeschäftigungUID) AndAlso
                            x.Datum >= intervalStart AndAlso x.Datum <= intervalEnd

        Dim wishes As List(Of Wish) = GetWishes(query)

        ' A single pass drops stored rows that a pending change supersedes or a pending delete
        ' removes. It is skipped entirely when nothing is pending.
        If _changed.Count > 0 OrElse _deleted.Count > 0 Then wishes.RemoveAll(Function(x) _changed.Any(Function(y) y.EmploymentId = x.EmploymentId AndAlso y.Day = x.Day) _
                                                                                       OrElse
                                                                                       _deleted.Any(Function(y) y.EmploymentId = x.EmploymentId AndAlso y.Day = x.Day))
        If _changed.Count > 0 Then wishes.AddRange(_changed.Where(Function(x) employmentIds.Contains(x.EmploymentId) AndAlso x.Day >= intervalStart AndAlso x.Day <= intervalEnd))

        Return wishes
    End Function

    ''' <summary>
    ''' Opening the connection explicitly keeps one connection open for all three queries of this
    ''' context, instead of Entity Framework opening and closing it around each query.
    ''' </summary>
    Private Function GetWishes(query As Expression(Of Func(Of ADR_Wünsche, Boolean))) As List(Of Wish)
        Dim wishes As List(Of Wish)

        Using context As Entities = _contextFactory.Invoke()
            context.SetAsReadOnly()

            context.Database.Connection.Open()

            wishes = GetWishes(context, query)
        End Using

        Return wishes
    End Function

    ''' <summary>
    ''' The stored wishes that match, with their employee and wish type, their contract hours and
    ''' absences.
    ''' </summary>
    Private Shared Function GetWishes(context As Entities, query As Expression(Of Func(Of ADR_Wünsche, Boolean))) As List(Of Wish)
        ' The projection runs in SQL and pulls in employee and wish-type columns through
        ' navigation properties. ToList materializes the results before the follow-up lookups
        ' mutate them.
        Dim wishes = context.ADR_WünscheSet.Where(query).Select(Function(x) New Wish With {
            .Day = x.Datum, .Note = x.Bemerkung, .EmploymentId = x.BeschäftigungUID,
            .EmploymentBusinessId = x.ADR_Beschäftigungen.StammbetriebUID, .EmploymentDepartmentId = x.ADR_Beschäftigungen.StammabteilungUID,
            .EmployeeColor = x.ADR_Beschäftigungen.Farbe, .EmployeeNickname = x.ADR_Beschäftigungen.ADR.Rufname, .EmployeeShortname = x.ADR_Beschäftigungen.ADR.Kürzel,
            .WishtypeId = x.WunschbuchtypUID, .WishtypeColor = x.FST_Wunschbuchtypen.Farbe, .WishtypeInternal = x.FST_Wunschbuchtypen.Wunschart,
            .WishtypeShortname = x.FST_Wunschbuchtypen.Kürzel, .WishtypeSort = x.FST_Wunschbuchtypen.SortId}).ToList()
        SetInformation(context, wishes)
        Return wishes
    End Function

    Private Shared Sub SetInformation(context As Entities, wishes As IEnumerable(Of Wish))
        ' Avoids two lookup queries that could match nothing.
        If wishes.Count = 0 Then Exit Sub

        ' Distinct ids and days keep the IN lists as short as possible.
        Dim employmentIds As New HashSet(Of Guid)
        Dim days As New HashSet(Of Date)

        For Each wish As Wish In wishes
            employmentIds.Add(wish.EmploymentId)
            days.Add(wish.Day)
        Next

        SetContractInfo(context, employmentIds, wishes)
        SetAbsences(context, employmentIds, days, wishes)
    End Sub

    Private Shared Sub SetContractInfo(context As Entities, employmentIds As IEnumerable(Of Guid), wishes As IEnumerable(Of Wish))
        ' ToDictionary requires at most one contract row per employment, and the indexer at 108
        ' requires at least one. Either gap throws rather than leaving the hours unset.
        Dim contracts = context.ADR_BeschäftigungsvertragsdatenSet.
            Where(Function(contract) employmentIds.Contains(contract.BeschäftigungUID)).
            Select(Function(contract) New With {contract.BeschäftigungUID, contract.Monatsstunden}).
            ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x)

        For Each wish As Wish In wishes
            wish.EmploymentMonthHoursContract = contracts(wish.EmploymentId).Monatsstunden
        Next
    End Sub

    Private Shared Sub SetAbsences(context As Entities, employmentIds As IEnumerable(Of Guid), days As IEnumerable(Of Date), wishes As IEnumerable(Of Wish))
        ' Employments and days are filtered independently, so extra pairs come back. For example,
        ' with wishes for A on day 1 and B on day 2, an absence of B starting on day 1 is fetched
        ' too, but the pairing below never assigns it.
        Dim absences =
            (From abs As ADR_Fehlzeiten In context.ADR_FehlzeitenSet
             Join re As FST_Fehlgründe In context.FST_FehlgründeSet On abs.FehlgrundUID Equals re.FehlgrundUID
             Where employmentIds.Contains(abs.BeschäftigungUID) AndAlso days.Contains(abs.StartDatum)
             Select abs.FehlzeitUID, abs.BeschäftigungUID, abs.StartDatum, re.Farbe, re.Kürzel).ToList()

        For Each wish As Wish In wishes
            ' Only absences that start on the wish day count, and if several match, only the first
            ' one is used.
            Dim absence = absences.FirstOrDefault(Function(x) x.BeschäftigungUID = wish.EmploymentId AndAlso x.StartDatum = wish.Day)

            If absence IsNot Nothing Then
                wish.AbsenceId = absence.FehlzeitUID
                wish.AbsenceReasonColor = absence.Farbe
                wish.AbsenceReasonShortname = absence.Kürzel
            End If
        Next
    End Sub

#Region "Update"
    ''' <summary>
    ''' Removing the wish from _changed keeps later reads from re-adding it. A repeat Delete does
    ''' nothing.
    ''' </summary>
    Public Sub Delete(wish As Wish) Implements IWishesRepository.Delete
        If wish Is Nothing OrElse _deleted.Contains(wish) Then Exit Sub
        _deleted.Add(wish)
        _changed.Remove(wish)
    End Sub

    ''' <summary>
    ''' A pending delete wins over a later change. Marking the same wish twice is harmless because
    ''' it is a set.
    ''' </summary>
    Public Sub MarkAsChanged(wish As Wish) Implements IWishesRepository.MarkAsChanged
        If wish Is Nothing OrElse _deleted.Contains(wish) Then Exit Sub
        _changed.Add(wish)
    End Sub

    Public Sub ClearChanges() Implements IWishesRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
    End Sub

    ''' <summary>
    ''' Only modifies tracked entities in the caller's context. The caller must save that context
    ''' and then call ClearChanges, or the same edits stay pending and keep overlaying reads.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changed.Count > 0 Then SaveChanged(context, _changed)
        If _deleted.Count > 0 Then SaveDeleted(context, _deleted)
    End Sub

    ''' <summary>
    ''' Loads every stored row inside the bounding box of the wishes' days and employments in one
    ''' query, then pairs rows with wishes in memory by employment and day.
    ''' </summary>
    Public Shared Sub SaveChanged(context As Entities, wishes As IEnumerable(Of Wish))
        Dim searchParams As Tuple(Of Date, Date, IEnumerable(Of Guid)) = GetSearchParams(wishes)
        Dim dbWishes As List(Of ADR_Wünsche) = context.ADR_WünscheSet.Where(Function(x) searchParams.Item3.Contains(x.BeschäftigungUID) AndAlso x.Datum >= searchParams.Item1 AndAlso x.Datum <= searchParams.Item2).ToList()

        For Each wish As Wish In wishes
            Dim dbWish As ADR_Wünsche = dbWishes.FirstOrDefault(Function(x) x.BeschäftigungUID = wish.EmploymentId AndAlso x.Datum = wish.Day)
            ' A changed wish with no stored row is skipped here, so only rows that already exist
            ' are updated.
            If dbWish Is Nothing Then Continue For

            dbWish.Bemerkung = wish.Note
            ' These two assignments write back the same values the row was matched on, so only
            ' Note and wish type actually change.
            dbWish.BeschäftigungUID = wish.EmploymentId
            dbWish.Datum = wish.Day
            dbWish.WunschbuchtypUID = wish.WishtypeId
        Next
    End Sub

    Public Shared Sub SaveDeleted(context As Entities, wishes As IEnumerable(Of Wish))
        Dim searchParams As Tuple(Of Date, Date, IEnumerable(Of Guid)) = GetSearchParams(wishes)

        ' The bounding-box query can over-fetch rows of other days within the range; the pairwise
        ' filter below keeps only exact employment-and-day matches.
        Dim deleted As List(Of ADR_Wünsche) = context.ADR_WünscheSet.Where(
            Function(x) searchParams.Item3.Contains(x.BeschäftigungUID) AndAlso
                        x.Datum >= searchParams.Item1 AndAlso x.Datum <= searchParams.Item2).ToList()

        'Remove wishes that have been Deleted
        context.ADR_WünscheSet.RemoveRange(deleted.Where(Function(x) wishes.Any(Function(y) x.BeschäftigungUID = y.EmploymentId AndAlso x.Datum = y.Day)))
    End Sub

    ''' <summary>
    ''' Returns (earliest day, latest day, distinct employment ids). For example, wishes for A on
    ''' the 3rd and B on the 10th give (3rd, 10th, {A, B}). An empty input leaves min above max, so
    ''' the range matches no rows.
    ''' </summary>
    Private Shared Function GetSearchParams(wishes As IEnumerable(Of Wish)) As Tuple(Of Date, Date, IEnumerable(Of Guid))
        Dim min As Date = Date.MaxValue
        Dim max As Date = Date.MinValue
        Dim employmentIds As New HashSet(Of Guid)

        For Each wish As Wish In wishes
            If min > wish.Day Then min = wish.Day
            If max < wish.Day Then max = wish.Day

            employmentIds.Add(wish.EmploymentId)
        Next

        Return New Tuple(Of Date, Date, IEnumerable(Of Guid))(min, max, employmentIds)
    End Function
#End Region
End Class
End Namespace
