Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Infoboard

Namespace Infoboard
Partial Public Class PresencesRepository
    Implements IPresencesRepository

    ''' <summary>
    ''' Each call creates its own context from this factory and disposes it before returning.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        ' A null factory fails here, at construction, instead of at the first Invoke.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Returns present entries, followed by gone entries when showGone is set, then keeps only
    ''' break entries for any employment that has one; list order follows that sequence.
    ''' </summary>
    Public Function GetPresences(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), showGone As Boolean) As IEnumerable(Of PresenceListEntry) Implements IPresencesRepository.GetPresences
        If businesses Is Nothing Then Throw New ArgumentNullException(NameOf(businesses))
        If departments Is Nothing Then Throw New ArgumentNullException(NameOf(departments))

        Using entities = _contextFactory.Invoke
            entities.SetAsReadOnly

            ' Opening the connection by hand lets both employment lookups reuse it instead of
            ' Entity Framework opening and closing it per query.
            entities.Database.Connection.Open

            Dim result = GetPresentEmployments(entities, businesses, departments)
            ' Gone rows always have IsInBreak False, so the break filter below reacts only to
            ' present rows.
            If showGone Then result.AddRange(GetGoneEmployments(entities, businesses, departments))

            ' An employment with any break entry keeps only its break entries, e.g. a present
            ' entry plus a break entry for one employment leaves just the break entry.
            Dim breakEmploymentsUid As New HashSet(Of Guid)(result.Where(Function(x) x.IsInBreak).Select(Function(x) x.EmploymentUID).Distinct)

            Dim filteredResult As New List(Of PresenceListEntry)

            For i As Integer = 0 To result.Count - 1
                Dim item = result(i)
                ' Keeps every entry of an employment without a break, and only the break entries
                ' otherwise; e.g. an employment with a present entry in break and a gone entry
                ' keeps just the break entry.
                If Not breakEmploymentsUid.Contains(item.EmploymentUID) OrElse item.IsInBreak Then
                    filteredResult.Add(item)
                End If
            Next
            ' The list is fully built before the context is disposed.
            Return filteredResult
        End Using
    End Function
    ''' <summary>
    ''' Employments stamped in today and not yet out, at workplaces of the businesses and
    ''' departments; one with an open break is in break.
    ''' </summary>
    Private Shared Function GetPresentEmployments(entities As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As List(Of PresenceListEntry)
        Return GetStampedEmployments(entities, businesses, departments, False)
    End Function

    ''' <summary>
    ''' Employments stamped out today, at workplaces of the businesses and departments.
    ''' </summary>
    Private Shared Function GetGoneEmployments(entities As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As List(Of PresenceListEntry)
        Return GetStampedEmployments(entities, businesses, departments, True)
    End Function

    ''' <summary>
    ''' Reads today's time rows that are stamped in, neither cancelled nor a pause, with Geht equal
    ''' to gone, at workplaces matching both the business and the department ids.
    ''' </summary>
    Private Shared Function GetStampedEmployments(entities As Entities, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), gone As Boolean) As List(Of PresenceListEntry)
        ' Each caller sequence is enumerated once; an empty business or department list matches no
        ' workplace, so the result is empty.
        Dim businessIds = businesses.ToList(), departmentIds = departments.ToList()
        ' Date.Today is local midnight, so a booking at 23:59 today is included and one at 00:00
        ' tomorrow is not; now fixes a single instant for the presence check.
        Dim today = Date.Today, tomorrow = Date.Today.AddDays(1), now = Date.Now
        ' IsInBreak looks for a child time row (ParentUID equal to this row's ZeitUID) that is an
        ' open, uncancelled pause; for gone rows it short-circuits to False. ToList executes the
        ' query here.
        Dim rows = (From time In entities.ADR_ZeitenSet.WithoutCorrections()
                    Join workplace In entities.FST_ArbeitsplätzeSet On time.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                    Join department In entities.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
                    Join employment In entities.ADR_BeschäftigungenSet On time.BeschäftigungUID Equals employment.BeschäftigungUID
                    Join employee In entities.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                    Where time.Buchungsdatum >= today AndAlso time.Buchungsdatum < tomorrow AndAlso Not time.Storno AndAlso Not time.Pause AndAlso time.Kommt AndAlso
                          time.Geht = gone AndAlso businessIds.Contains(workplace.BetriebUID) AndAlso departmentIds.Contains(workplace.AbteilungUID)
                    Select New PresenceListEntry With {
                        .BusinessUID = workplace.BetriebUID,
                        .DepartmentColor = department.Farbe,
                        .DepartmentUID = department.AbteilungUID,
                        .EmploymentUID = employment.BeschäftigungUID,
                        .Foto = entities.ADR_FotosSet.Where(Function(f) f.MitarbeiterUID = employee.MitarbeiterUID).Select(Function(f) f.FotoKlein).FirstOrDefault(),
                        .IsInBreak = Not gone AndAlso entities.ADR_ZeitenSet.Any(Function(b) b.ParentUID = time.ZeitUID AndAlso b.Pause AndAlso b.Offen AndAlso Not b.Storno),
                        .Nickname = employee.Rufname,
                        .WorkplaceShortname = workplace.Kürzel}).ToList()
        ' The state of each employment's current presence, the latest begun.
        Dim ids = rows.Select(Function(x) x.EmploymentUID).Distinct().ToList()
        ' Presences are grouped in memory; e.g. two active presences starting at 08:00 and 10:00
        ' leave the 10:00 one. An empty ids list gives an empty dictionary.
        Dim presences = (From p In entities.ADR_PräsenzenSet
                         Join state In entities.StatuswerteSet On p.StatusUID Equals state.StatusUID
                         Where ids.Contains(p.BeschäftigungUID) AndAlso p.Von <= now AndAlso (p.Bis Is Nothing OrElse p.Bis >= now)
                         Select p.BeschäftigungUID, p.Von, state.Bezeichnung, state.SymbolUID).ToList().
                         GroupBy(Function(p) p.BeschäftigungUID).ToDictionary(Function(g) g.Key, Function(g) g.OrderByDescending(Function(p) p.Von).First())
        Dim symbolIds = presences.Values.Where(Function(p) p.SymbolUID.HasValue).Select(Function(p) p.SymbolUID.Value).ToList()
        ' Loads only the small images of the needed symbols in one query, instead of one lookup
        ' per row.
        Dim symbols = entities.SymboleSet.Where(Function(x) symbolIds.Contains(x.SymbolUID)).Select(Function(x) New With {x.SymbolUID, x.SymbolKlein}).ToList().ToDictionary(Function(x) x.SymbolUID, Function(x) x.SymbolKlein)
        For Each row In rows
            ' An employment with no current presence keeps PresenceName and PresenceIcon unset.
            If presences.ContainsKey(row.EmploymentUID) Then
                Dim presence = presences(row.EmploymentUID)
                row.PresenceName = presence.Bezeichnung
                ' A presence whose symbol is missing or not found leaves the icon unset.
                If presence.SymbolUID.HasValue AndAlso symbols.ContainsKey(presence.SymbolUID.Value) Then row.PresenceIcon = symbols(presence.SymbolUID.Value)
            End If
            ' Gone rows are StampedOut; otherwise InBreak takes precedence over Present.
            row.State = If(gone, Models.Employees.PresenceStates.StampedOut, If(row.IsInBreak, Models.Employees.PresenceStates.InBreak, Models.Employees.PresenceStates.Present))
        Next
        ' The rows are the same objects the query produced, updated in place.
        Return rows
    End Function
End Class
End Namespace
